Imports Ralvaria.Models
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>The dashboard's dock layout, window placement and File menu.</summary>
<Collection("Program database")>
Public Class LayoutTests

    <Fact>
    Public Sub SavedLayoutAndWindowPlaceComeBackAtTheNextStart()
        ' All three dashboard starts below use this one sync client, and the later two pass True
        ' as the third argument.
        Dim sync = OpenDemoSync()
        Dim dash = OpenDashboard(sync, 1)
        Dim mainSite = CType(GetField(dash.g_lstMapsViewForms(0), "m_mapView"), MapViewData)
        ' Opens the second map view, then the details of zone 3 (Office) for Main Site.
        MenuItem(dash, "MapViewToolStripMenuItem").DropDownItems(1).PerformClick()
        dash.ShowDetails(MapViewObjectData.RecordType.Zone, 3, mainSite)
        ' Main Site's form is activated before its data view opens.
        dash.g_lstMapsViewForms(0).Activate()
        ShowDataView(dash, dash.g_lstMapsViewForms(0))
        ' The size and place set just before closing are expected back after the next start.
        dash.Size = New Size(900, 650)
        dash.Location = New Point(40, 30)
        dash.Close()

        ' The pane opened last is docked, not only listed, at the next start.
        dash = OpenDashboard(sync, 1, True)
        Assert.Equal({1, 2}, dash.g_lstMapsViewForms.Select(Function(f) f.GetMapViewID()).OrderBy(Function(i) i).ToArray())
        ' One data view, for map view 1, comes back docked as a Document.
        Assert.Equal({"1 Document"}, dash.g_lstDataViewForms.Select(Function(f) f.GetMapViewID() & " " & f.DockState.ToString()).ToArray())
        ' The report is activated and pumped before its title is read.
        dash.g_lstDetailViewForms(0).Activate()
        Pump()
        Assert.Equal({"Zone Details - Total Records: 3"}, dash.g_lstDetailViewForms.Select(Function(f) f.Text).ToArray())
        ' The lists pane returns auto-hidden on the left, the same state a fresh dashboard starts
        ' in.
        Assert.Equal(DockState.DockLeftAutoHide, dash.g_frmUpdateLists.DockState)
        Assert.Equal(New Size(900, 650), dash.Size)
        Assert.Equal(New Point(40, 30), dash.Location)
        ' A second report is opened in the restored session, and the third start expects both
        ' reports back as Documents.
        dash.ShowDetails(MapViewObjectData.RecordType.Summary, 3, mainSite)
        dash.Close()

        dash = OpenDashboard(sync, 1, True)
        Assert.Equal({DockState.Document, DockState.Document}, dash.g_lstDetailViewForms.Select(Function(f) f.DockState).ToArray())
        dash.Close()
    End Sub

    <Fact>
    Public Sub ARestoredLayoutKeepsOnlyTheUsersPermittedMapViews()
        Dim sync = OpenDemoSync()
        Dim dash = OpenDashboard(sync, 1)
        ' User 1 saves a layout holding map view 2 and its data view.
        MenuItem(dash, "MapViewToolStripMenuItem").DropDownItems(1).PerformClick()
        ShowDataView(dash, dash.g_lstMapsViewForms(1))
        dash.SavePanelLocationsToMySettings()
        dash.Close()

        ' User 2 gets only map view 1, so the saved map view 2 and the data view tied to it are
        ' both dropped.
        dash = OpenDashboard(sync, 2, True)
        Assert.Equal({1}, dash.g_lstMapsViewForms.Select(Function(f) f.GetMapViewID()).ToArray())
        Assert.Empty(dash.g_lstDataViewForms)
        dash.Close()
    End Sub

    <Fact>
    Public Sub ListsPaneHidesAndShowsFromTheFileMenu()
        Dim dash = OpenDashboard(OpenDemoSync(), 1)
        ' The one menu item both shows and hides the pane, and its text flips to match.
        Dim item = MenuItem(dash, "mnuFile").DropDownItems("ShowListsUpdateToolStripMenuItem")
        Assert.Equal(DockState.DockLeftAutoHide, dash.g_frmUpdateLists.DockState)
        item.PerformClick()
        Assert.True(dash.g_frmUpdateLists.Visible)
        ' Showing the pane moves it from auto-hide to docked on the left.
        Assert.Equal(DockState.DockLeft, dash.g_frmUpdateLists.DockState)
        Assert.Equal("Hide Update Lists", item.Text)
        item.PerformClick()
        Assert.False(dash.g_frmUpdateLists.Visible)
        Assert.Equal("Show Update Lists", item.Text)
        dash.Close()
    End Sub

    <Fact>
    Public Sub PanesOpenAsTabsAndClose()
        Dim dash = OpenDashboard(OpenDemoSync(), 1)
        Dim dock = CType(dash.Controls("dockMain"), DockPanel)
        ShowDataView(dash, dash.g_lstMapsViewForms(0))
        ' The data view opens as a second "Main Site" document beside the map view.
        Assert.Equal({"Main Site", "Main Site"}, dock.Documents.Cast(Of DockContent).Select(Function(d) d.Text).ToArray())
        Dim pane = dash.g_lstDataViewForms(0).Pane
        ' Both forms sit as tabs in one pane, and activating a form makes it that pane's active
        ' content.
        Assert.Same(dash.g_lstDataViewForms(0), pane.ActiveContent)
        dash.g_lstMapsViewForms(0).Activate()
        Assert.Same(dash.g_lstMapsViewForms(0), pane.ActiveContent)
        ' Closing the data view takes it out of g_lstDataViewForms and the dock, and leaves the
        ' map view in place.
        dash.g_lstDataViewForms(0).Close()
        Pump()
        Assert.Empty(dash.g_lstDataViewForms)
        Assert.Single(dock.Documents)
        ' Exit in the File menu ends the dashboard, and the form may end up disposed or only
        ' hidden.
        MenuItem(dash, "mnuFile").DropDownItems("ExitToolStripMenuItem").PerformClick()
        Pump()
        Assert.True(dash.IsDisposed OrElse Not dash.Visible)
    End Sub
End Class
