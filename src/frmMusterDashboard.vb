' Runs the muster dashboard window. It starts the shared sync object, gets its database and
' settings, and hosts map views, map data grids and detail reports as panes in a dock panel, along
' with the sync's update-lists pane. LoadForms rebuilds everything in order: first from the
' logged-in user's login row, which sets the display name and the allowed dashboard IDs and column
' names, then from the dock layout XML kept in My.Settings.FormLocations. Sync events arrive
' through ListUpdatedHandler and SynchDoneHandler, which pass each change on to the shared API
' object and the tracked panes. Child panes raise events back here to open other views or detail
' reports, or to finish a muster. The m_bLoading flag, the three pane lists and the paired
' Add/Remove helpers together decide when layout changes are saved and which panes receive
' updates.
Imports System.IO
Imports System.Text
Imports Ralvaria.DatabaseSyncClient
Imports Ralvaria.Models
Imports Ralvaria.Utilities

Public Class frmMusterDashboard
    ''' <summary>
    ''' Passed in by the caller and kept across logins; Initialize must succeed before GetDatabase
    ''' and GetSettings are called on it in Load.
    ''' </summary>
    Private m_RalvariaSync As cDatabaseSync = Nothing
    Private m_db As cDb = Nothing
    ''' <summary>
    ''' True until Load has finished, again from Closing onward, and around the rebuild in
    ''' mnuSettings_Click; while it is True the dock and close events neither save the layout nor
    ''' drop panes from the lists.
    ''' </summary>
    Private m_bLoading As Boolean = True
    Private m_settings As cClientSettings = Nothing
    ''' <summary>
    ''' Built once in Load over the database; its lstMapViewData feeds the drop-down, the layout
    ''' restore and the default pane, and it is handed to every map view, data view and detail
    ''' report pane created here.
    ''' </summary>
    Private sharedAPI As XPEAPIAndDatabaseInterface = Nothing

    ''' <summary>
    ''' Login row ID that LoadForms uses to look up the user's name and dashboard permissions.
    ''' </summary>
    Private m_iLoginId As Integer = -1
    ''' <summary>
    ''' Open panes of each kind. ListUpdatedHandler walks all three lists, while SynchDoneHandler
    ''' and the flash timer walk only the first two; panes enter through the Add helpers and leave
    ''' through the Remove helpers.
    ''' </summary>
    Public g_lstMapsViewForms As New List(Of frmMusterMapView)
    Public g_lstDataViewForms As New List(Of frmMusterMapDataView)
    Public g_lstDetailViewForms As New List(Of frmDetailsReport)
    ''' <summary>
    ''' Pane taken from the sync object, fetched once and reused across rebuilds.
    ''' </summary>
    Public g_frmUpdateLists As frmUpdateLists = Nothing
    Dim m_sLoggedInUserName As String = ""
    ''' <summary>
    ''' Map view IDs from the login's settings; an empty list means every map view is allowed.
    ''' </summary>
    Private lstEnabledDashboards As New List(Of Integer)
    ''' <summary>
    ''' Column names, and UDF IDs as text, from the login's settings; an empty list shows every
    ''' column. Entries are compared by exact text, e.g. "[Last Name]" including its brackets.
    ''' </summary>
    Private lstEnabledDashboardColumns As New List(Of String)

    Public Sub New(sync As cDatabaseSync, iLoginID As Integer)
        InitializeComponent()
        m_iLoginId = iLoginID
        m_RalvariaSync = sync
    End Sub

    Private Sub frmMusterDashboard_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Upgrade copies user settings saved under an earlier application version into the current
        ' ones; the flag limits this to the first launch where it is still False.
        If My.Settings.SettingsUpdated = False Then
            My.Settings.Upgrade()
            My.Settings.SettingsUpdated = True
            My.Settings.Save()
        End If
        ' Holding Shift while the window opens wipes the saved dock layout, so LoadForms falls
        ' back to opening the first allowed map view.
        If (Control.ModifierKeys And Keys.Shift) <> 0 Then
            My.Settings.FormLocations = ""
        End If

        RestoreFormLocation()
        Dim sMsg As String = ""
        ' On failure Initialize leaves its reason in sMsg, which is shown before the form closes.
        Dim bRet As Boolean = m_RalvariaSync.Initialize(sMsg)

        If bRet Then
            ' Each handler is removed before it is added, so running Load again on the same sync
            ' object never attaches it twice; RemoveHandler on a handler that is not attached does
            ' nothing.
            RemoveHandler m_RalvariaSync.WebsocketConnected, AddressOf HandleConnected
            AddHandler m_RalvariaSync.WebsocketConnected, AddressOf HandleConnected
            RemoveHandler m_RalvariaSync.WebsocketDisconnected, AddressOf HandleDisconnected
            AddHandler m_RalvariaSync.WebsocketDisconnected, AddressOf HandleDisconnected
            RemoveHandler m_RalvariaSync.QueueThreadUpdated, AddressOf HandleQueueThreadUpdated
            AddHandler m_RalvariaSync.QueueThreadUpdated, AddressOf HandleQueueThreadUpdated
            RemoveHandler m_RalvariaSync.ListUpdated, AddressOf ListUpdatedHandler
            AddHandler m_RalvariaSync.ListUpdated, AddressOf ListUpdatedHandler
            RemoveHandler m_RalvariaSync.SyncDone, AddressOf SynchDoneHandler
            AddHandler m_RalvariaSync.SyncDone, AddressOf SynchDoneHandler

            ' The database is checked before the settings, so when both are missing only the
            ' database failure is reported.
            m_db = m_RalvariaSync.GetDatabase(sMsg)
            m_settings = m_RalvariaSync.GetSettings(sMsg)

            sharedAPI = New XPEAPIAndDatabaseInterface(m_db, Nothing)

            If m_db Is Nothing Then
                bRet = False
                sMsg = "Failed to get database: " & sMsg
            End If

            If bRet AndAlso m_settings Is Nothing Then
                bRet = False
                sMsg = "Failed to get settings: " & sMsg
            End If

            ' The flash timer starts only after the panes exist, since its ticks walk the pane
            ' lists.
            If bRet Then
                LoadForms()
                Me.tmrFlashOnActiveMuster.Enabled = True
            Else
                MsgBox(sMsg)
                Me.Close()
            End If
        Else
            MsgBox(sMsg)
            Me.Close()
        End If
        ' From here on, dock and close events save the layout; during the LoadForms call above
        ' they did not, because the flag was still True.
        m_bLoading = False
    End Sub

    Private Sub RestoreFormLocation()

        ' The saved location is applied only when at least 80% of the saved rectangle lies on the
        ' screens' working areas, so a window saved on a monitor that is gone is not placed off
        ' screen; otherwise only size and state are restored and the location stays unchanged.
        If IsOnScreen(My.Settings.FormLocation, My.Settings.FormSize) Then
            Me.Size = My.Settings.FormSize
            Me.Location = My.Settings.FormLocation
            Me.WindowState = My.Settings.FormWindowState
        Else
            Me.Size = My.Settings.FormSize
            Me.WindowState = My.Settings.FormWindowState
        End If

    End Sub

    Private Sub frmMusterDashboard_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' When the window is maximized or minimized, RestoreBounds holds its normal-size
        ' rectangle, and that rectangle is what gets saved so the next start has usable bounds.
        If Me.WindowState = FormWindowState.Normal Then
            My.Settings.FormSize = Me.Size
            My.Settings.FormLocation = Me.Location
        Else
            My.Settings.FormSize = Me.RestoreBounds.Size
            My.Settings.FormLocation = Me.RestoreBounds.Location
        End If

        ' Minimized is stored as Normal so the next start never opens minimized.
        If (Me.WindowState = FormWindowState.Normal) Or (Me.WindowState = FormWindowState.Maximized) Then
            My.Settings.FormWindowState = Me.WindowState
        Else
            My.Settings.FormWindowState = FormWindowState.Normal
        End If
        My.Settings.Save()
        ' A closed dashboard (e.g. after Logout) no longer handles the shared sync object's events.
        RemoveHandler m_RalvariaSync.WebsocketConnected, AddressOf HandleConnected
        RemoveHandler m_RalvariaSync.WebsocketDisconnected, AddressOf HandleDisconnected
        RemoveHandler m_RalvariaSync.QueueThreadUpdated, AddressOf HandleQueueThreadUpdated
        RemoveHandler m_RalvariaSync.ListUpdated, AddressOf ListUpdatedHandler
        RemoveHandler m_RalvariaSync.SyncDone, AddressOf SynchDoneHandler
        ' Setting the flag stops dock events raised while the panes close from saving a half
        ' torn-down layout or editing the pane lists.
        m_bLoading = True
    End Sub
    ''' <summary>
    ''' Sums the overlap of the rectangle with each screen's working area and compares it with the
    ''' given share of the rectangle's own area. Example: a 1000x800 window has area 800000, so the
    ''' default 0.8 needs 640000 visible; 900x800 on screen gives 720000 and passes. A zero-size
    ''' rectangle needs 0 and always passes.
    ''' </summary>
    Public Function IsOnScreen(ByVal RecLocation As Point, ByVal RecSize As Size,
                               Optional ByVal MinPercentOnScreen As Double = 0.8) As Boolean
        Dim OverlapArea As Double = 0
        Dim RecRect As Rectangle = New Rectangle(RecLocation, RecSize)
        For Each Scrn As Screen In Screen.AllScreens
            Dim Intersection As Rectangle = Rectangle.Intersect(RecRect, Scrn.WorkingArea)
            If Intersection.Width <> 0 And Intersection.Height <> 0 Then
                OverlapArea += (Intersection.Width * Intersection.Height)
            End If
        Next
        Return OverlapArea >= RecRect.Width * RecRect.Height * MinPercentOnScreen
    End Function

    Private Sub AddMapViewToDropDown(m As MapViewData)

        ' When called off the UI thread, the call is re-posted with BeginInvoke, which returns at
        ' once, so the item appears later. Map views the user may not open get no item, and each
        ' added item keeps its MapViewData in Tag for mapMenuItem_Click and for the update and
        ' remove lookups.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New ModifyMapViewToDropDownDelegate(AddressOf AddMapViewToDropDown), New Object() {m})
        Else

            If AllowedToOpenMapView(m.id) Then
                Dim tsi As New ToolStripMenuItem(m.ToString)
                tsi.Tag = m
                AddHandler tsi.Click, AddressOf mapMenuItem_Click
                Me.MapViewToolStripMenuItem.DropDownItems.Add(tsi)
            End If
        End If
    End Sub
    Private Sub UpdateDropDownMapViewItem(m As MapViewData)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New ModifyMapViewToDropDownDelegate(AddressOf UpdateDropDownMapViewItem), New Object() {m})
        Else
            ' The cast depends on every item in this drop-down having been added by
            ' AddMapViewToDropDown with a MapViewData Tag. Only the first item with the ID is
            ' refreshed, and a map view that has no item, such as one the user may not open, is
            ' not added here.
            For Each tsi As ToolStripDropDownItem In Me.MapViewToolStripMenuItem.DropDownItems
                If CType(tsi.Tag, MapViewData).id = m.id Then
                    tsi.Text = m.ToString
                    tsi.Tag = m
                    Exit Sub
                End If
            Next

        End If
    End Sub
    Private Sub RemoveMapViewFromDropDown(iID As Integer)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New RemoveMapViewFromDropDownDelegate(AddressOf RemoveMapViewFromDropDown), New Object() {iID})
        Else
            Dim tsiToRemove As ToolStripDropDownItem = Nothing
            For Each tsi As ToolStripDropDownItem In Me.MapViewToolStripMenuItem.DropDownItems
                If CType(tsi.Tag, MapViewData).id = iID Then
                    tsiToRemove = tsi
                    Exit For
                End If
            Next
            ' An ID with no menu item is ignored. The removal happens after the loop because
            ' removing inside the For Each would change the collection being walked.
            If tsiToRemove IsNot Nothing Then
                Me.MapViewToolStripMenuItem.DropDownItems.Remove(tsiToRemove)
            End If
        End If
    End Sub
    Private Sub LoadForms()
        ' Every pane is first taken out of the lists with its handlers removed, so old panes stop
        ' getting list updates and close events before the dock panel is cleared. Each Remove call
        ' shrinks its list, which is what ends these loops.
        While g_lstMapsViewForms.Count > 0
            Dim frm As frmMusterMapView = g_lstMapsViewForms(0)
            RemoveMapsViewForm(frm)
        End While
        While g_lstDataViewForms.Count > 0
            Dim frm As frmMusterMapDataView = g_lstDataViewForms(0)
            RemoveDataViewForm(frm)
        End While
        While g_lstDetailViewForms.Count > 0
            RemoveDetailsReportForm(g_lstDetailViewForms(0))
        End While

        ' Setting DockPanel to Nothing detaches the first content and takes it out of Contents, so
        ' the loop runs until the panel is empty.
        While Me.dockMain.Contents.Count > 0
            CType(Me.dockMain.Contents(0), WeifenLuo.WinFormsUI.Docking.DockContent).DockPanel = Nothing
        End While

        ' The login row sets the display name and both permission lists; if no row is found, the
        ' name stays empty and the lists keep whatever an earlier call left in them.
        m_sLoggedInUserName = ""
        Dim dDr As DataRowCollection = m_db.GetDataRowsBySQL("SELECT * from logins 
                                        INNER JOIN users on users.id=logins.user_id 
                                        LEFT JOIN client_settings on client_settings.id=logins.client_settings_id where logins.id=" & m_iLoginId)

        If dDr IsNot Nothing AndAlso dDr.Count > 0 Then
            Dim sFirstName = NullToString(dDr(0).Item("first_name"), "")
            Dim sLastName = NullToString(dDr(0).Item("last_name"), "")
            ' The name is built as last name, then ", " and the first name when one exists: last
            ' "L" and first "F" give "L, F", and a blank first name leaves just "L".
            m_sLoggedInUserName = sLastName
            If Not String.IsNullOrWhiteSpace(sFirstName) Then
                m_sLoggedInUserName &= ", " & sFirstName
            End If
            Dim sEnabledDashboards As String = NullToString(dDr(0).Item("enabled_muster_dashboards"), "")
            Dim sEnabledDbColumns As String = NullToString(dDr(0).Item("enabled_muster_dashboard_columns"), "")
            lstEnabledDashboards.Clear()
            If Not String.IsNullOrEmpty(sEnabledDashboards) Then
                ' IDs are split on ";" and blanks and non-numbers are skipped, so "3;7;;x" gives 3
                ' and 7.
                Dim arrIDs = sEnabledDashboards.Split(";")
                For Each sID In arrIDs
                    If Not String.IsNullOrWhiteSpace(sID) Then
                        Dim iID As Integer = 0
                        If Integer.TryParse(sID, iID) Then
                            lstEnabledDashboards.Add(iID)
                        End If
                    End If
                Next
            End If
            lstEnabledDashboardColumns.Clear()
            If Not String.IsNullOrEmpty(sEnabledDbColumns) Then
                Dim arrItems = sEnabledDbColumns.Split(";")
                For Each sCol In arrItems
                    If Not String.IsNullOrWhiteSpace(sCol) Then
                        lstEnabledDashboardColumns.Add(sCol)
                    End If
                Next
            End If

        End If

        ' The menu is rebuilt from the shared map view list, and each entry passes the permission
        ' check inside AddMapViewToDropDown.
        Me.MapViewToolStripMenuItem.DropDownItems.Clear()
        For Each m As MapViewData In sharedAPI.lstMapViewData
            AddMapViewToDropDown(m)
        Next
        ' The saved layout is replayed through GetContentFromPersistString, which creates each
        ' pane and adds it to the lists. Any exception while loading is swallowed, so a bad saved
        ' layout leads to the default pane below when nothing got docked.
        Dim sMyLocs As String = My.Settings.FormLocations
        If Not String.IsNullOrEmpty(sMyLocs) Then
            Try
                Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(sMyLocs)
                Using stream As New System.IO.MemoryStream(bytes)
                    'Restore the user's layout configuration
                    Me.dockMain.LoadFromXml(stream, New WeifenLuo.WinFormsUI.Docking.DeserializeDockContent(AddressOf GetContentFromPersistString))
                End Using
            Catch ex As Exception

            End Try
        End If

        Dim bAddedForms = False
        ' With no restored panes, only the first map view the user may open is shown, and the
        ' layout is saved at the end so the next start restores it.
        If dockMain.Contents.Count = 0 Then
            If sharedAPI.lstMapViewData IsNot Nothing AndAlso sharedAPI.lstMapViewData.Count > 0 Then
                For Each mapView In sharedAPI.lstMapViewData
                    If AllowedToOpenMapView(mapView.id) Then
                        Dim frm = New frmMusterMapView(sharedAPI, mapView)
                        AddMapsViewForm(frm)
                        frm.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.Document)
                        bAddedForms = True
                        Exit For
                    End If
                Next
            End If
        End If
        If g_frmUpdateLists Is Nothing Then
            g_frmUpdateLists = m_RalvariaSync.GetListsForm
        End If
        ' The update-lists pane is shown auto-hidden on the left on every rebuild, including after
        ' a restored layout has already placed it.
        g_frmUpdateLists.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.DockLeftAutoHide)

        If bAddedForms Then
            SavePanelLocationsToMySettings()
        End If
    End Sub

    ''' <summary>
    ''' Each Add helper subscribes the dashboard to the pane's events and its Remove counterpart
    ''' detaches the same set, so the two must stay in step whenever an event is added.
    ''' </summary>
    Private Sub AddDataViewForm(frm As frmMusterMapDataView)
        g_lstDataViewForms.Add(frm)
        AddHandler frm.FormClosed, AddressOf ChildFormClosed
        AddHandler frm.DockStateChanged, AddressOf PanelDockStateChanged
        AddHandler frm.FinishMuster, AddressOf MusterFinished
        AddHandler frm.ShowRecordDetails, AddressOf ShowDetails
    End Sub

    Private Sub RemoveDataViewForm(frm As frmMusterMapDataView)
        RemoveHandler frm.DockStateChanged, AddressOf PanelDockStateChanged
        RemoveHandler frm.FormClosed, AddressOf ChildFormClosed
        RemoveHandler frm.FinishMuster, AddressOf MusterFinished
        RemoveHandler frm.ShowRecordDetails, AddressOf ShowDetails
        g_lstDataViewForms.Remove(frm)
    End Sub

    Private Sub AddDetailsReportForm(ByRef frm As frmDetailsReport)
        g_lstDetailViewForms.Add(frm)
        AddHandler frm.DockStateChanged, AddressOf PanelDockStateChanged
        AddHandler frm.FormClosed, AddressOf ChildFormClosed
    End Sub

    Private Sub RemoveDetailsReportForm(frm As frmDetailsReport)
        RemoveHandler frm.DockStateChanged, AddressOf PanelDockStateChanged
        RemoveHandler frm.FormClosed, AddressOf ChildFormClosed
        g_lstDetailViewForms.Remove(frm)
    End Sub

    ''' <summary>
    ''' A new grid is built up front and dropped if one for the same map view is already open; the
    ''' loop has no Exit For, so the last match is used. Only a new grid is shown and added to the
    ''' lists, and in both cases the grid is activated and the layout saved.
    ''' </summary>
    Private Sub ShowMapViewDetails(mapView As MapViewData)
        Dim frm As New frmMusterMapDataView(sharedAPI, mapView)
        Dim bAlreadyLoaded = False

        'Check to see if the client is already displayed.  If so, let's use that one
        For Each grid In g_lstDataViewForms
            If grid.GetMapViewID = frm.GetMapViewID Then
                frm = grid
                bAlreadyLoaded = True
            End If
        Next
        If Not bAlreadyLoaded Then
            frm.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            AddDataViewForm(frm)
        End If

        frm.Activate()
        SavePanelLocationsToMySettings()
    End Sub
    Private Sub AddMapsViewForm(frm As frmMusterMapView)
        g_lstMapsViewForms.Add(frm)
        AddHandler frm.DockStateChanged, AddressOf PanelDockStateChanged
        AddHandler frm.FormClosed, AddressOf ChildFormClosed
        AddHandler frm.ShowDetailsView, AddressOf ShowMapViewDetails
        AddHandler frm.ShowOtherMapView, AddressOf ShowMapView
        AddHandler frm.ShowRecordDetails, AddressOf ShowDetails
    End Sub
    Private Sub RemoveMapsViewForm(frm As frmMusterMapView)
        RemoveHandler frm.DockStateChanged, AddressOf PanelDockStateChanged
        RemoveHandler frm.FormClosed, AddressOf ChildFormClosed
        RemoveHandler frm.ShowDetailsView, AddressOf ShowMapViewDetails
        RemoveHandler frm.ShowOtherMapView, AddressOf ShowMapView
        RemoveHandler frm.ShowRecordDetails, AddressOf ShowDetails
        g_lstMapsViewForms.Remove(frm)
    End Sub
    ''' <summary>
    ''' Reached from a map view pane's ShowOtherMapView event. A map view the user may not open is
    ''' ignored without saving. Otherwise an open pane for the ID is activated, or the record is
    ''' read from the database rather than from lstMapViewData; if that finds nothing, no pane opens
    ''' and nothing is saved.
    ''' </summary>
    Private Sub ShowMapView(iMapViewID As Integer)
        If AllowedToOpenMapView(iMapViewID) Then
            Dim bAlreadyLoaded = False
            'Check to see if the client is already displayed.  If so, let's use that one
            For Each frm In g_lstMapsViewForms
                If frm.GetMapViewID = iMapViewID Then
                    frm.Activate()
                    bAlreadyLoaded = True
                    Exit For
                End If
            Next

            If Not bAlreadyLoaded Then
                Dim newMapView = sharedAPI.GetRecordFromDB(Of MapViewData)(iMapViewID)
                If newMapView IsNot Nothing Then
                    bAlreadyLoaded = True
                    Dim frm = New frmMusterMapView(sharedAPI, newMapView)
                    AddMapsViewForm(frm)
                    frm.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.Document)
                End If
            End If

            If bAlreadyLoaded Then
                SavePanelLocationsToMySettings()
            End If
        End If
    End Sub

    Private Sub mapMenuItem_Click(sender As Object, e As EventArgs)
        ' The Tag is the MapViewData set in AddMapViewToDropDown, and only allowed map views got a
        ' menu item, so the permission check is not repeated. The layout is saved even when an
        ' open pane is only activated.
        Dim mapView As BaseData = sender.Tag
        Dim bAlreadyLoaded = False

        'Check to see if the client is already displayed.  If so, let's use that one
        For Each frm In g_lstMapsViewForms
            If frm.GetMapViewID = mapView.id Then
                frm.Activate()
                bAlreadyLoaded = True
                Exit For
            End If
        Next

        If Not bAlreadyLoaded Then
            Dim frm = New frmMusterMapView(sharedAPI, mapView)
            AddMapsViewForm(frm)
            frm.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        End If
        SavePanelLocationsToMySettings()

    End Sub
    Private Sub mnuSettings_Click(sender As Object, e As EventArgs) Handles mnuSettings.Click
        Dim bChanged As Boolean = False
        m_RalvariaSync.OpenSettings(bChanged)

        ' After the settings dialog, an empty credential or reader ID on the settings object
        ' closes the dashboard instead of rebuilding it.
        If (String.IsNullOrEmpty(m_settings.Credential)) Or (String.IsNullOrEmpty(m_settings.ReaderID)) Then
            MsgBox("Maps Client is not connected to a server.  Exiting Application")
            Me.Close()
            Exit Sub
        End If
        ' The flag keeps the dock events from saving the layout while LoadForms takes the panes
        ' down and builds them again from it.
        If bChanged Then
            m_bLoading = True
            LoadForms()
            m_bLoading = False
        End If
    End Sub

    Private Sub miChangeDatabase_Click(sender As Object, e As EventArgs) Handles miChangeDatabase.Click
        objDBInfo.ShowSetDialogInfo(g_sConn, g_iConnType)
    End Sub

    Private Sub SyncNowToolStripMenuItem_Click(sender As Object, e As EventArgs)
        m_RalvariaSync.SyncNow()
    End Sub

    Private Sub SynchronizeNowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SynchronizeNowToolStripMenuItem.Click
        ' Forces a sync, then refreshes the reader stream when GetServerSync returns an object.
        m_RalvariaSync.SyncNow()
        Dim ss As cServerSync = m_RalvariaSync.GetServerSync
        If ss IsNot Nothing Then
            ss.RefreshReaderStream()
        End If
    End Sub

    Private Sub ShowListsUpdateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowListsUpdateToolStripMenuItem.Click
        ' Toggles the pane and keeps the menu text naming the next action; showing it again docks
        ' it on the left, not auto-hidden as LoadForms does.
        If g_frmUpdateLists.Visible Then
            g_frmUpdateLists.Hide()
            ShowListsUpdateToolStripMenuItem.Text = "Show Update Lists"
        Else
            g_frmUpdateLists.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.DockLeft)
            ShowListsUpdateToolStripMenuItem.Text = "Hide Update Lists"
        End If

    End Sub
    Public Sub HandleConnected()
        ' Both connection handlers swap the sync menu icon on the UI thread and share the
        ' parameterless HandleDisconnectedDelegate for re-posting.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New HandleDisconnectedDelegate(AddressOf HandleConnected))
        Else
            Me.SynchronizeNowToolStripMenuItem.Image = My.Resources.ic_server_connected

        End If
    End Sub
    Public Sub HandleDisconnected()
        If Me.InvokeRequired Then
            Me.BeginInvoke(New HandleDisconnectedDelegate(AddressOf HandleDisconnected))
        Else
            Me.SynchronizeNowToolStripMenuItem.Image = My.Resources.ic_server_disconnected
        End If
    End Sub


    Public Sub HandleQueueThreadUpdated(iSize As Integer)
    End Sub
    '' **************************************************************
    '' A list has been updated from the server.  SList should be the name of the table.
    '' iCount is the number of records in the table.
    '' lstInserted gives a list of ID's that were new
    '' lstUpdated gives a list of ID's that were updated
    '' lstRemoved gives a list of ID's that were deleted in some way
    ''
    '' Based on the list, we can update the appropriate SHARED data object that sits in SharedData, and we can correspondingly
    '' call each form to update their stuf if they are using one of the named tables
    '' **************************************************************
    Public Sub ListUpdatedHandler(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))

        ' The shared API object gets the change before the panes do, and the drop-down lookups
        ' below read its lstMapViewData afterwards.
        If sharedAPI IsNot Nothing Then
            sharedAPI.ListUpdatedHandler(sList, iCount, lstInserted, lstupdated, lstRemoved)
        End If
        For Each frm As frmMusterMapView In g_lstMapsViewForms
            frm.ListUpdatedHandler(sList, iCount, lstInserted, lstupdated, lstRemoved)
        Next

        For Each frm As frmMusterMapDataView In g_lstDataViewForms
            frm.ListUpdatedHandler(sList, iCount, lstInserted, lstupdated, lstRemoved)
        Next

        For Each frm As frmDetailsReport In g_lstDetailViewForms
            frm.ListUpdatedHandler(sList, iCount, lstInserted, lstupdated, lstRemoved)
        Next

        If g_frmUpdateLists IsNot Nothing Then
            g_frmUpdateLists.WriteMessage("List Updated: " & sList & " Count: " & iCount, LOG_LEVEL.INFO_MSG)
        End If

        ' For map_views only, the drop-down follows the change. Inserted and updated IDs are
        ' looked up in lstMapViewData and skipped if absent, inserted ones still pass the
        ' permission check, and removed IDs drop their menu item if one exists.
        If sList = "map_views" Then
            For Each i In lstInserted
                If sList = "map_views" Then
                    Dim d As MapViewData = Nothing
                    For Each temp In sharedAPI.lstMapViewData
                        If temp.id = i Then
                            d = temp
                            Exit For
                        End If
                    Next
                    If d IsNot Nothing Then
                        AddMapViewToDropDown(d)
                    End If
                End If
            Next
            For Each i In lstupdated
                If sList = "map_views" Then
                    Dim d As MapViewData = Nothing
                    For Each temp In sharedAPI.lstMapViewData
                        If temp.id = i Then
                            d = temp
                            Exit For
                        End If
                    Next
                    If d IsNot Nothing Then
                        UpdateDropDownMapViewItem(d)
                    End If
                End If
            Next
            For Each i In lstRemoved
                If sList = "map_views" Then
                    RemoveMapViewFromDropDown(i)
                End If
            Next
        End If


    End Sub
    '' **************************************************************
    '' A Full synchronization of ALL of the tables have been completed.  We 
    '' should update forms accordingly.  Note that if we are updating a list in this form
    '' with something like a users, users_udfs, and phones, we should really
    ''wait until all three are down-synched before we send a synched-done update.
    ''
    '' **************************************************************
    Public Sub SynchDoneHandler()
        ' Only map view and data view panes are told; detail report panes are not in these loops.
        For Each frm As frmMusterMapView In g_lstMapsViewForms
            frm.SynchDoneHandler()
        Next
        For Each frm As frmMusterMapDataView In g_lstDataViewForms
            frm.SynchDoneHandler()
        Next
    End Sub

    Private Sub ChildFormClosed(sender As Object, e As FormClosedEventArgs)
        ' While loading, closes are ignored because LoadForms has already taken the panes out of
        ' the lists. Otherwise the pane is dropped from its list by type and the layout saved.
        If Not m_bLoading Then
            If TypeOf (sender) Is frmMusterMapView Then
                RemoveMapsViewForm(CType(sender, frmMusterMapView))
            End If
            If TypeOf (sender) Is frmMusterMapDataView Then
                RemoveDataViewForm(CType(sender, frmMusterMapDataView))
            End If
            If TypeOf (sender) Is frmDetailsReport Then
                RemoveDetailsReportForm(CType(sender, frmDetailsReport))
            End If

            SavePanelLocationsToMySettings()
        End If
    End Sub
    Private Sub PanelDockStateChanged(sender As Object, e As EventArgs)
        ' Dock changes are saved as they happen so the stored layout follows the screen, except
        ' while m_bLoading is True.
        If Not m_bLoading Then
            SavePanelLocationsToMySettings()
        End If
    End Sub
    Private Sub dockMain_ContentAdded(sender As Object, e As WeifenLuo.WinFormsUI.Docking.DockContentEventArgs) Handles dockMain.ContentAdded
        If Not m_bLoading Then SavePanelLocationsToMySettings()
    End Sub

    Private Sub dockMain_ContentRemoved(sender As Object, e As WeifenLuo.WinFormsUI.Docking.DockContentEventArgs) Handles dockMain.ContentRemoved
        If Not m_bLoading Then SavePanelLocationsToMySettings()
    End Sub

    Private Sub dockMain_DocumentDragged(sender As Object, e As EventArgs) Handles dockMain.DocumentDragged
        If Not m_bLoading Then SavePanelLocationsToMySettings()
    End Sub

    ''' <summary>
    ''' Serialises the dock layout as UTF-8 XML and keeps it as a string in FormLocations; LoadForms
    ''' turns it back into UTF-8 bytes the same way before reading it.
    ''' </summary>
    Public Sub SavePanelLocationsToMySettings()
        Dim sMyLocs As String = ""
        Using memory = New MemoryStream()
            'Save the user's layout configuration
            Me.dockMain.SaveAsXml(memory, Encoding.UTF8)
            ' The position is reset so the reader starts at the beginning of what SaveAsXml wrote.
            memory.Position = 0
            Using reader = New StreamReader(memory)
                sMyLocs = reader.ReadToEnd()
            End Using
        End Using
        My.Settings.FormLocations = sMyLocs
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' An empty or missing list allows every ID; otherwise only listed IDs pass. With 3 and 7
    ''' listed, 7 passes and 5 does not.
    ''' </summary>
    Private Function AllowedToOpenMapView(iMusterDashboardID As Integer) As Boolean
        Dim bRet As Boolean = True
        If lstEnabledDashboards IsNot Nothing AndAlso lstEnabledDashboards.Count > 0 Then
            bRet = lstEnabledDashboards.Contains(iMusterDashboardID)
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Called by LoadFromXml once per saved pane. The pane kind comes from the type name found
    ''' inside the persist string, and the map view ID from the text after its last comma, so
    ''' "…frmMusterMapView,5" gives 5. A Nothing result creates no pane; this happens for an
    ''' unreadable ID, a map view the user may not open, or one no longer in lstMapViewData.
    ''' </summary>
    Private Function GetContentFromPersistString(ByVal persistString As String) As WeifenLuo.WinFormsUI.Docking.IDockContent
        Dim frm As WeifenLuo.WinFormsUI.Docking.DockContent = Nothing
        If persistString.Contains(GetType(frmMusterMapView).Name) Then
            Dim iMapViewID As Integer = -1
            If Integer.TryParse(persistString.Substring(persistString.LastIndexOf(",") + 1), iMapViewID) = False Then
                iMapViewID = -1
                frm = Nothing
            ElseIf AllowedToOpenMapView(iMapViewID) Then
                For Each mapView In sharedAPI.lstMapViewData
                    If mapView.id = iMapViewID Then
                        frm = New frmMusterMapView(sharedAPI, mapView)
                        AddMapsViewForm(frm)
                        Exit For
                    End If
                Next
            End If
        ElseIf persistString.Contains(GetType(frmMusterMapDataView).Name) Then
            Dim iMapViewID As Integer = -1
            If Integer.TryParse(persistString.Substring(persistString.LastIndexOf(",") + 1), iMapViewID) = False Then
                iMapViewID = -1
                frm = Nothing
            ElseIf AllowedToOpenMapView(iMapViewID) Then
                For Each mapView In sharedAPI.lstMapViewData
                    If mapView.id = iMapViewID Then
                        frm = New frmMusterMapDataView(sharedAPI, mapView)
                        AddDataViewForm(frm)
                        Exit For
                    End If
                Next
            End If
        ElseIf persistString.Contains(GetType(frmDetailsReport).Name) Then
            ' Details strings are split on commas into record type (field 1), record ID (field 2)
            ' and map view ID (field 3), so "…,1,42,5" opens record 42 of type 1 in map view 5.
            ' With fewer than four fields the map view ID stays -1 and no pane is made.
            Dim iMapViewID As Integer = -1
            Dim iRecordType As Integer = MapViewObjectData.RecordType.Zone
            Dim iRecordID As Integer = -1

            Dim arrValues As String() = persistString.Split(",")

            If arrValues.Length > 1 Then
                If Integer.TryParse(arrValues(1), iRecordType) = False Then
                    iRecordType = -1
                End If
            End If
            If arrValues.Length > 2 Then
                If Integer.TryParse(arrValues(2), iRecordID) = False Then
                    iRecordID = -1
                End If
            End If
            If arrValues.Length > 3 Then
                If Integer.TryParse(arrValues(3), iMapViewID) = False Then
                    iMapViewID = -1
                End If
            End If
            ' A negative record ID is accepted only with record type 0; a negative record type or
            ' map view ID is always rejected.
            If (iRecordID < 0) AndAlso (iRecordType > 0) Then
                frm = Nothing
            ElseIf (iRecordType < 0) OrElse (iMapViewID < 0) Then
                frm = Nothing
            Else
                If AllowedToOpenMapView(iMapViewID) Then
                    Dim args As DetailReportArguments = Nothing
                    BuildDetailArguments(iRecordType, iRecordID, iMapViewID, args)

                    frm = New frmDetailsReport(args, m_db, sharedAPI)
                    AddDetailsReportForm(frm)
                End If
            End If
        ElseIf persistString.Contains(GetType(frmUpdateLists).Name) Then
            ' The pane is taken from the sync object and stored, so LoadForms afterwards shows
            ' this same pane instead of fetching another.
            g_frmUpdateLists = m_RalvariaSync.GetListsForm
            frm = g_frmUpdateLists
        End If
        Return frm
    End Function


    Private Sub ReportsToolStripMenuItem_Click(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Builds a select item that turns a timestamp field into local time under the given alias: on
    ''' SQL Server by shifting to the server's current time zone offset, on SQLite with the
    ''' 'localtime' modifier. Other database types get an empty string.
    ''' </summary>
    Private Function sTimestampHelper(sFieldNameIn As String, Optional sAlias As String = "[Timestamp]") As String
        Dim sRet As String = ""
        If m_db.GetDBType = DB_TYPES.SQLServer Then
            sRet = "CONVERT(datetime,SWITCHOFFSET(CONVERT(datetimeoffset, " & sFieldNameIn & "), DATENAME(TzOffset, SYSDATETIMEOFFSET()))) as " & sAlias
        ElseIf m_db.GetDBType = DB_TYPES.SQLite Then
            sRet = " DATETIME(" & sFieldNameIn & ", 'localtime') as " & sAlias
        Else

        End If
        Return sRet
    End Function
    ''' <summary>
    ''' Builds one correlated subquery per globally shown UDF the user may see, each ending in a
    ''' comma so more columns can follow. Permission uses the UDF ID as text, e.g. "4", not a
    ''' bracketed name. On SQL Server, ID 4 named Dept gives (SELECT TOP 1 [VALUE] … udf_id=4) AS
    ''' [Dept],.
    ''' </summary>
    Private Function BuildUDFsHelper() As String
        Dim sSelectUDFsCls As New StringBuilder()
        Dim sSelectSQL = "SELECT udfs.id, udfs.name  from udfs WHERE udfs.show_globally=1 ORDER by name ASC"
        Dim dt As DataTable = m_db.GetDataTableBySQL(sSelectSQL)
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                If UserAllowedToSeeColumn(NullToString(dr.Item("id"))) Then
                    If m_db.GetDBType = DB_TYPES.SQLServer Then 'db_sqlserver
                        sSelectUDFsCls.Append("(SELECT TOP 1 [VALUE] from users_udfs where users_udfs.user_id=users.id AND users_udfs.udf_id=")
                    Else
                        sSelectUDFsCls.Append("(SELECT [VALUE] from users_udfs where users_udfs.user_id=users.id AND  users_udfs.udf_id=")
                    End If
                    sSelectUDFsCls.Append(NullToInteger(dr.Item("id")))
                    If m_db.GetDBType = DB_TYPES.SQLServer Then 'db_sqlserver
                        sSelectUDFsCls.Append(") AS [")
                    Else
                        sSelectUDFsCls.Append(" LIMIT 1) AS [")
                    End If
                    ' A "]" in the name is doubled so the alias stays a single bracketed
                    ' identifier.
                    sSelectUDFsCls.Append(NullToString(dr.Item("name")).Replace("]", "]]"))
                    sSelectUDFsCls.Append("],")
                End If

            Next
        End If
        Return sSelectUDFsCls.ToString
    End Function

    Private Function UserAllowedToSeeColumn(sColumnName As String) As Boolean
        Dim bRet As Boolean = True
        If lstEnabledDashboardColumns IsNot Nothing AndAlso lstEnabledDashboardColumns.Count > 0 Then
            bRet = lstEnabledDashboardColumns.Contains(sColumnName)
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Assembles the column list of a detail query in a fixed order: employee number, names, badge,
    ''' UDFs, reader, optional zone, then the timestamp. Every earlier piece ends with a comma and
    ''' the timestamp item has none, so the list closes once that item is produced.
    ''' </summary>
    Private Function BuildUsersSelectArgument(sTimestampField As String, bIncludeZone As Boolean) As String

        Dim sSelectTimestampSQL = sTimestampHelper(sTimestampField, "[Timestamp]")
        Dim sUdfSQL = BuildUDFsHelper()
        Dim sSelectSQL As String = "SELECT "
        If UserAllowedToSeeColumn("[Employee No]") Then
            sSelectSQL &= "users.employee_no as [Employee No],"
        End If
        If UserAllowedToSeeColumn("[Last Name]") Then
            sSelectSQL &= "users.last_name as [Last Name],"
        End If
        If UserAllowedToSeeColumn("[First Name]") Then
            sSelectSQL &= "users.first_name as [First Name],"
        End If
        If UserAllowedToSeeColumn("[Badge No]") Then
            ' Badges are sorted by invalid ascending, then by newest ID, so a valid badge is
            ' preferred and the newest among equals is taken.
            If m_db.GetDBType = DB_TYPES.SQLServer Then
                sSelectSQL &= "(SELECT TOP 1 badge_no from badges WHERE badges.user_id=users.id ORDER BY invalid ASC, id DESC) as [Badge No],"
            Else
                sSelectSQL &= "(SELECT badge_no from badges WHERE badges.user_id=users.id ORDER BY invalid ASC, id DESC LIMIT 1) as [Badge No],"
            End If
        End If
        sSelectSQL &= sUdfSQL
        If UserAllowedToSeeColumn("[Reader]") Then
            sSelectSQL &= "readers.name as [Reader],"
        End If
        If bIncludeZone Then
            If UserAllowedToSeeColumn("[Zone]") Then
                sSelectSQL &= "zones.name as [Zone],"
            End If
        End If
        sSelectSQL &= sSelectTimestampSQL
        Return sSelectSQL

    End Function

    ''' <summary>
    ''' Returns Nothing when no summary row has the ID.
    ''' </summary>
    Private Function GetSummaryRecord(iSummaryID As Integer) As MapViewSummaryData
        Dim sSQL = "SELECT * from map_view_summaries where id=" & iSummaryID
        Dim dt As DataTable = m_db.GetDataTableBySQL(sSQL)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Return New MapViewSummaryData(dt.Rows(0))
        End If
        Return Nothing
    End Function
    Private Sub BuildDetailArguments(rt As MapViewObjectData.RecordType, recordId As Integer, mapViewID As Integer, ByRef DetailArgs As DetailReportArguments)
        ' DetailArgs is always replaced by a new object; record types other than the three below
        ' leave Title and Query unset.
        DetailArgs = New DetailReportArguments

        DetailArgs.RecordType = rt
        DetailArgs.MapViewID = mapViewID
        DetailArgs.RecordID = recordId
        Select Case rt
            Case MapViewObjectData.RecordType.Zone
                DetailArgs.Title = "Zone Details"
                ' A zone's details list rows whose zone_id or parent_zone_id matches the ID,
                ' newest zone timestamp first.
                Dim sContext = " WHERE zone_id = " & recordId & " or parent_zone_id= " & recordId

                ' An ID of 0 or less switches to all zones linked to this map view through
                ' map_view_objects rows with record_type 0.
                If recordId <= 0 Then
                    DetailArgs.Title = "All Zones"
                    sContext = " INNER JOIN map_view_objects ON  map_view_objects.record_id=zones.id WHERE map_view_objects.record_type = 0 AND map_view_objects.map_view_id=" & mapViewID
                End If
                DetailArgs.Query = BuildUsersSelectArgument("current_zone_timestamp", True) & " FROM users_last_zone 
                    INNER JOIN users on users.id=users_last_zone.user_id 
                    LEFT JOIN companies on users.company_id=companies.id 
                    INNER JOIN zones on zones.id = users_last_zone.zone_id                     
                    LEFT JOIN readers on readers.id = users_last_zone.last_seen_reader_id
                    " & sContext & " ORDER BY current_zone_timestamp DESC"

            Case MapViewObjectData.RecordType.MusterReader
                DetailArgs.Title = "Muster Reader Details"
                ' Lists each muster activity at the reader, oldest first; the LEFT JOINs keep
                ' activities that have no matching user or reader row.
                DetailArgs.Query = BuildUsersSelectArgument("timestamp", False) & " FROM muster_activities 
                             LEFT JOIN users on users.id=muster_activities.user_id
                             LEFT JOIN readers on readers.id = muster_activities.reader_id
                             LEFT JOIN companies on users.company_id=companies.id 
                  WHERE reader_id = " & recordId & " ORDER BY timestamp ASC"

            Case MapViewObjectData.RecordType.Summary
                Dim s = GetSummaryRecord(recordId)
                ' The summary's stored SQL, with REPLACE_MAP_VIEW_ID swapped for the map view ID,
                ' becomes the user ID subquery. With no summary row, IN (NULL) matches no users
                ' and the title falls back to Details.
                Dim userSelectIDs = "NULL"
                If s IsNot Nothing Then
                    userSelectIDs = s.query_sql.Replace("REPLACE_MAP_VIEW_ID", mapViewID.ToString)
                    DetailArgs.Title = s.name
                Else
                    DetailArgs.Title = "Details"
                End If
                DetailArgs.Query = BuildUsersSelectArgument("current_zone_timestamp", True) & " FROM users_last_zone 
                    INNER JOIN users on users.id=users_last_zone.user_id 
                    LEFT JOIN companies on users.company_id=companies.id 
                    INNER JOIN zones on zones.id = users_last_zone.zone_id                     
                    LEFT JOIN readers on readers.id = users_last_zone.last_seen_reader_id WHERE users.id IN (" & userSelectIDs & ") ORDER BY current_zone_timestamp DESC"

        End Select

    End Sub

    ''' <summary>
    ''' Always opens a new pane, even if one with the same arguments is already open. Errors while
    ''' creating or showing it are shown in a message box.
    ''' </summary>
    Public Sub ShowDetails(rt As MapViewObjectData.RecordType, id As Integer, mapView As MapViewData)

        Dim args As DetailReportArguments = Nothing
        ' mapView must not be Nothing, because its id is read here before the Try and the
        ' arguments are built outside it.
        BuildDetailArguments(rt, id, mapView.id, args)
        Try

            Dim frm As New frmDetailsReport(args, m_db, sharedAPI)
            frm.Show(dockMain, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            AddDetailsReportForm(frm)
            SavePanelLocationsToMySettings()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    Public Sub MusterFinished(iSiteID As Integer)
        Dim sResult As String = ""
        ' Raised by a data view pane. When sharedAPI.bUseAPI is set the muster is finished through
        ' the API directly; otherwise a finish request for the site is queued through the sync
        ' object with cDb.UtcNowForDBInsert as its time.
        If sharedAPI.bUseAPI Then
            sharedAPI.API.FinishMuster(iSiteID, -1, Nothing, Nothing, False, sResult)
        Else
            Dim objDbRequest As cBaseRequest = New cFinishMusterRequest(iSiteID, -1)
            m_RalvariaSync.EnqueueRequest(m_db, objDbRequest, Nothing, Nothing, sResult, cDb.UtcNowForDBInsert)
        End If

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub AutoScaleButton1_Click(sender As Object, e As EventArgs) Handles AutoScaleButton1.Click

        ' Flips the split container between horizontal and vertical.
        If NonFlickerSplitContainer1.Orientation = Orientation.Horizontal Then
            NonFlickerSplitContainer1.Orientation = Orientation.Vertical
        Else
            NonFlickerSplitContainer1.Orientation = Orientation.Horizontal
        End If

    End Sub

    Private Sub frmMusterDashboard_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        ' Layout is held off for the whole drag and runs once when the resize ends.
        Me.SuspendLayout()
    End Sub

    Private Sub frmMusterDashboard_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Me.ResumeLayout()
    End Sub

    Private Sub LogoutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogoutToolStripMenuItem.Click
        ' On a form shown as a dialog, setting DialogResult closes it and hands OK back to the
        ' caller; Closing then detaches the sync handlers.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub tmrFlashOnActiveMuster_Tick(sender As Object, e As EventArgs) Handles tmrFlashOnActiveMuster.Tick
        ' Each tick flips the hazard display of every map and data pane that is in a hazard
        ' condition, so those panes flash at the timer's interval, and clears it on the rest.
        ' Detail report panes are not touched.
        For Each grid In g_lstMapsViewForms
            If grid.HazardCondition Then
                grid.ToggleHazardConditionDisplay()
            Else
                grid.ClearHazardCondition()
            End If
        Next

        For Each grid In g_lstDataViewForms
            If grid.HazardCondition Then
                grid.ToggleHazardConditionDisplay()
            Else
                grid.ClearHazardCondition()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegates used to re-post calls to the UI thread through BeginInvoke.
    ''' </summary>
    Public Delegate Sub ModifyMapViewToDropDownDelegate(m As MapViewData)
    Public Delegate Sub RemoveMapViewFromDropDownDelegate(iID As Integer)
    Public Delegate Sub HandleDisconnectedDelegate()
    Private Delegate Sub HandleQueueThreadUpdatedDelegate(iSize As Integer)
End Class
