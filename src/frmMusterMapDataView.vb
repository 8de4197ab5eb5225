' Shows one map view's live muster status in a dockable pane: a list of summary query results, a
' list of muster readers with granted and rejected scan counts, a list of zones with occupancy,
' and a stopwatch counting from the earliest muster activity at the view's site. All data comes
' through the shared API object given to the constructor, and the lists are first built in the
' Load handler. Change notices arrive through ListUpdatedHandler, possibly off the UI thread; it
' patches the caches and sets flags, and SynchDoneHandler then rebuilds the lists once per sync.
' The muster timer sets the hazard state that HazardCondition exposes and that the toggle and
' clear methods paint, while double-clicks and the finish button are passed to the owner as
' events.
Imports BrightIdeasSoftware
Imports Ralvaria.Models

Public Class frmMusterMapDataView
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent
    Private m_bLoading As Boolean = True
    ''' <summary>
    ''' The map view this pane shows. Almost every member reads it, so it must not be Nothing. It is
    ''' replaced when the map_views table reports an update for the same id.
    ''' </summary>
    Private m_mapView As MapViewData = Nothing
    Private m_sharedAPI As XPEAPIAndDatabaseInterface = Nothing
    ''' <summary>
    ''' Map view objects of this view, keyed by object id, doors included. A full load skips objects
    ''' marked exclude_from_details, and their RecordData is refreshed from the reader and zone
    ''' caches after every list update.
    ''' </summary>
    Private m_htSelectedMapViewObjects As New Hashtable
    ''' <summary>
    ''' Summaries of this view keyed by summary id, rebuilt by UpdateAllSummaries and patched by
    ''' map_view_summaries notices.
    ''' </summary>
    Private m_htSelectedMapViewSummaries As New Hashtable
    Private m_htAllMusterActivities As New Hashtable
    Private m_htUserOccupancy As New Hashtable

    ''' <summary>
    ''' Raised on a double-click in any of the three lists with the record type and id. The zones
    ''' Total row passes -1 as the id.
    ''' </summary>
    Public Event ShowRecordDetails(ByVal rt As MapViewObjectData.RecordType, ByVal id As Integer, mapView As MapViewData)
    ''' <summary>
    ''' Raised by the finish button with the view's muster site id; this pane does not stop its own
    ''' timer in response.
    ''' </summary>
    Public Event FinishMuster(iSiteID As Integer)
    Private m_bHazard As Boolean = False
    Private m_bShowingHazard As Boolean = False

    ''' <summary>
    ''' Changes to any of these tables make the next SynchDoneHandler rebuild the reader and zone
    ''' lists, not just refresh them.
    ''' </summary>
    Private lstTablesForcingUpdates As New List(Of String)({"readers", "zones", "map_views", "map_view_objects", "users_last_zone", "muster_activities"})

    Public Function GetMapViewID() As Integer
        Return m_mapView.id
    End Function

    ''' <summary>
    ''' Only stores its inputs; nothing is queried until the Load event runs LoadAllDetails.
    ''' </summary>
    Public Sub New(api As XPEAPIAndDatabaseInterface, mapView As MapViewData)
        InitializeComponent()
        m_mapView = mapView
        m_sharedAPI = api
    End Sub

    Protected Overrides Function GetPersistString() As String
        ' Appends the map view id to the docking library's persist string, for example base text
        ' plus ",12", so that panes of this same form type can be told apart in a saved layout.
        Return MyBase.GetPersistString() & "," & GetMapViewID().ToString()
    End Function
    ''' <summary>
    ''' True from the time StartMusterTimer runs until StopMusterTimer or ClearHazardCondition
    ''' clears it.
    ''' </summary>
    ReadOnly Property HazardCondition As Boolean
        Get
            Return m_bHazard
        End Get
    End Property
    Public Sub ClearHazardCondition()

        ' The tab is given the map view's current name, which also removes every marker, so it
        ' follows a rename and is right for a pane that has not loaded yet.
        Me.TabText = m_mapView.name

        m_bHazard = False
        m_bShowingHazard = False

        Me.BackColor = SystemColors.Control
        SplitContainer1.BackColor = SystemColors.Control
        lblStopWatch.ForeColor = Color.Red

    End Sub

    ''' <summary>
    ''' Each call paints the opposite look to the previous one, so repeated calls make the tab and
    ''' background blink. After ClearHazardCondition the flag is False, so the first call paints the
    ''' normal look and the second paints the alarm look.
    ''' </summary>
    Public Sub ToggleHazardConditionDisplay()
        If m_bShowingHazard Then
            Me.TabText = "⛔" & m_mapView.name
            Me.BackColor = Color.Firebrick
            SplitContainer1.BackColor = Color.Firebrick
            lblStopWatch.ForeColor = Color.White
        Else
            Me.TabText = m_mapView.name
            Me.BackColor = SystemColors.Control
            SplitContainer1.BackColor = SystemColors.Control
            lblStopWatch.ForeColor = Color.Red
        End If

        m_bShowingHazard = Not m_bShowingHazard

    End Sub

    Private Sub frmMusterMapDataView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Details load before the timer starts, so the finish panel's visibility is set before the
        ' button is enabled or disabled. A muster seen before the pane had a handle was timed on
        ' the sync thread, whose timer never ticks, so it is stopped and started again here.
        LoadAllDetails()
        StopMusterTimer()
        RunMusterTimer()
        Me.Text = m_mapView.name
        m_bLoading = False
    End Sub

    ''' <summary>
    ''' Ctrl with the mouse wheel changes the pane font by 2 points, and the limits are tested on
    ''' the current size before the step. From 8.25 the sizes go 10.25, 12.25, 14.25, 16.25 and
    ''' 18.25, and going down stops again at 8.25.
    ''' </summary>
    Public Sub ZoomIn(ByVal sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        If System.Windows.Forms.Control.ModifierKeys = Keys.Control Then ' ZOOM!
            Dim fIncrement As Single = 2

            ' Get the current font size
            Dim fCurrentSize = Font.Size
            Dim fMinSize = 8.25
            Dim fMaxSize = 17

            If e.Delta > 0 Then
                ' You can specify the increment size here.
                If fCurrentSize < fMaxSize Then
                    ' Set the new font size 
                    Me.Font = New System.Drawing.Font(Font.FontFamily.ToString(), fCurrentSize + fIncrement, Font.Style)
                End If
            Else
                If fCurrentSize > fMinSize Then
                    Me.Font = New System.Drawing.Font(Font.FontFamily.ToString(), fCurrentSize - fIncrement, Font.Style)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The summary list is cleared first, so if the API returns Nothing the list stays empty and
    ''' the id table keeps its old entries.
    ''' </summary>
    Private Sub UpdateAllSummaries()
        olvSummaries.ClearObjects()
        Dim sError As String = ""
        Dim mapViewSummaries As List(Of MapViewSummaryData) = m_sharedAPI.GetMapViewSummaries(m_mapView.id, sError)

        If mapViewSummaries Is Nothing Then Exit Sub

        m_htSelectedMapViewSummaries.Clear()
        olvSummaries.UpdateObjects(mapViewSummaries)

        For Each mv In mapViewSummaries
            m_htSelectedMapViewSummaries(mv.id) = mv
        Next

    End Sub
    ''' <summary>
    ''' Rebuilds the reader and zone lists from the view's map view objects and collapses any split
    ''' panel whose list ends up empty. Any exception is swallowed, and the Finally block always
    ''' resumes layout. Pass False when the summaries were just reloaded or are about to be.
    ''' </summary>
    Private Sub LoadAllDetails(Optional bSummaries As Boolean = True)
        Try
            olvMusterReaders.SuspendLayout()
            olvZones.SuspendLayout()
            If bSummaries Then
                UpdateAllSummaries()

            End If


            ' The object cache is rebuilt from scratch here. This drops anything
            ' ListUpdatedHandler added that is marked exclude_from_details.
            m_htSelectedMapViewObjects.Clear()
            olvMusterReaders.ClearObjects()
            olvZones.ClearObjects()
            Dim sError As String = ""
            m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sError)
            Dim mapViewObjects = m_sharedAPI.GetMapViewObjects(m_mapView.id)
            If mapViewObjects IsNot Nothing Then

                For Each mvo In mapViewObjects
                    If mvo.exclude_from_details Then Continue For
                    m_htSelectedMapViewObjects(mvo.id) = mvo
                    ' Doors stay in the cache so their record data can be refreshed, but they get
                    ' no row.
                    If mvo.record_type = MapViewObjectData.RecordType.Door Then Continue For
                    If mvo.record_type = MapViewObjectData.RecordType.MusterReader Then
                        mvo.RecordData = m_sharedAPI.GetCachedReader(mvo.record_id) 'This will get a reader or a door.
                        ' A reader or zone whose cached record is missing gets no row, so it is
                        ' left out of the Total as well.
                        If mvo.RecordData IsNot Nothing Then
                            Dim rdr As ReaderData = mvo.RecordData
                            Dim scan_count As Integer = m_sharedAPI.GetMusterScanCountForReader(rdr)
                            Dim rejected_count As Integer = m_sharedAPI.GetMusterScanRejectCountForReader(rdr)
                            olvMusterReaders.AddObject(New MusterReaderDisplayObject(mvo.name, mvo.RecordData, Color.FromArgb(mvo.foreColor), scan_count, rejected_count))
                        End If
                    ElseIf mvo.record_type = MapViewObjectData.RecordType.Zone Then
                        mvo.RecordData = m_sharedAPI.GetCachedZone(mvo.record_id)
                        Dim z As ZoneData = mvo.RecordData
                        If z IsNot Nothing Then
                            Dim occupancy_count As Integer = m_sharedAPI.GetZoneOccupancyCount(z.id)
                            olvZones.AddObject(New ZoneDisplayObject(mvo.name, mvo.RecordData, Color.FromArgb(mvo.foreColor), occupancy_count))
                        End If
                    End If
                Next

                ' The Total row is added after sorting so it follows the named rows. It is added
                ' only when at least one real row exists, so an empty list stays empty and its
                ' panel collapses.
                olvZones.Sort(colName, SortOrder.Ascending)
                If olvZones.Items.Count > 0 Then
                    olvZones.AddObject(New ZoneDisplaySummaryObject(olvZones))
                End If


                olvMusterReaders.Sort(olvColumnReaderName, SortOrder.Ascending)
                If olvMusterReaders.Items.Count > 0 Then
                    olvMusterReaders.AddObject(New MusterReaderDisplaySummaryObject(olvMusterReaders))
                End If

                If olvMusterReaders.Items.Count = 0 Then
                    splitContainterZonesMusterReaders.Panel1Collapsed = True
                    splitContainterZonesMusterReaders.Panel1.Hide()
                Else
                    splitContainterZonesMusterReaders.Panel1Collapsed = False
                    splitContainterZonesMusterReaders.Panel1.Show()
                End If

                If olvZones.Items.Count = 0 Then
                    splitContainterZonesMusterReaders.Panel2Collapsed = True
                    splitContainterZonesMusterReaders.Panel2.Hide()
                Else
                    splitContainterZonesMusterReaders.Panel2Collapsed = False
                    splitContainterZonesMusterReaders.Panel2.Show()
                End If

                ' The summary count is whatever the summary list holds now. With bSummaries False
                ' that is the set from before any reload that follows. With no summaries, the
                ' finish panel is moved into the zones panel so it stays reachable.
                If olvSummaries.Items.Count = 0 Then
                    SplitContainer1.Panel2Collapsed = True
                    SplitContainer1.Panel2.Hide()
                    pnlFinishMuster.Parent = Me.splitContainterZonesMusterReaders.Panel2

                Else
                    SplitContainer1.Panel2Collapsed = False
                    SplitContainer1.Panel2.Show()
                    pnlFinishMuster.Parent = Me.SplitContainer1.Panel2

                End If
            End If
            ' The finish panel is shown only for a view tied to a muster site, meaning an id above
            ' 0. This runs even when the API returned no objects.
            pnlFinishMuster.Visible = m_mapView.muster_site_id > 0

        Catch ex As Exception

        Finally
            olvMusterReaders.ResumeLayout()
            olvZones.ResumeLayout()
        End Try
    End Sub

    Private Sub UpdateMapViewSummary(ByVal m As MapViewSummaryData)
        olvSummaries.UpdateObject(m)
    End Sub

    Private Sub RemoveMapViewSummary(ByVal mID As Integer)
        ' Removes the displayed summary with this id. If none is shown, FirstOrDefault yields
        ' Nothing for the removal.
        olvSummaries.RemoveObject(olvSummaries.Objects.OfType(Of MapViewSummaryData).FirstOrDefault(Function(s) s.id = mID))
    End Sub

    ''' <summary>
    ''' Re-reads the scan counts into the existing reader rows and repaints the lists. The Total
    ''' rows sum their lists on every read, so they follow the new counts without being rebuilt.
    ''' </summary>
    Private Sub RefreshAllDataViews()


        For Each mrd As MusterReaderDisplayObject In olvMusterReaders.Objects
            Dim rdr As ReaderData = mrd.reader

            mrd.granted_scan_count = m_sharedAPI.GetMusterScanCountForReader(rdr)
            mrd.rejected_count = m_sharedAPI.GetMusterScanRejectCountForReader(rdr)
        Next

        olvZones.Refresh()
        olvSummaries.Refresh()
    End Sub

    Private m_bDetailsChanged As Boolean = False
    Private m_bSummaryReload As Boolean = False
    Public Delegate Sub ListUpdatedHandlerDelegate(slist As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
    Public Delegate Sub SynchDoneHandlerdelegate()

    ''' <summary>
    ''' Called once per changed table with the ids that were inserted, updated and removed. Calls
    ''' from other threads are re-posted with BeginInvoke and return at once, so the work always
    ''' runs later on the UI thread. Reloads are deferred to SynchDoneHandler through the two flags.
    ''' </summary>
    Public Sub ListUpdatedHandler(ByVal sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
        If InvokeRequired Then
            BeginInvoke(New ListUpdatedHandlerDelegate(AddressOf ListUpdatedHandler), sList, iCount, lstInserted, lstupdated, lstRemoved)
            Exit Sub
        End If
        Dim sError As String = ""
        Dim bNeedRefresh As Boolean = False
        If sList = "map_view_objects" Then
            For Each i In lstInserted
                ' Each inserted or updated record is read from the database and kept only if it
                ' belongs to this view. Records of other views are ignored.
                Dim mvo As MapViewObjectData = m_sharedAPI.GetRecordFromDB(Of MapViewObjectData)(i, "")
                If mvo.map_view_id = m_mapView.id Then
                    m_htSelectedMapViewObjects(i) = mvo
                    If mvo.record_type = MapViewObjectData.RecordType.Zone Then
                    ElseIf mvo.record_type = MapViewObjectData.RecordType.MusterReader Then
                    End If
                End If
            Next
            For Each i In lstupdated
                Dim mvo As MapViewObjectData = m_sharedAPI.GetRecordFromDB(Of MapViewObjectData)(i, "")
                If mvo.map_view_id = m_mapView.id Then
                    m_htSelectedMapViewObjects(i) = mvo
                End If
            Next
            For Each i In lstRemoved
                If m_htSelectedMapViewObjects.ContainsKey(i) Then
                    m_htSelectedMapViewObjects.Remove(i)
                End If
            Next
        ElseIf sList = "map_view_summaries" Then
            For Each i In lstInserted
                Dim mvs As MapViewSummaryData = m_sharedAPI.GetRecordFromDB(Of MapViewSummaryData)(i, "")
                If mvs.map_view_id = m_mapView.id Then
                    m_htSelectedMapViewSummaries(i) = mvs
                    ' A new summary gets a row only when its query result could be computed. It is
                    ' still kept in the id table either way.
                    If m_sharedAPI.GetMapViewSummaryResult(mvs, sError) Then
                        olvSummaries.AddObject(mvs)
                    End If
                End If
            Next
            For Each i In lstupdated
                Dim mvs As MapViewSummaryData = m_sharedAPI.GetRecordFromDB(Of MapViewSummaryData)(i, "")
                If mvs.map_view_id = m_mapView.id Then
                    m_htSelectedMapViewSummaries(i) = mvs
                    If m_sharedAPI.GetMapViewSummaryResult(mvs, sError) Then
                        UpdateMapViewSummary(mvs)
                    End If
                End If
            Next
            ' Removal goes to the list even when the id was not in the table, since
            ' RemoveMapViewSummary tolerates an unknown id.
            For Each i In lstRemoved
                If m_htSelectedMapViewSummaries.ContainsKey(i) Then
                    m_htSelectedMapViewSummaries.Remove(i)
                End If
                RemoveMapViewSummary(i)
            Next
        ElseIf sList = "map_views" Then
            For Each i In lstupdated
                If i = m_mapView.id Then
                    m_mapView = m_sharedAPI.GetRecordFromDB(Of MapViewData)(i, "")
                    Me.Text = m_mapView.name
                End If
            Next
            For Each i In lstRemoved
                ' Closing returns at once, so no flags are set for a pane that is gone.
                If i = m_mapView.id Then Me.Close() : Exit Sub
            Next

        ElseIf sList = "muster_activities" Then
            m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sError)
        End If
        ' Every cached object's record is re-read from the reader or zone cache, whatever table
        ' changed, so the next refresh or rebuild sees current data.
        For Each mvo As MapViewObjectData In m_htSelectedMapViewObjects.Values
            If mvo Is Nothing Then Continue For
            If mvo.record_type = MapViewObjectData.RecordType.MusterReader OrElse mvo.record_type = MapViewObjectData.RecordType.Door Then
                mvo.RecordData = m_sharedAPI.GetCachedReader(mvo.record_id)
            ElseIf mvo.record_type = MapViewObjectData.RecordType.Zone Then
                mvo.RecordData = m_sharedAPI.GetCachedZone(mvo.record_id)
            End If
        Next

        If lstTablesForcingUpdates.Contains(sList) Then
            m_bDetailsChanged = True
        End If
        ' Set on every notice, so any change at all reloads the summaries at the end of the sync.
        m_bSummaryReload = True

        If sList = "muster_activities" Then
            ' A new activity can start the stopwatch, and an empty activity list stops and resets
            ' it.
            RunMusterTimer()
        End If
    End Sub

    ''' <summary>
    ''' Applies the work deferred by ListUpdatedHandler once per sync, on the UI thread, and then
    ''' clears each flag. Details are rebuilt without summaries because the summary reload follows
    ''' when its flag is set.
    ''' </summary>
    Public Sub SynchDoneHandler()
        If InvokeRequired Then
            BeginInvoke(New SynchDoneHandlerdelegate(AddressOf SynchDoneHandler))
            Exit Sub
        End If
        If m_bDetailsChanged Then
            LoadAllDetails(False)
            m_bDetailsChanged = False
        End If
        If m_bSummaryReload Then
            UpdateAllSummaries()
            m_bSummaryReload = False
        End If


    End Sub
    ''' <summary>
    ''' Earliest activity timestamp of the current muster, or Nothing when no muster is running.
    ''' </summary>
    Private m_musterStartTime As Nullable(Of Date) = Nothing


    ''' <summary>
    ''' With no activities the timer is stopped and the start time cleared. Otherwise the start time
    ''' is set only once, to the earliest timestamp. For activities at 10:05, 09:58 and 10:20 it is
    ''' 09:58, and later calls leave it unchanged until a stop.
    ''' </summary>
    Private Sub RunMusterTimer()
        Dim sError As String = ""
        Dim activities As List(Of MusterActivityData) = m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sError)
        If activities Is Nothing OrElse activities.Count = 0 Then StopMusterTimer() : Exit Sub
        If Not m_musterStartTime.HasValue Then
            Dim earliest As Date = activities.First.timestamp
            For Each act In activities
                If act.timestamp < earliest Then earliest = act.timestamp
            Next
            m_musterStartTime = earliest
            StartMusterTimer()

        End If

    End Sub

    ''' <summary>
    ''' Starting the timer is also what sets the hazard state and enables the finish button.
    ''' </summary>
    Private Sub StartMusterTimer()
        m_bHazard = True
        btnFinishMuster.Enabled = True
        tmrMusterTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Clears the hazard state and the start time together, so the next RunMusterTimer with
    ''' activities starts a new count.
    ''' </summary>
    Private Sub StopMusterTimer()
        m_bHazard = False
        btnFinishMuster.Enabled = False
        tmrMusterTimer.Enabled = False
        m_musterStartTime = Nothing

    End Sub

    ''' <summary>
    ''' Elapsed time is the current time in UTC minus the start time. Under 24 hours only the hours
    ''' part is shown. From 24 hours on the days are added, so 26.5 hours shows as "01 days
    ''' 02:30:00".
    ''' </summary>
    Private Sub tmrMusterTimer_Tick(sender As Object, e As EventArgs) Handles tmrMusterTimer.Tick
        If m_musterStartTime.HasValue Then
            Dim dtUtcNow As Date = Now.ToUniversalTime()

            Dim tspn As TimeSpan = (dtUtcNow - m_musterStartTime)
            If tspn.TotalHours >= 24 Then
                lblStopWatch.Text = tspn.ToString("dd\ \d\a\y\s\ hh\:mm\:ss")
            Else
                lblStopWatch.Text = tspn.ToString("hh\:mm\:ss")
            End If
        End If
    End Sub

    Private Sub btnFinishMuster_Click(sender As Object, e As EventArgs) Handles btnFinishMuster.Click
        RaiseEvent FinishMuster(m_mapView.muster_site_id)
    End Sub

    ''' <summary>
    ''' Row model for one muster reader. The list reads its properties by name, and the Total row
    ''' exposes the same names.
    ''' </summary>
    Private Class MusterReaderDisplayObject
        Private m_sNameOverride As String = ""
        Public Property reader As ReaderData
        Public Property color As Color
        ReadOnly Property name As String
            Get
                ' A non-empty name from the map view object takes precedence over the reader's own
                ' name.
                If m_sNameOverride <> "" Then
                    Return m_sNameOverride
                End If
                Return reader.name
            End Get
        End Property
        Public Property granted_scan_count As Integer = 0
        Public Property rejected_count As Integer = 0


        ''' <summary>
        ''' Granted plus rejected, for example 12 + 3 = 15.
        ''' </summary>
        ReadOnly Property total_scan_count As Integer
            Get
                Return granted_scan_count + rejected_count
            End Get
        End Property
        Sub New(sName As String, rdr As ReaderData, c As Color, scan_count As Integer, rejected_count As Integer)
            m_sNameOverride = sName
            Me.reader = rdr
            Me.color = c
            Me.granted_scan_count = scan_count
            Me.rejected_count = rejected_count
        End Sub

    End Class
    ''' <summary>
    ''' Total row for the reader list. It holds the list itself and sums every reader row on each
    ''' read, skipping itself by type, so it never needs updating.
    ''' </summary>
    Private Class MusterReaderDisplaySummaryObject

        Sub New(olv As ObjectListView)
            m_olv = olv
        End Sub
        Private m_olv As ObjectListView
        ReadOnly Property granted_scan_count As Integer
            Get
                Dim iTotal As Integer = 0
                If m_olv Is Nothing OrElse m_olv.Objects Is Nothing Then Return 0
                For Each mrdo In m_olv.Objects
                    If TypeOf (mrdo) Is MusterReaderDisplayObject Then
                        ' Late-bound access: only reader rows pass the type test, so the member
                        ' always exists.
                        iTotal += mrdo.granted_scan_count
                    End If
                Next
                Return iTotal
            End Get

        End Property
        ReadOnly Property rejected_count As Integer
            Get
                Dim iTotal As Integer = 0
                If m_olv Is Nothing OrElse m_olv.Objects Is Nothing Then Return 0
                For Each mrdo In m_olv.Objects
                    If TypeOf (mrdo) Is MusterReaderDisplayObject Then
                        iTotal += mrdo.rejected_count
                    End If
                Next
                Return iTotal
            End Get
        End Property
        ReadOnly Property total_scan_count As Integer
            Get
                Return granted_scan_count + rejected_count
            End Get
        End Property

        ReadOnly Property name As String
            Get
                Return "Total"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Row model for one zone with the occupancy count captured when the list was built.
    ''' </summary>
    Private Class ZoneDisplayObject
        Sub New(sName As String, z As ZoneData, c As Color, occupancy As Integer)
            m_sNameOverride = sName
            Me.zone = z
            Me.color = c
            Me.zone_occupancy = occupancy
        End Sub

        Public Property zone As ZoneData
        Private m_sNameOverride As String = ""
        Public Property color As Color

        ''' <summary>
        ''' Shows the zone record's own name.
        ''' </summary>
        ReadOnly Property name As String
            Get
                Return zone.name
            End Get
        End Property

        Public Property zone_occupancy As Integer


    End Class

    ''' <summary>
    ''' Total row for the zone list. It sums the occupancy of every zone row on each read, and a
    ''' double-click on it reports the zone id -1.
    ''' </summary>
    Private Class ZoneDisplaySummaryObject

        Public ReadOnly Property zone_occupancy As Integer
            Get
                Dim iTotal As Integer = 0
                If m_olv Is Nothing OrElse m_olv.Objects Is Nothing Then Return 0
                For Each zdo In m_olv.Objects
                    If TypeOf (zdo) Is ZoneDisplayObject Then
                        iTotal += zdo.zone_occupancy
                    End If
                Next
                Return iTotal
            End Get
        End Property
        Sub New(olv As ObjectListView)
            m_olv = olv
        End Sub

        ReadOnly Property name As String
            Get
                Return "Total"
            End Get
        End Property
        Private m_olv As ObjectListView
    End Class

    Private Sub ResetMusterView()
    End Sub


    Private Sub olvZones_FormatCell(sender As Object, e As FormatCellEventArgs) Handles olvZones.FormatCell
        Return
    End Sub

    Private Sub olvMusterReaders_FormatCell(sender As Object, e As FormatCellEventArgs) Handles olvMusterReaders.FormatCell
        Dim zdo As MusterReaderDisplayObject = e.Model
        Dim i As Integer = e.ColumnIndex

    End Sub

    ''' <summary>
    ''' Colours only summaries flagged as hazard conditions: red when the result is anything other
    ''' than "0" or "-1", and plain otherwise. The test is on the text, so "0.0" counts as non-zero.
    ''' </summary>
    Private Sub olvSummaries_FormatCell(sender As Object, e As FormatCellEventArgs) Handles olvSummaries.FormatCell
        Dim mvs As MapViewSummaryData = e.Model
        If mvs Is Nothing Then Return
        If mvs.is_hazard_condition Then
            If mvs.query_result_value <> "0" AndAlso mvs.query_result_value <> "-1" Then
                e.SubItem.ForeColor = Color.White
                e.SubItem.BackColor = Color.Red
            Else
                e.SubItem.ForeColor = Color.Black
                e.SubItem.BackColor = Color.White
            End If
        End If

    End Sub

    Private Sub frmMusterMapDataView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

    ''' <summary>
    ''' Shares the summary list's height among its rows. Heights under 20 are replaced by -1, the
    ''' list's default height, and larger ones are capped at 256. For example, 300 pixels and 4 rows
    ''' give 75, while 30 rows give 10, which becomes -1.
    ''' </summary>
    Private Sub ResizeRowsToFit()
        Dim iRowHeight As Integer = -1
        If olvSummaries.Items.Count > 0 Then
            iRowHeight = olvSummaries.Height \ olvSummaries.Items.Count
        End If
        If iRowHeight < 20 Then
            iRowHeight = -1
        End If
        If iRowHeight > 256 Then
            iRowHeight = 256
        End If
        olvSummaries.RowHeight = iRowHeight
    End Sub

    ''' <summary>
    ''' The display is reset only while no muster is timing; otherwise the next tick would overwrite
    ''' it.
    ''' </summary>
    Private Sub lblStopWatch_DoubleClick(sender As Object, e As EventArgs) Handles lblStopWatch.DoubleClick
        If Not m_musterStartTime.HasValue Then
            lblStopWatch.Text = "00:00:00"
        End If
    End Sub

    ''' <summary>
    ''' Shared by all three lists. The selection is read late-bound from the sender, and its type
    ''' picks the record type reported. A reader Total row matches no branch, so double-clicking it
    ''' raises nothing.
    ''' </summary>
    Private Sub AnyListView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles olvSummaries.MouseDoubleClick, olvMusterReaders.MouseDoubleClick, olvZones.MouseDoubleClick
        If sender Is Nothing Then Return
        Dim item = sender.SelectedObject
        If item Is Nothing Then Return
        If TypeOf (item) Is MapViewSummaryData Then
            RaiseEvent ShowRecordDetails(MapViewObjectData.RecordType.Summary, item.id, m_mapView)
        ElseIf TypeOf (item) Is MusterReaderDisplayObject Then
            If item IsNot Nothing AndAlso item.reader IsNot Nothing Then
                RaiseEvent ShowRecordDetails(MapViewObjectData.RecordType.MusterReader, item.reader.id, m_mapView)
            End If
        ElseIf TypeOf (item) Is ZoneDisplayObject Then
            If item IsNot Nothing AndAlso item.zone IsNot Nothing Then
                RaiseEvent ShowRecordDetails(MapViewObjectData.RecordType.Zone, item.zone.id, m_mapView)
            End If
        ElseIf TypeOf (item) Is ZoneDisplaySummaryObject Then
            RaiseEvent ShowRecordDetails(MapViewObjectData.RecordType.Zone, -1, m_mapView)
        End If


    End Sub
End Class
