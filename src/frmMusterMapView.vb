' Shows one map view as a dockable pane: a map image with zone boxes, reader boxes and door
' labels, and it flashes the pane red while the view's muster site has muster activities. Loading
' starts from the form's Load event. The map view's objects are kept in a hashtable, and that
' table is drawn into the lists of the MapInformation instance. ListUpdatedHandler receives
' table-change notices, updates the hashtable and records which objects changed. SynchDoneHandler
' then rebuilds and redraws the map, makes the changed items blink, and clears them one second
' later through ResetBlinks.
Imports System.Threading
Imports Newtonsoft.Json
Imports Ralvaria.Mapping
Imports Ralvaria.Models

Public Class frmMusterMapView
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Raised on a double click of an object that has no child map view, with its record type,
    ''' record id and the current map view.
    ''' </summary>
    Public Event ShowRecordDetails(rt As MapViewObjectData.RecordType, id As Integer, mapView As MapViewData)
    ''' <summary>
    ''' Raised by the details button with the current map view.
    ''' </summary>
    Public Event ShowDetailsView(mmd As MapViewData)
    ''' <summary>
    ''' Raised on a double click of an object whose child_map_view_id is positive, so the host can
    ''' open that other view.
    ''' </summary>
    Public Event ShowOtherMapView(iMapViewID As Integer)

    ''' <summary>
    ''' Stays True until the Load handler has finished, so a Resize during startup does not refit a
    ''' map that is not yet built.
    ''' </summary>
    Private m_bLoading As Boolean = True

    ' These variables should be able to be passed in, removing the dependancy of getting
    ' data items through the API.  These items are used to save the current state of the form
    Private m_mapView As MapViewData
    ''' <summary>
    ''' Stays Nothing until LoadMapPicture decodes an image, so every handler that uses it checks
    ''' for Nothing first.
    ''' </summary>
    Private m_MapInfo As MapInformation
    ''' <summary>
    ''' Shared data source for every lookup here, such as map view objects, cached zones and
    ''' readers, reader locations and counts.
    ''' </summary>
    Private m_sharedAPI As XPEAPIAndDatabaseInterface

    ' Map view for the current data objects used in the view
    Private m_htSelectedMapViewObjects As New Hashtable

    ''' <summary>
    ''' Reads the id from the map view passed to the constructor, or from the latest "map_views"
    ''' update for it.
    ''' </summary>
    Public Function GetMapViewID() As Integer
        Return m_mapView.id
    End Function

    ' public constructor to start the form.
    Public Sub New(api As XPEAPIAndDatabaseInterface, mapView As MapViewData)

        ' This call is required by the designer.
        InitializeComponent()

        ' Only stored here; nothing is fetched until the Load event runs InitializeForm.
        m_mapView = mapView
        m_sharedAPI = api
    End Sub

    'event handlers
    Private Sub frmMusterMapView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The map is built before the hazard flag is first computed, and m_bLoading is cleared
        ' only after both steps.
        InitializeForm()
        RunMusterTimer()
        m_bLoading = False
    End Sub

    ''' <summary>
    ''' Acts only when Control is the only modifier held, so Ctrl+Shift with the wheel does nothing.
    ''' Each notch changes the font by 2 points. Starting at 8.25 the sizes go 10.25, 12.25, 14.25,
    ''' 16.25, then 18.25, because 16.25 is still below 17. Going down stops at 8.25, since 8.25 is
    ''' not greater than the minimum.
    ''' </summary>
    Public Sub ZoomIn(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        If Control.ModifierKeys = Keys.Control Then
            Dim fCurrentSize As Single = Me.Font.Size
            Dim fMinSize As Single = 8.25
            Dim fMaxSize As Single = 17
            If e.Delta > 0 Then
                If fCurrentSize < fMaxSize Then
                    Me.Font = New Font(Me.Font.FontFamily.ToString(), fCurrentSize + 2, Me.Font.Style)
                End If
            ElseIf fCurrentSize > fMinSize Then
                Me.Font = New Font(Me.Font.FontFamily.ToString(), fCurrentSize - 2, Me.Font.Style)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The persist string is the base string followed by a comma and the map view id, so a saved
    ''' dock layout records which view this pane held.
    ''' </summary>
    Protected Overrides Function GetPersistString() As String
        ' Add extra information into the persist string for this window
        Return MyBase.GetPersistString() & "," & m_mapView.id.ToString
    End Function

    ''' <summary>
    ''' Set by RunMusterTimer. It is True when the view's muster site returned one or more muster
    ''' activities. The display toggle does not read it.
    ''' </summary>
    Public ReadOnly Property HazardCondition As Boolean
        Get
            Return m_bHazard
        End Get
    End Property

    Public Sub ClearHazardCondition()
        ' The tab is given the map view's current name on every call, so it follows a rename and
        ' is right for a pane that has not loaded yet; this also strips every mark.
        TabText = m_mapView.name
        m_bHazard = False
        m_bShowingHazard = False
        pnlMap.BackColor = SystemColors.Window
    End Sub

    ''' <summary>
    ''' m_bHazard is the computed condition. m_bShowingHazard only tracks which state
    ''' ToggleHazardConditionDisplay draws next.
    ''' </summary>
    Private m_bHazard As Boolean = False
    Private m_bShowingHazard As Boolean = False
    ''' <summary>
    ''' Each call draws the state that m_bShowingHazard names and then flips the flag, so calls
    ''' alternate. From a cleared state the first call draws the plain tab and window colour. The
    ''' second draws the stop sign and the firebrick background.
    ''' </summary>
    Public Sub ToggleHazardConditionDisplay()

        If m_bShowingHazard Then
            TabText = "⛔" & m_mapView.name
            pnlMap.BackColor = Color.Firebrick
        Else
            TabText = m_mapView.name
            pnlMap.BackColor = SystemColors.Window
        End If

        ' The panel is invalidated so that the new background is painted at once.
        pnlMap.Invalidate()
        m_bShowingHazard = Not m_bShowingHazard
    End Sub

    ' Public and private methods
    Public Sub InitializeForm()
        ' Loads the view passed to the constructor.
        LoadSelectedMap(m_mapView)
    End Sub

    ''' <summary>
    ''' Returns the view's id once its objects and map record are both found and the picture is
    ''' loaded. Otherwise it returns -1, which includes a Nothing argument.
    ''' </summary>
    Public Function LoadSelectedMap(mmd As MapViewData) As Integer
        Dim iMapID As Integer = -1

        Dim sUpdate As String = ""

        If Not IsNothing(mmd) Then
            ' Set the caption onto the control to stop a form black screen during startup
            Me.Text = m_mapView.name

            ' Emptied before reloading, so objects from an earlier load do not remain when the
            ' view's object list has changed.
            m_htSelectedMapViewObjects.Clear()
            m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sUpdate)

            Dim lstMapViewObjects As List(Of MapViewObjectData) = m_sharedAPI.GetMapViewObjects(mmd.id)
            Dim md As MapData = m_sharedAPI.GetRecordFromDB(Of MapData)(mmd.map_id, "")
            If Not IsNothing(lstMapViewObjects) AndAlso Not IsNothing(md) Then

                For Each mvo In lstMapViewObjects
                    ' Keyed by the map view object id; a repeated id keeps the last entry in the
                    ' list.
                    m_htSelectedMapViewObjects.Item(mvo.id) = mvo
                Next

                LoadMapPicture(md, lstMapViewObjects)
                iMapID = mmd.id
            End If
        End If
        Return iMapID
    End Function

    Private Sub ClearMap()
        ' The old image is disposed before it is dropped so its GDI+ resources are released at
        ' once, not left to finalization.
        If pbMapImage.Image IsNot Nothing Then
            pbMapImage.Image.Dispose()
            pbMapImage.Image = Nothing
            Invalidate()
        End If
    End Sub

    Private Function ByteArrayToImage(byteArrayIn As Byte()) As Image
        ' GDI+ reads the image from its stream while it is drawn, so the stream stays open with it.
        Dim ms = New IO.MemoryStream(byteArrayIn)
        Return Image.FromStream(ms)
    End Function

    Private Sub LoadMapPicture(md As MapData, lstMapViewObjects As List(Of MapViewObjectData))

        ClearMap()

        If Not IsNothing(md) Then
            If Not IsNothing(md.ba_image) Then
                Try
                    ' A fresh MapInformation is made for every load, so zoom state, reference
                    ' points and drawn lists from the previous map are discarded.
                    m_MapInfo = New MapInformation
                    Dim imageOriginal As Image = ByteArrayToImage(md.ba_image)

                    m_MapInfo.SetOriginalImage(imageOriginal)
                    m_MapInfo.iHeight = imageOriginal.Height
                    m_MapInfo.iWidth = imageOriginal.Width

                    ' The origin is placed at the image's top-left corner.
                    m_MapInfo.iOriginX = 0
                    m_MapInfo.iOriginY = 0

                    m_MapInfo.bShowRefPointsOnMap = False ' Show ref points on map
                    If md.reference_points IsNot Nothing Then
                        ' The reference points are stored as JSON text on the map record and
                        ' turned into a list here.
                        Dim lstReferencePoints = JsonConvert.DeserializeObject(Of List(Of ReferencePoint))(md.reference_points)

                        If Not IsNothing(lstReferencePoints) Then
                            For j = 0 To lstReferencePoints.Count - 1
                                Dim rp As ReferencePoint = lstReferencePoints(j)

                                ' Only load reference points that were used.
                                If rp.point.X <> -1 AndAlso rp.point.Y <> -1 Then
                                    ' The key is the point's index in the stored list, not a
                                    ' running count. Points (10,20), (-1,-1), (30,40) are stored
                                    ' under keys 0 and 2, which keeps each point's index even
                                    ' where there are gaps.
                                    m_MapInfo.refPoints.Add(j, rp)
                                End If
                            Next
                        End If
                    End If

                    ' Objects are placed only after the reference points are loaded, because the
                    ' GPS-to-map conversion below relies on them.
                    LoadMapInformationWithListObjects()
                    ' Fits the image to the panel and moves the zoom trackbar to match.
                    m_MapInfo.MaximizeMapInPanel(TrackBarZoom, pbMapImage, pnlMap)
                Catch ex As Exception
                    ' A corrupt image or bad JSON is shown in a message box instead of stopping
                    ' the form from loading.
                    MsgBox(ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both draw lists from the hashtable on every call, so occupancy counts and reader
    ''' positions are read fresh from the API. Zones and muster readers become MapZoneRect boxes
    ''' that show a count. Doors become MapPointNames labels. Record types other than these three
    ''' are not drawn.
    ''' </summary>
    Private Sub LoadMapInformationWithListObjects()

        If Not IsNothing(m_MapInfo) Then
            m_MapInfo.lstMapZoneRect.Clear()
            m_MapInfo.lstMapPointNames.Clear()

            For Each objInfo In m_htSelectedMapViewObjects.Values
                Dim mvo As MapViewObjectData = objInfo
                If Not IsNothing(mvo) Then

                    ' The stored map location is the default position. Non-fixed readers and doors
                    ' replace it below.
                    Dim mapPoint As New PointF(mvo.map_loc_x, mvo.map_loc_y)
                    Dim iNumOccupants As Integer = 0

                    If mvo.record_type = MapViewObjectData.RecordType.Zone Then
                        Dim zd As ZoneData = mvo.RecordData
                        If Not IsNothing(zd) Then
                            ' The box shows the number of people the API reports in that zone. It
                            ' stays 0 when the zone record is not cached.
                            iNumOccupants = m_sharedAPI.GetZoneOccupancyCount(zd.id)
                        End If

                        ' Create a Zone rect
                        Dim mzr As New MapZoneRect(mapPoint, mvo, iNumOccupants)
                        ' Colours are stored as ARGB integers on the object.
                        mzr.nameTextColor = Color.FromArgb(mvo.foreColor)
                        mzr.nameBgColor = Color.FromArgb(mvo.backColor)
                        mzr.iWidth = mvo.width
                        mzr.iHeight = mvo.height
                        mzr.iZOrder = mvo.z_order

                        m_MapInfo.lstMapZoneRect.Add(mzr)
                    ElseIf mvo.record_type = MapViewObjectData.RecordType.MusterReader Then

                        ' Update the location of the fixed receiver
                        If Not mvo.fixed_location Then
                            ' The reader location is looked up by the object's record_id and
                            ' converted from latitude and longitude to a map point. Without a
                            ' location the stored position is kept.
                            Dim reader_location As ReaderLocationData = m_sharedAPI.htReaderLocations.Item(mvo.record_id)
                            If Not IsNothing(reader_location) Then
                                mapPoint = m_MapInfo.GetMapPointFromGPSLatLong(reader_location.GetLatitude, reader_location.GetLongitude)
                            End If
                        End If

                        Dim bd As ReaderData = mvo.RecordData
                        If Not IsNothing(bd) Then
                            ' For a reader, the count is the muster scan count for that reader,
                            ' not zone occupancy.
                            iNumOccupants = m_sharedAPI.GetMusterScanCountForReader(bd)
                        End If

                        Dim mzr As New MapZoneRect(mapPoint, mvo, iNumOccupants)

                        mzr.nameTextColor = Color.FromArgb(mvo.foreColor)
                        mzr.nameBgColor = Color.FromArgb(mvo.backColor)
                        mzr.iWidth = mvo.width
                        mzr.iHeight = mvo.height
                        mzr.iZOrder = mvo.z_order

                        m_MapInfo.lstMapZoneRect.Add(mzr)

                    ElseIf mvo.record_type = MapViewObjectData.RecordType.Door Then
                        ' Update the location of the fixed button
                        If Not mvo.fixed_location Then
                            Dim reader_location As ReaderLocationData = m_sharedAPI.htReaderLocations.Item(mvo.record_id)
                            If Not IsNothing(reader_location) Then
                                mapPoint = m_MapInfo.GetMapPointFromGPSLatLong(reader_location.GetLatitude, reader_location.GetLongitude)
                            End If
                        End If

                        ' Door labels carry the reader record itself as their data. For this
                        ' reason SynchDoneHandler matches them by record_id, not by map view
                        ' object id.
                        Dim mpn As New MapPointNames(mvo.name, mapPoint, mvo.RecordData)

                        mpn.nameTextColor = Color.FromArgb(mvo.foreColor)
                        mpn.nameBgColor = Color.FromArgb(mvo.backColor)

                        m_MapInfo.lstMapPointNames.Add(mpn)

                    End If
                End If
            Next

        End If
    End Sub

    Delegate Sub ListUpdatedHandlerDelegate(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
    ''' <summary>
    ''' The data layer can call this on any thread. It is re-queued onto the UI thread with
    ''' BeginInvoke, so the hashtable and changed list are only touched there. It only records
    ''' changes and sets m_bRedrawList; the drawing waits for SynchDoneHandler.
    ''' </summary>
    Public Sub ListUpdatedHandler(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
        If Me.InvokeRequired Then
            BeginInvoke(New ListUpdatedHandlerDelegate(AddressOf ListUpdatedHandler),
                        New Object() {sList, iCount, lstInserted, lstupdated, lstRemoved})
        Else
            ' Sort the list and put in the missing items as needed
            If sList = "map_view_objects" Then
                For Each mvoInsertedID In lstInserted
                    Dim mvo As MapViewObjectData = m_sharedAPI.GetRecordFromDB(Of MapViewObjectData)(mvoInsertedID, "")
                    ' Inserts are kept only for this view and only when not soft-deleted. The
                    ' empty deleted_at string marks a live row.
                    If mvo.map_view_id = m_mapView.id AndAlso mvo.deleted_at = "" Then
                        m_htSelectedMapViewObjects.Item(mvoInsertedID) = mvo
                    End If
                Next
                For Each mvoUpdateID In lstupdated
                    Dim mvo As MapViewObjectData = m_sharedAPI.GetRecordFromDB(Of MapViewObjectData)(mvoUpdateID, "")
                    If mvo.map_view_id = m_mapView.id Then
                        m_htSelectedMapViewObjects.Item(mvoUpdateID) = mvo
                    End If
                    ' A soft-deleted object leaves the map, as GetMapViewObjects leaves it out.
                    If mvo.deleted_at <> "" Then m_htSelectedMapViewObjects.Remove(mvoUpdateID)
                Next

                For Each mvoRemoveID In lstRemoved
                    ' Removals of ids this view never held are ignored.
                    If m_htSelectedMapViewObjects.ContainsKey(mvoRemoveID) Then
                        m_htSelectedMapViewObjects.Remove(mvoRemoveID)
                    End If
                Next
            ElseIf sList = "map_views" Then
                For Each mvUpdateID In lstupdated
                    Dim mv As MapViewData = m_sharedAPI.GetRecordFromDB(Of MapViewData)(mvUpdateID, "")
                    ' A rename of this view updates the caption. Deleting this view closes the
                    ' pane.
                    If mv.id = m_mapView.id Then
                        m_mapView = mv
                        Me.Text = m_mapView.name
                    End If
                Next
                For Each mvRemoveID In lstRemoved
                    If mvRemoveID = m_mapView.id Then
                        Close()
                    End If
                Next
            ElseIf sList = "zones" Then
                For Each mvoObject As MapViewObjectData In m_htSelectedMapViewObjects.Values
                    If mvoObject.record_type = MapViewObjectData.RecordType.Zone Then
                        ' An object is marked as changed when any inserted or updated zone id
                        ' matches its zone. Each object is added once.
                        For Each zoneID In lstInserted.Concat(lstupdated)
                            ' Get the current zone
                            Dim zd = m_sharedAPI.GetCachedZone(zoneID)
                            If Not IsNothing(zd) Then
                                If zd.id = mvoObject.record_id AndAlso Not m_lstMVOChanged.Contains(mvoObject) Then
                                    m_lstMVOChanged.Add(mvoObject)
                                End If
                            End If
                        Next
                    End If
                Next
            ElseIf sList = "users_last_zone" Then
                For Each mvoObject As MapViewObjectData In m_htSelectedMapViewObjects.Values
                    ' Zones and doors are checked against each user's last-zone record. The inner
                    ' loop stops at the first match, since one match is enough to mark the object.
                    If mvoObject.record_type = MapViewObjectData.RecordType.Zone OrElse mvoObject.record_type = MapViewObjectData.RecordType.Door Then
                        For Each userlastzoneID In lstupdated.Concat(lstInserted)
                            Dim ulzd = m_sharedAPI.GetRecordFromDB(Of UserLastZoneData)(userlastzoneID, "")
                            If Not IsNothing(ulzd) Then
                                If mvoObject.record_type = MapViewObjectData.RecordType.Zone Then
                                    Dim zd = m_sharedAPI.GetRecordFromDB(Of ZoneData)(mvoObject.record_id, "")
                                    Dim iParentID As Integer = -1
                                    If Not IsNothing(zd) Then iParentID = zd.parent_zone_id

                                    If mvoObject.record_id = ulzd.current_zone_id OrElse mvoObject.record_id = iParentID Then
                                        If Not m_lstMVOChanged.Contains(mvoObject) Then
                                            m_lstMVOChanged.Add(mvoObject)
                                        End If
                                        Exit For
                                    End If
                                ElseIf mvoObject.record_type = MapViewObjectData.RecordType.Door Then
                                    ' A door is matched when the user was last seen at the reader
                                    ' it represents.
                                    If mvoObject.record_id = ulzd.last_seen_reader_id Then
                                        If Not m_lstMVOChanged.Contains(mvoObject) Then

                                            m_lstMVOChanged.Add(mvoObject)
                                        End If
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            ElseIf sList = "muster_activities" Then
                For Each mvoObject As MapViewObjectData In m_htSelectedMapViewObjects.Values
                    For Each muster_activityID In lstInserted
                        Dim musterData = m_sharedAPI.GetRecordFromDB(Of MusterActivityData)(muster_activityID, "")
                        If Not IsNothing(musterData) Then
                            ' A new muster activity marks readers and doors whose reader it names,
                            ' and zones it starts or ends in. Only inserted activities are
                            ' checked.
                            If (mvoObject.record_type = MapViewObjectData.RecordType.MusterReader AndAlso musterData.reader_id = mvoObject.record_id) OrElse
                                (mvoObject.record_type = MapViewObjectData.RecordType.Door AndAlso musterData.reader_id = mvoObject.record_id) OrElse
                                (mvoObject.record_type = MapViewObjectData.RecordType.Zone AndAlso musterData.zone_end_id = mvoObject.record_id) OrElse
                                    (mvoObject.record_type = MapViewObjectData.RecordType.Zone AndAlso musterData.zone_start_id = mvoObject.record_id) Then

                                If Not m_lstMVOChanged.Contains(mvoObject) Then
                                    m_lstMVOChanged.Add(mvoObject)
                                End If

                            End If

                        End If
                    Next
                Next
            ElseIf sList = "reader_locations" Then
                For Each mvoObject As MapViewObjectData In m_htSelectedMapViewObjects.Values
                    ' Only readers placed by GPS are affected by location changes; fixed readers
                    ' keep their stored point.
                    If mvoObject.record_type = MapViewObjectData.RecordType.MusterReader AndAlso Not mvoObject.fixed_location Then
                        For Each reader_locationID In lstInserted.Concat(lstupdated)
                            Dim readerlocData As ReaderLocationData = m_sharedAPI.htReaderLocations.Item(reader_locationID)
                            If Not IsNothing(readerlocData) Then
                                If readerlocData.reader_id = mvoObject.record_id AndAlso Not m_lstMVOChanged.Contains(mvoObject) Then
                                    m_lstMVOChanged.Add(mvoObject)
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            ' Every table in this list forces a redraw. This includes "readers", which has no
            ' branch above. The cached reader and zone records are then reattached so the next
            ' rebuild reads current data.
            If lstTablesForcingUpdates.Contains(sList) Then
                m_bRedrawList = True
                ' Recache the muster object data so that it is as up to date as possible
                For Each mvoObject As MapViewObjectData In m_htSelectedMapViewObjects.Values
                    If Not IsNothing(mvoObject) Then
                        If mvoObject.record_type = MapViewObjectData.RecordType.Door OrElse mvoObject.record_type = MapViewObjectData.RecordType.MusterReader Then
                            mvoObject.RecordData = m_sharedAPI.GetCachedReader(mvoObject.record_id)
                        ElseIf mvoObject.record_type = MapViewObjectData.RecordType.Zone Then
                            mvoObject.RecordData = m_sharedAPI.GetCachedZone(mvoObject.record_id)
                        End If
                    End If
                Next
            End If

            ' A table outside the forcing list can still cause a redraw when some object was
            ' marked as changed.
            If Not m_bRedrawList AndAlso m_lstMVOChanged.Count > 0 Then
                m_bRedrawList = True
            End If

            If sList = "muster_activities" Then
                ' New muster activities can change the hazard state, so the flag is computed
                ' again.
                RunMusterTimer()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Tables whose changes always trigger a redraw on the next SynchDoneHandler call.
    ''' </summary>
    Dim lstTablesForcingUpdates As List(Of String) = New List(Of String)({"readers",
                                                                          "zones",
                                                                          "map_view_objects",
                                                                          "map_views",
                                                                          "reader_locations",
                                                                          "users_last_zone",
                                                                          "muster_activities"})

    ''' <summary>
    ''' Set by ListUpdatedHandler and cleared in SynchDoneHandler's Finally block, so redraws are
    ''' grouped per sync.
    ''' </summary>
    Private m_bRedrawList As Boolean = False

    ''' <summary>
    ''' Objects to blink on the next redraw, without duplicates. Cleared after each SynchDoneHandler
    ''' call.
    ''' </summary>
    Private m_lstMVOChanged As New List(Of MapViewObjectData)

    ''' <summary>
    ''' Despite its name, it starts no timer. It sets the hazard flag to True when the muster site
    ''' returns one or more activities, and False for Nothing or an empty list.
    ''' </summary>
    Private Sub RunMusterTimer()
        Dim sUpdate As String = ""
        Dim lstMusterActivities As List(Of MusterActivityData) = m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sUpdate)

        If lstMusterActivities Is Nothing OrElse lstMusterActivities.Count = 0 Then
            m_bHazard = False
        Else
            m_bHazard = True
        End If
    End Sub

    Delegate Sub ResetBlinksDelegate()
    ''' <summary>
    ''' Called from a thread-pool timer, so it moves to the UI thread before clearing every blink
    ''' mark and redrawing at the current zoom.
    ''' </summary>
    Private Sub ResetBlinks()
        If Me.InvokeRequired Then
            BeginInvoke(New ResetBlinksDelegate(AddressOf ResetBlinks))
        Else
            For Each mzr In m_MapInfo.lstMapZoneRect
                mzr.Blink = False
            Next

            For Each mpn In m_MapInfo.lstMapPointNames
                mpn.Blink = False
            Next
            m_MapInfo.UpdateMap(pnlMap, pbMapImage, TrackBarZoom.Value, "")
        End If
    End Sub

    Public Sub SynchDoneHandler()
        If Me.InvokeRequired Then
            ' ResetBlinksDelegate is reused because this handler also takes no arguments.
            BeginInvoke(New ResetBlinksDelegate(AddressOf SynchDoneHandler))
        Else
            Try
                If m_bRedrawList Then

                    ' Rebuilding makes new MapZoneRect and MapPointNames objects, so blink marks
                    ' from the previous drawing are not carried over.
                    LoadMapInformationWithListObjects()

                    Dim bDoBlink As Boolean = False
                    ' Check to see if we need to blink anything
                    ' Should I reload everything?
                    For Each mvo In m_lstMVOChanged
                        For Each zr In m_MapInfo.lstMapZoneRect
                            ' Zone rects carry the map view object, so they are matched by its id.
                            ' Only the first matching rect in each list is marked.
                            If Not IsNothing(zr.data) AndAlso zr.data.id = mvo.id Then
                                zr.Blink = True
                                bDoBlink = True
                                Exit For
                            End If
                        Next
                        For Each mpn In m_MapInfo.lstMapPointNames
                            If Not IsNothing(mpn.data) AndAlso mpn.data.id = mvo.record_id Then
                                mpn.Blink = True
                                bDoBlink = True
                                Exit For
                            End If
                        Next
                    Next
                    If Not IsNothing(m_MapInfo) Then
                        m_MapInfo.UpdateMap(pnlMap, pbMapImage, TrackBarZoom.Value, "")
                    End If

                    If bDoBlink Then
                        ' A one-shot timer: it fires once after 1000 ms to clear the blinks, and
                        ' the infinite period stops it from repeating.
                        Dim ResetTimer = New Threading.Timer(New TimerCallback(AddressOf ResetBlinks), Nothing, 1000, Timeout.Infinite)
                    End If
                End If
            Catch ex As Exception

            Finally
                ' Need to clear the list of items changed
                m_lstMVOChanged.Clear()
                ' The list and flag are reset even when the redraw throws, so a failed pass does
                ' not keep blinking stale objects.
                m_bRedrawList = False
            End Try

        End If


    End Sub

    Private Sub frmMusterMapView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Refits the map to the new panel size once loading is finished and a map exists.
        If Not m_bLoading AndAlso Not IsNothing(m_MapInfo) Then
            m_MapInfo.MaximizeMapInPanel(TrackBarZoom, pbMapImage, pnlMap)
        End If
    End Sub

    Private Sub TrackBarZoom_ValueChanged(sender As Object, e As EventArgs) Handles TrackBarZoom.ValueChanged

        ' The trackbar value is a percentage; 150 shows as "150%".
        lblPercentage.Text = TrackBarZoom.Value & "%"

        If Not IsNothing(m_MapInfo) Then
            ' The image is scaled first, and then the overlays are drawn again at the same zoom.
            m_MapInfo.ZoomImage(TrackBarZoom.Value)
            m_MapInfo.UpdateMap(pnlMap, pbMapImage, TrackBarZoom.Value, "")
        End If
    End Sub

    Private Sub picFullscreen_Click(sender As Object, e As EventArgs) Handles picFullScreen.Click
        If IsNothing(m_MapInfo) Then Return
        ' Refits the map to the panel, which also resets the trackbar.
        m_MapInfo.MaximizeMapInPanel(TrackBarZoom, pbMapImage, pnlMap)
    End Sub

    Private Sub btnShowDetailsView_Click(sender As Object, e As EventArgs) Handles btnShowDetailsView.Click
        RaiseEvent ShowDetailsView(m_mapView)
    End Sub

    Private Sub pbMapImage_MouseClick(sender As Object, e As MouseEventArgs) Handles pbMapImage.MouseClick
    End Sub

    Private Sub pbMapImage_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles pbMapImage.MouseDoubleClick
        ' The object has been double clicked.  First check to see if it is a folder.  If it is then display the child records
        ' Determine what objects are contained in the current location
        If IsNothing(m_MapInfo) Then Return

        ' Only zone rects are hit-tested, so a double click on a door label does nothing.
        Dim mvzr As MapZoneRect = m_MapInfo.HitDetectZoneRects(e.Location)

        If Not IsNothing(mvzr) Then
            Dim mvo As MapViewObjectData = mvzr.data
            If Not IsNothing(mvo) Then
                ' Need kick off the get additional data information here
                If mvo.child_map_view_id > 0 Then
                    ' A positive child_map_view_id is taken as a link to another map view. Zero or
                    ' a negative value opens the record details instead.
                    RaiseEvent ShowOtherMapView(mvo.child_map_view_id)
                Else
                    RaiseEvent ShowRecordDetails(CType(mvo.record_type, MapViewObjectData.RecordType), mvo.record_id, m_mapView)
                End If
            End If
        End If
    End Sub
End Class
