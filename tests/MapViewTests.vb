Imports Ralvaria.Mapping
Imports Ralvaria.Models

''' <summary>frmMusterMapView inside the dashboard, on the demo data.</summary>
<Collection("Program database")>
Public Class MapViewTests
    ''' <summary>
    ''' Checks the map view on the demo data with three muster scans added. The scans are written
    ''' before the dashboard opens, so its first drawing includes them. The tests cover how the menu
    ''' opens or reactivates views, the counts drawn per zone, zoom and fit-to-panel sizing,
    ''' double-click navigation, and the one data view per map view. Private state and handlers are
    ''' reached by name through GetField and CallPrivate, so renaming those members in the form
    ''' breaks these tests.
    ''' </summary>
    Private ReadOnly m_sync As Ralvaria.DatabaseSyncClient.cDatabaseSync
    Private ReadOnly m_dash As frmMusterDashboard

    Public Sub New()
        m_sync = OpenDemoSync()
        AddMusterScans(m_sync.GetDatabase(""))
        m_dash = OpenDashboard(m_sync, 1)
    End Sub

    ''' <summary>
    ''' Maps zone name to drawn count; ToDictionary throws on a duplicate name.
    ''' </summary>
    Private Function DrawnCounts(mv As frmMusterMapView) As Dictionary(Of String, Integer)
        Dim info = CType(GetField(mv, "m_MapInfo"), MapInformation)
        Return info.lstMapZoneRect.ToDictionary(Function(z) z.data.name, Function(z) z.count)
    End Function

    <Fact>
    Public Sub DashboardOpensTheFirstMapViewAndTheMenuOpensOrReactivatesOthers()
        Assert.Equal({1}, m_dash.g_lstMapsViewForms.Select(Function(f) f.GetMapViewID()).ToArray())
        ' The second item is Building B, map view 2 for login 1; clicking it opens a second form.
        MenuItem(m_dash, "MapViewToolStripMenuItem").DropDownItems(1).PerformClick()
        Pump()
        Assert.Equal({1, 2}, m_dash.g_lstMapsViewForms.Select(Function(f) f.GetMapViewID()).ToArray())
        ' Clicking the first item again brings its existing form forward instead of opening a
        ' copy. The count stays 2, and that form becomes dockMain's active document.
        MenuItem(m_dash, "MapViewToolStripMenuItem").DropDownItems(0).PerformClick()
        Pump()
        Assert.Equal(2, m_dash.g_lstMapsViewForms.Count)
        Assert.Same(m_dash.g_lstMapsViewForms(0), CType(m_dash.Controls("dockMain"), WeifenLuo.WinFormsUI.Docking.DockPanel).ActiveDocument)
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub MapShowsZoneOccupancyAndMusterScanCountsAndZooms()
        Dim mv = m_dash.g_lstMapsViewForms(0)
        Dim counts = DrawnCounts(mv)
        Assert.Equal(6, counts("Plant"))
        Assert.Equal(3, counts("Warehouse"))
        Assert.Equal(3, counts("Office"))
        Assert.Equal(1, counts("Building B"))
        ' Two scans at reader 1 and one at reader 2 in AddMusterScans give Muster Point A 2 and
        ' Muster Point B 1.
        Assert.Equal(2, counts("Muster Point A"))
        Assert.Equal(1, counts("Muster Point B"))
        Dim info = CType(GetField(mv, "m_MapInfo"), MapInformation)
        Assert.Equal("Front Door", info.lstMapPointNames.Single().name)

        Dim track = CType(mv.Controls.Find("TrackBarZoom", True)(0), gTrackBar.gTrackBar)
        Dim pb = CType(mv.Controls.Find("pbMapImage", True)(0), PictureBox)
        ' At 50% the picture is 500 px wide, which puts the map image at 1000 px at 100%.
        track.Value = 50
        Assert.Equal("50%", mv.Controls.Find("lblPercentage", True)(0).Text)
        Assert.Equal(500, pb.Image.Width)
        ' Fullscreen fits the image inside pnlMap, within 20 px of it on at least one side.
        CallPrivate(mv, "picFullscreen_Click", Nothing, EventArgs.Empty)
        Dim pnl = mv.Controls.Find("pnlMap", True)(0)
        Assert.True(pb.Image.Width <= pnl.ClientSize.Width AndAlso pb.Image.Height <= pnl.ClientSize.Height)
        Assert.True(pb.Image.Width >= pnl.ClientSize.Width - 20 OrElse pb.Image.Height >= pnl.ClientSize.Height - 20)
        Dim iFit = track.Value
        Dim iPanelWidth = pnl.Width
        ' Shrinking the dashboard by 300 by 200 shrinks the panel. Once the panel has changed, the
        ' resize handler is called directly, and it lowers the zoom below the fitted value.
        m_dash.Size = New Size(m_dash.Width - 300, m_dash.Height - 200)
        Assert.True(Pump(Function() pnl.Width < iPanelWidth))
        CallPrivate(mv, "frmMusterMapView_Resize", mv, EventArgs.Empty)
        Assert.True(track.Value < iFit)
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheLinkedMapViewOrTheDetailsReport()
        Dim mv = m_dash.g_lstMapsViewForms(0)
        ' Fixes the zoom at 100 so the click coordinates below hit their zones whatever zoom the
        ' view opened at.
        CType(mv.Controls.Find("TrackBarZoom", True)(0), gTrackBar.gTrackBar).Value = 100
        Dim pb = mv.Controls.Find("pbMapImage", True)(0)
        ' Building B links to map view 2; Warehouse and Muster Point A have none.
        CallPrivate(mv, "pbMapImage_MouseDoubleClick", pb, New MouseEventArgs(MouseButtons.Left, 2, 795, 120, 0))
        Assert.Contains(2, m_dash.g_lstMapsViewForms.Select(Function(f) f.GetMapViewID()))
        ' These two clicks open detail reports in click order, Warehouse first and then Muster
        ' Point A.
        CallPrivate(mv, "pbMapImage_MouseDoubleClick", pb, New MouseEventArgs(MouseButtons.Left, 2, 155, 260, 0))
        CallPrivate(mv, "pbMapImage_MouseDoubleClick", pb, New MouseEventArgs(MouseButtons.Left, 2, 375, 560, 0))
        ' The Muster Point A report lists 2 records, the two scans at reader 1.
        Assert.Equal({"Zone Details - Total Records: 3", "Muster Reader Details - Total Records: 2"}, m_dash.g_lstDetailViewForms.Select(Function(f) f.Text).ToArray())
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub DetailsButtonOpensOneDataViewForTheMapView()
        Dim btn = CType(m_dash.g_lstMapsViewForms(0).Controls.Find("btnShowDetailsView", True)(0), Button)
        ' The second press reuses the open data view, leaving one entry, for map view 1.
        btn.PerformClick()
        btn.PerformClick()
        Assert.Equal({1}, m_dash.g_lstDataViewForms.Select(Function(f) f.GetMapViewID()).ToArray())
        m_dash.Close()
    End Sub
End Class
