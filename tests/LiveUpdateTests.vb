Imports BrightIdeasSoftware
Imports Ralvaria.Mapping
Imports Ralvaria.Models

''' <summary>
''' Changes reaching the local database and announced by the sync, routed by the dashboard's
''' ListUpdatedHandler and SynchDoneHandler to the shared data and every pane.
''' </summary>
<Collection("Program database")>
Public Class LiveUpdateTests
    ''' <summary>
    ''' Drives the dashboard's update handlers the way the sync does. Each test first changes rows
    ''' in the local database with SQL. It then calls ListUpdatedHandler from another thread with
    ''' the table name and the inserted, updated and deleted id lists, usually followed by
    ''' SynchDoneHandler. Finally it checks the drawn zones, the data view's lists, the menu or the
    ''' detail windows. xUnit builds a new instance for each test, so each test gets a freshly
    ''' recreated database and its own dashboard, which it closes at its end. Checks that depend on
    ''' timers (blinking, stop watch, tab text) poll through Pump instead of reading once.
    ''' </summary>
    Private ReadOnly m_sync As Ralvaria.DatabaseSyncClient.cDatabaseSync
    Private ReadOnly m_db As Ralvaria.Utilities.cDb
    Private ReadOnly m_dash As frmMusterDashboard

    ''' <summary>
    ''' OpenDemoSync deletes and rebuilds the database file with the demo rows, so each test starts
    ''' from the same data. Login 1 is the login that sees both map views in
    ''' DashboardReadsTheSignedInUsersPermittedMapViews.
    ''' </summary>
    Public Sub New()
        m_sync = OpenDemoSync()
        m_db = m_sync.GetDatabase("")
        m_dash = OpenDashboard(m_sync, 1)
    End Sub

    ''' <summary>
    ''' Reads the form's private m_MapInfo by reflection and keys the zone rectangles by zone name.
    ''' ToDictionary throws if two drawn zones share a name.
    ''' </summary>
    Private Function Zones(mv As frmMusterMapView) As Dictionary(Of String, MapZoneRect)
        Return CType(GetField(mv, "m_MapInfo"), MapInformation).lstMapZoneRect.ToDictionary(Function(z) z.data.name)
    End Function

    ''' <summary>The sync raises its events on its own thread.</summary>
    Private Sub FromSyncThread(a As Action)
        ' An exception from the action is caught on the worker thread and rethrown here after
        ' Join, so a failing handler fails the test instead of dying on the other thread. Pump
        ' then runs the message loop for about 300 ms before the caller asserts.
        Dim err As Exception = Nothing
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              a()
                                          Catch ex As Exception
                                              err = ex
                                          End Try
                                      End Sub)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Throw err
        Pump()
    End Sub

    ''' <summary>Activity 1: user 3 scanned at muster reader 1 of site 1, two minutes ago (UTC).</summary>
    Private Sub AddMusterScanTwoMinutesAgo()
        ' The id is fixed at 1 so the tests can name it in the handler's id lists. The timestamp
        ' is UTC now minus two minutes, which is why the stop watch is expected to read 00:02: and
        ' then seconds.
        m_db.ExecuteNonQuery("INSERT INTO muster_activities (id, muster_site_id, reader_id, user_id, zone_start_id, zone_end_id, timestamp) VALUES (1, 1, 1, 3, 2, 5, '" &
                             Date.UtcNow.AddMinutes(-2).ToString("yyyy-MM-dd HH:mm:ss") & "')")
    End Sub

    ''' <summary>
    ''' Texts of the Map View menu's drop-down items in menu order; the add, rename and delete
    ''' checks compare these.
    ''' </summary>
    Private Function MenuTexts() As String()
        Return MenuItem(m_dash, "MapViewToolStripMenuItem").DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub AUserMovingZoneChangesTheCountsAndTheBoxBlinks()
        ' Opened first so its zone list can be read after the update.
        Dim dv = ShowDataView(m_dash, m_dash.g_lstMapsViewForms(0))
        m_db.ExecuteNonQuery("UPDATE users_last_zone SET zone_id=2 WHERE id=1")
        ' Row 1 is announced as updated, not inserted, since only zone_id changed.
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("users_last_zone", 8, Ids(), Ids(1), Ids()))
        FromSyncThread(Sub() m_dash.SynchDoneHandler())
        Dim drawn = Zones(m_dash.g_lstMapsViewForms(0))
        ' Warehouse's 4 agrees with the zone 2 details report, which goes from 3 to 4 records
        ' after the same move of user 1 in OpenDetailsReportsRefreshWhenTheirRowsChange.
        Assert.Equal(4, drawn("Warehouse").count)
        Assert.Equal(2, drawn("Office").count)
        ' The zone whose count changed blinks, while the unchanged Building B does not.
        Assert.True(drawn("Warehouse").Blink)
        Assert.False(drawn("Building B").Blink)
        ' Each zone list row is read as name|count from its first two columns.
        Assert.Contains("Warehouse|4", CType(dv.Controls.Find("olvZones", True)(0), ObjectListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text))
        ' The blink stops by itself. Pump raises any wait that has a condition to at least 15000
        ' ms, so the 3000 given here still allows 15 seconds.
        Assert.True(Pump(Function() Not Zones(m_dash.g_lstMapsViewForms(0))("Warehouse").Blink, 3000))
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub ASoftDeletedObjectLeavesTheMap()
        ' The row is kept and only deleted_at is set, so id 7 goes in the updated list, and the
        ' map still drops the object.
        m_db.ExecuteNonQuery("UPDATE map_view_objects SET deleted_at='2024-06-03 09:00:00' WHERE id=7")
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("map_view_objects", 8, Ids(), Ids(7), Ids()))
        FromSyncThread(Sub() m_dash.SynchDoneHandler())
        ' Against the six zones drawn in MapViewTests, only Building B is missing after object 7's
        ' soft deletion.
        Assert.Equal({"Muster Point A", "Muster Point B", "Office", "Plant", "Warehouse"}, Zones(m_dash.g_lstMapsViewForms(0)).Keys.OrderBy(Function(k) k).ToArray())
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub MapViewsAreAddedRenamedAndRemovedInTheMenu()
        ' Reported in the inserted list; the menu appends the new view after the two existing
        ' ones.
        m_db.ExecuteNonQuery("INSERT INTO map_views (id, name, map_id, muster_site_id) VALUES (3, 'Yard', 1, 0)")
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("map_views", 3, Ids(3), Ids(), Ids()))
        Assert.Equal({"Main Site", "Building B", "Yard"}, MenuTexts())
        m_db.ExecuteNonQuery("UPDATE map_views SET name='Building B East' WHERE id=2")
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("map_views", 3, Ids(), Ids(2), Ids()))
        Assert.Equal({"Main Site", "Building B East", "Yard"}, MenuTexts())
        ' The open view's tab follows a rename once the flash timer has run over it.
        Dim mv = m_dash.g_lstMapsViewForms(0)
        ' Waits until the tab has been filled once, so the rename below is applied to a tab that
        ' already has text.
        Assert.True(Pump(Function() mv.TabText IsNot Nothing))
        m_db.ExecuteNonQuery("UPDATE map_views SET name='Main Campus' WHERE id=1")
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("map_views", 3, Ids(), Ids(1), Ids()))
        Assert.True(Pump(Function() mv.DockHandler.TabText = "Main Campus"))
        ' Deleting view 1, the one that is open, removes its menu item and closes its map form,
        ' which leaves the list of open map views empty.
        m_db.ExecuteNonQuery("DELETE FROM map_views WHERE id=1")
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("map_views", 2, Ids(), Ids(), Ids(1)))
        Pump()
        Assert.Equal({"Building B East", "Yard"}, MenuTexts())
        Assert.Empty(m_dash.g_lstMapsViewForms)
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub MusterStartsFlashesAndFinishMusterEndsIt()
        Dim dv = ShowDataView(m_dash, m_dash.g_lstMapsViewForms(0))
        Dim btnFinish = CType(dv.Controls.Find("btnFinishMuster", True)(0), Button)
        ' Disabled before any scan is added.
        Assert.False(btnFinish.Enabled)
        ' A scan at a muster reader, with the user's move into the muster area.
        AddMusterScanTwoMinutesAgo()
        ' Moves user 3 to zone 5, the scan's zone_end_id, and announces the move together with
        ' activity 1.
        m_db.ExecuteNonQuery("UPDATE users_last_zone SET zone_id=5 WHERE id=3")
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("muster_activities", 1, Ids(1), Ids(), Ids()))
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("users_last_zone", 8, Ids(), Ids(3), Ids()))
        FromSyncThread(Sub() m_dash.SynchDoneHandler())
        Assert.True(CBool(dv.HazardCondition))
        Assert.True(CBool(m_dash.g_lstMapsViewForms(0).HazardCondition))
        Assert.True(btnFinish.Enabled)
        Dim readers = CType(dv.Controls.Find("olvMusterReaders", True)(0), ObjectListView)
        Dim readerRow = Function() readers.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(i) i.Text).ToArray()
        ' The reader row is the reader name followed by three counts; the single scan of user 3 at
        ' reader 1 gives 1, 0, 1.
        Assert.Equal({"Muster Point A", "1", "0", "1"}, readerRow())
        ' Muster Point A's drawn count of 1 is that same single scan.
        Assert.Equal(1, Zones(m_dash.g_lstMapsViewForms(0))("Muster Point A").count)
        Assert.True(Pump(Function() dv.Controls.Find("lblStopWatch", True)(0).Text.StartsWith("00:02:")))
        ' After two toggles the hazard display is back in its marked state, with ⛔ at the start of
        ' the tab text.
        dv.ToggleHazardConditionDisplay()
        dv.ToggleHazardConditionDisplay()
        Assert.StartsWith("⛔", dv.TabText)

        ' Finishing queues a finish_muster request in activity_queue, with the site id in its JSON
        ' payload.
        btnFinish.PerformClick()
        Dim queued = m_db.GetDataTableBySQL("SELECT request_type, payload FROM activity_queue")
        Assert.Equal("finish_muster", queued.Rows(0)(0))
        Assert.Contains("""muster_site_id"":1", CStr(queued.Rows(0)(1)))

        ' The server clears the site's activities; the next sync removes them here.
        m_db.ExecuteNonQuery("DELETE FROM muster_activities")
        ' Activity 1 is announced as deleted. After the sync's end, hazard is off on both forms,
        ' the button is disabled and the reader counts are all zero.
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("muster_activities", 0, Ids(), Ids(), Ids(1)))
        FromSyncThread(Sub() m_dash.SynchDoneHandler())
        Assert.False(CBool(dv.HazardCondition))
        Assert.False(btnFinish.Enabled)
        Assert.False(CBool(m_dash.g_lstMapsViewForms(0).HazardCondition))
        Assert.Equal({"Muster Point A", "0", "0", "0"}, readerRow())
        m_dash.Close()
    End Sub

    <Fact>
    Public Sub ADataViewRestoredBehindTheMapTimesAMusterStartedBeforeItIsOpened()
        ' Activating the map view after opening the data view saves a layout with the data view
        ' behind the map. The dashboard is then reopened with bKeepLayout so that layout is
        ' restored.
        ShowDataView(m_dash, m_dash.g_lstMapsViewForms(0))
        m_dash.g_lstMapsViewForms(0).Activate()
        m_dash.SavePanelLocationsToMySettings()
        m_dash.Close()
        Dim dash = OpenDashboard(m_sync, 1, True)
        Dim dv = dash.g_lstDataViewForms(0)
        AddMusterScanTwoMinutesAgo()
        ' The scan arrives while the restored data view has not yet been activated; its stop watch
        ' must still count from the scan's time.
        FromSyncThread(Sub() dash.ListUpdatedHandler("muster_activities", 1, Ids(1), Ids(), Ids()))
        Assert.True(Pump(Function() dv.TabText IsNot Nothing))
        ' The tab title is the map view's name; the hazard mark is stripped before comparing.
        Assert.Equal("Main Site", dv.DockHandler.TabText.Replace("⛔", ""))
        dv.Activate()
        Assert.True(Pump(Function() dv.Controls.Find("lblStopWatch", True)(0).Text.StartsWith("00:02:")))
        dash.Close()
    End Sub

    <Fact>
    Public Sub OpenDetailsReportsRefreshWhenTheirRowsChange()
        Dim mapView = CType(GetField(m_dash.g_lstMapsViewForms(0), "m_mapView"), MapViewData)
        ' A zone report for zone 2 and a summary report, opened against the map view's private
        ' data.
        m_dash.ShowDetails(MapViewObjectData.RecordType.Zone, 2, mapView)
        m_dash.ShowDetails(MapViewObjectData.RecordType.Summary, 1, mapView)
        Pump()
        Assert.Equal({"Zone Details - Total Records: 3", "Total On Site - Total Records: 8"}, m_dash.g_lstDetailViewForms.Select(Function(f) f.Text).ToArray())
        m_db.ExecuteNonQuery("UPDATE users_last_zone SET zone_id=2 WHERE id=1")
        m_db.ExecuteNonQuery("UPDATE users_last_zone SET zone_id=0 WHERE id=2")
        ' User 1 moves into zone 2 and user 2 to zone 0, both in one updated list. No
        ' SynchDoneHandler follows, so the detail windows refresh on ListUpdatedHandler alone.
        FromSyncThread(Sub() m_dash.ListUpdatedHandler("users_last_zone", 8, Ids(), Ids(1, 2), Ids()))
        Pump()
        ' Zone 2 goes from 3 to 4 records and the on-site total from 8 to 7, so the user in zone 0
        ' is no longer counted on site.
        Assert.Equal({"Zone Details - Total Records: 4", "Total On Site - Total Records: 7"}, m_dash.g_lstDetailViewForms.Select(Function(f) f.Text).ToArray())
        m_dash.Close()
    End Sub
End Class
