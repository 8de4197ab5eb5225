' Caches readers, zones, reader locations, map views and who is in which zone, and reads records
' either through an XPressEntry API object or straight from a cDb database, depending on what the
' constructor received. The constructor calls LoadLookupLists, which fills every cache through
' GetRecordList, and ListUpdatedHandler then keeps those caches current as change lists arrive for
' a named list. Occupancy lives in userZones, which maps a zone id to a HashSet of user ids;
' UpdateUserZone and RemoveUserLastZone maintain it, and GetZoneOccupancyCount adds it up down the
' zone tree. Muster scan counts read lstAllMusterActivities, which only GetMusterActivities
' refreshes, so it must run before the counts mean anything.
Imports Ralvaria.Models
Imports Ralvaria.Utilities
Imports XPressEntry
Imports System.Reflection
Imports Ralvaria.Models.modXPEModelDataTypes
Imports System.Data.Common

Public Class XPEAPIAndDatabaseInterface

    ''' <summary>
    ''' Picks the backend in every query method below; the constructor sets it True only when an API
    ''' object was given, and in that case m_db stays Nothing.
    ''' </summary>
    Public bUseAPI As Boolean = False

    Private m_db As cDb = Nothing
    Private m_api As IXPressEntryAPI = Nothing
    ''' <summary>
    ''' Keyed by record id. The Hashtable indexer returns Nothing for a missing key, so lookups such
    ''' as htAllReaders(id) do not throw.
    ''' </summary>
    Private htAllReaders As Hashtable = New Hashtable()
    Private htAllZones As Hashtable = New Hashtable()
    ''' <summary>
    ''' Keyed by the location's reader_id, not by the location record's own id.
    ''' </summary>
    Public htReaderLocations As Hashtable = New Hashtable()
    ''' <summary>
    ''' Zone id to HashSet(Of Integer) of user ids. UpdateUserZone keeps each user in at most one
    ''' set, and sets emptied by removals stay in the table with a count of 0.
    ''' </summary>
    Public userZones As Hashtable = New Hashtable()
    Public lstMapViewData As List(Of MapViewData) = New List(Of MapViewData)
    Public lstAllMusterActivities As List(Of MusterActivityData) = New List(Of MusterActivityData)

    Public ReadOnly Property API As IXPressEntryAPI
        Get
            Return Me.m_api
        End Get
    End Property

    ''' <summary>
    ''' Every call shares one sErr that is never checked; a query that throws yields an empty list,
    ''' so that cache simply starts empty. Indexer assignment means a duplicate id keeps the last
    ''' row.
    ''' </summary>
    Private Sub LoadLookupLists()

        Dim sErr As String = ""
        lstMapViewData = New List(Of MapViewData)
        For Each md In GetRecordList(Of MapViewData)(sErr)
            lstMapViewData.Add(md)
        Next

        For Each rdr In GetRecordList(Of ReaderData)(sErr)
            htAllReaders(rdr.id) = rdr
        Next
        For Each zone In GetRecordList(Of ZoneData)(sErr)
            htAllZones(zone.id) = zone
        Next

        For Each rl As ReaderLocationData In GetRecordList(Of ReaderLocationData)(sErr)
            htReaderLocations(rl.reader_id) = rl
        Next

        ' Only users that have a matching users row are loaded, and each row goes through
        ' UpdateUserZone so the one-zone-per-user rule holds from the start.
        Dim lstUserLastZone = GetRecordList(Of UserLastZoneData)(sErr, "users_last_zone INNER JOIN users on users.id=users_last_zone.id")
        For Each ulz As UserLastZoneData In lstUserLastZone
            UpdateUserZone(ulz)
        Next

    End Sub

    ''' <summary>
    ''' A non-null api wins even when db is also given. The caches are loaded here, so they are
    ''' ready before any other member is called.
    ''' </summary>
    Public Sub New(db As cDb, api As IXPressEntryAPI)
        If (api IsNot Nothing) Then
            Me.m_api = api
            bUseAPI = True
        Else
            Me.m_db = db
            bUseAPI = False
        End If

        LoadLookupLists()

    End Sub

    ''' <summary>
    ''' On the database path the count query derived from the summary is run, and its scalar is
    ''' stored as a string in m.query_result_value while bRes stays True. The API path returns
    ''' whatever the API reports. Any exception gives False, with the text from GetExceptionText in
    ''' sErr.
    ''' </summary>
    Public Function GetMapViewSummaryResult(ByRef m As MapViewSummaryData, ByRef sErr As String) As Boolean
        Dim bRes As Boolean = True
        If (m Is Nothing) Then
            sErr = "Empty Summary Request"
            Return False
        End If
        If (String.IsNullOrEmpty(m.query_sql)) Then
            sErr = "Empty Summary Query"
            Return False
        End If
        Try
            If (Not bUseAPI) Then
                m.query_result_value = CStr(m_db.ExecuteScalarQuery(m.GetCountQueryFromSummaryQuery(), "", Nothing, Nothing, ""))
            Else
                bRes = m_api.GetMapViewSummary(m, sErr)
            End If

        Catch ex As Exception
            sErr = GetExceptionText(ex, 25)
            Return False
        End Try

        Return bRes
    End Function

    ''' <summary>
    ''' Adds the zone's own users to the recursive total of every zone whose parent_zone_id is
    ''' iZoneID. For example, zone 1 has 3 users, its child zone 2 has 2 users, and zone 2's child
    ''' zone 3 has 1 user: the result is 3 + 2 + 1 = 6. Every level scans all cached zones.
    ''' </summary>
    Public Function GetZoneOccupancyCount(iZoneID As Integer) As Integer

        Dim iCount As Integer = 0

        If (userZones.ContainsKey(iZoneID)) Then
            iCount = userZones(iZoneID).Count
        End If
        ' add in the child zones
        For Each k In htAllZones.Keys
            Dim z = CType(htAllZones(k), ZoneData)
            ' Zones re-fetched by ListUpdatedHandler can be stored as Nothing when the fetch
            ' fails, so the value must be checked.
            If (z IsNot Nothing) Then
                If (z.parent_zone_id = iZoneID) Then
                    iCount = iCount + GetZoneOccupancyCount(z.id)
                End If
            End If
        Next

        Return iCount

    End Function

    ''' <summary>
    ''' Counts entries in the list from the last successful GetMusterActivities call, so the result
    ''' is 0 until that has run. rdr must not be Nothing.
    ''' </summary>
    Public Function GetMusterScanCountForReader(rdr As ReaderData) As Integer
        Dim iCount = 0


        For Each m In lstAllMusterActivities
            If (m.reader_id = rdr.id) Then
                iCount = iCount + 1
            End If
        Next

        Return iCount
    End Function

    Public Function GetMusterScanRejectCountForReader(rdr As ReaderData) As Integer
        Dim iCount = 0

        Return iCount

    End Function

    ''' <summary>
    ''' The database path returns the site's activities newest first, or Nothing when no table comes
    ''' back. On the API path the API object must also implement IXPressEntryMusterAPI, or the CType
    ''' throws and nothing here catches it.
    ''' </summary>
    Public Function GetMusterActivities(iSiteID As Integer, ByRef sErr As String) As List(Of MusterActivityData)
        Dim lst As List(Of MusterActivityData) = Nothing
        If (Not bUseAPI) Then
            Dim dt = m_db.GetDataTableBySQL("SELECT * from muster_activities where muster_site_id=" & iSiteID & " order by timestamp DESC", Nothing, Nothing, "")

            If (dt IsNot Nothing) Then
                lst = New List(Of MusterActivityData)()
                For Each dr As DataRow In dt.Rows
                    lst.Add(New MusterActivityData(dr))
                Next
            End If
        Else
            lst = CType(m_api, IXPressEntryMusterAPI).GetScannedMusterUsers(iSiteID, "", -1, sErr)
        End If
        ' Replaces the list the per-reader scan counts read from; a failed read keeps the last one.
        If lst IsNot Nothing Then lstAllMusterActivities = lst
        Return lst

    End Function
    ''' <summary>
    ''' On the database path each row's count query runs as the row is read; every run gets the same
    ''' sErr, so only the last error survives. On the API path the values come back already filled
    ''' in.
    ''' </summary>
    Public Function GetMapViewSummaries(iMapViewID As Integer, ByRef sErr As String) As List(Of MapViewSummaryData)
        Dim lst As List(Of MapViewSummaryData) = Nothing
        If (Not bUseAPI) Then
            Dim dt = m_db.GetDataTableBySQL("SELECT * from map_view_summaries where map_view_id=" & iMapViewID & " order by display_order ASC", Nothing, Nothing, "")

            If (dt IsNot Nothing) Then
                lst = New List(Of MapViewSummaryData)()
                For Each dr As DataRow In dt.Rows
                    Dim s As New MapViewSummaryData(dr)
                    s.query_result_value = m_db.ExecuteScalarQuery(s.GetCountQueryFromSummaryQuery(), "", Nothing, Nothing, sErr)
                    lst.Add(s)
                Next
            End If
        Else
            lst = m_api.GetMapViewSummaries(iMapViewID, sErr)
        End If

        Return lst
    End Function
    ''' <summary>
    ''' Always returns a list, possibly empty, and then attaches RecordData by record_type. Every
    ''' object stays in the list even when no record is found, in which case RecordData is left as
    ''' Nothing.
    ''' </summary>
    Public Function GetMapViewObjects(iMapViewID As Integer) As List(Of MapViewObjectData)
        Dim sErr As String = ""
        Dim lst As List(Of MapViewObjectData) = New List(Of MapViewObjectData)
        If (Not bUseAPI) Then

            Dim dt = m_db.GetDataTableBySQL("SELECT * from map_view_objects where deleted_at IS NULL and map_view_id=" & iMapViewID, Nothing, Nothing, "")

            If (dt IsNot Nothing) Then
                For Each dr As DataRow In dt.Rows
                    lst.Add(New MapViewObjectData(dr))
                Next
            End If
        Else
            ' Both paths request only objects whose deleted_at is empty.
            Dim lst2 As List(Of BaseData) = m_api.FindDataObjects(ApplicationDataTypes.MapViewObjectData, "deleted_at IS NULl and map_view_id=" & iMapViewID, 0, 0, "", sErr)
            For Each td In lst2
                lst.Add(CType(td, MapViewObjectData))
            Next

        End If
        For Each mo In lst
            If (mo.record_type = MapViewObjectData.RecordType.Door) Then
                ' reader
                mo.RecordData = CType(htAllReaders(mo.record_id), BaseData)
                If (mo.RecordData Is Nothing) Then
                    ' load the record if not in the list 
                    mo.RecordData = GetRecordFromDB(Of ReaderData)(mo.record_id)
                    If (mo.RecordData Is Nothing) Then
                        Continue For
                    End If
                End If
            ElseIf (mo.record_type = MapViewObjectData.RecordType.MusterReader) Then
                ' muster point
                mo.RecordData = CType(htAllReaders(mo.record_id), BaseData)
            ElseIf (mo.record_type = MapViewObjectData.RecordType.Zone) Then
                ' zone
                mo.RecordData = CType(htAllZones(mo.record_id), BaseData)
            Else
                ' Objects of any other record_type keep whatever RecordData they came with.
                Continue For

            End If

        Next
        Return lst
    End Function

    ''' <summary>
    ''' The table comes from T's ParentTable attribute unless overridden. The override may be a
    ''' join, and the attribute's ORDER BY still applies. On the database path T needs a constructor
    ''' taking a DataRow. Returns an empty list if the query throws, with the text in sErr.
    ''' </summary>
    Public Function GetRecordList(Of T)(ByRef sErr As String, Optional sTableOverride As String = "") As List(Of BaseData)
        Dim t1 = GetType(T)
        Dim lst As New List(Of BaseData)
        Dim sTableName As String = ""
        Dim sOrderBy As String = ""
        Dim pt As ParentTable = CType(Attribute.GetCustomAttribute(t1, GetType(ParentTable)), ParentTable)
        If (pt IsNot Nothing) Then
            sTableName = pt.table_name
            If (Not String.IsNullOrEmpty(pt.order_by)) Then
                sOrderBy = " ORDER BY " & pt.order_by
            End If
        End If
        If (Not String.IsNullOrEmpty(sTableOverride)) Then
            sTableName = sTableOverride
        End If

        ' eType comes from the final table name, override included, but only the API path uses it.
        ' That path sends the type and the order clause, never the table override text.
        Dim eType = BaseData.GetXPETypeFromTableName(sTableName)

        Try
            If (Not bUseAPI) Then
                Dim dt = m_db.GetDataTableBySQL("SELECT * from " & sTableName & sOrderBy, Nothing, Nothing, "")

                If (dt IsNot Nothing) Then
                    For Each dr As DataRow In dt.Rows
                        lst.Add(CType(Activator.CreateInstance(t1, dr), BaseData))
                    Next
                End If
            Else
                ' sOrderBy is passed with its " ORDER BY " prefix already attached, or as an empty
                ' string when the attribute has none.
                lst = m_api.FindDataObjects(eType, "", 0, 0, sOrderBy, sErr)
            End If
        Catch ex As Exception
            lst = New List(Of BaseData)
            sErr = GetExceptionText(ex, 25)
        End Try


        Return lst

    End Function
    ''' <summary>
    ''' Returns Nothing when no row matches, when the API finds nothing, or on any exception; the
    ''' error text is discarded. Despite its name it goes through the API whenever bUseAPI is set.
    ''' </summary>
    Public Function GetRecordFromDB(Of T)(iID As Integer, Optional sTableOverride As String = "") As T
        Dim sErr As String = ""
        Dim t1 = GetType(T)
        Dim ret As BaseData = Nothing
        Dim sTableName As String = ""

        Dim pt As ParentTable = CType(Attribute.GetCustomAttribute(t1, GetType(ParentTable)), ParentTable)
        If (pt IsNot Nothing) Then
            sTableName = pt.table_name
        End If

        ' A type whose attribute names user_occupancy is read from users_last_zone, but a caller's
        ' override is checked afterwards and still wins.
        If (sTableName = "user_occupancy") Then
            sTableName = "users_last_zone"
        End If
        If (Not String.IsNullOrEmpty(sTableOverride)) Then
            sTableName = sTableOverride
        End If
        Dim eType = BaseData.GetXPETypeFromTableName(sTableName)
        Try
            If (Not bUseAPI) Then
                ' With the join override "users_last_zone INNER JOIN users USING (id)", the bare
                ' "id" here is not ambiguous because USING merges the two id columns into one.
                Dim dt = m_db.GetDataTableBySQL("SELECT * from " & sTableName & " where id=" & iID, Nothing, Nothing, "")
                If (dt IsNot Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        ret = CType(Activator.CreateInstance(t1, dt.Rows(0)), BaseData)
                    End If
                End If
            Else
                ret = m_api.GetDataObject(eType, iID, sErr)
            End If
        Catch ex As Exception
            ret = Nothing
        End Try
        Return CType(CObj(ret), T)

    End Function
    ''' <summary>
    ''' Reads the cache only and never calls the backend; Nothing means the id is absent or was
    ''' stored as Nothing after a failed re-fetch.
    ''' </summary>
    Public Function GetCachedReader(iID As Integer) As ReaderData
        Dim r As ReaderData = Nothing
        If (htAllReaders.ContainsKey(iID)) Then
            r = CType(htAllReaders(iID), ReaderData)
        End If
        Return r
    End Function
    Public Function GetCachedZone(iID As Integer) As ZoneData
        Dim z As ZoneData = Nothing
        If (htAllZones.ContainsKey(iID)) Then
            z = CType(htAllZones(iID), ZoneData)
        End If
        Return z
    End Function

    ''' <summary>
    ''' Applies one notification for the list named by sList: inserted and updated ids are fetched
    ''' again, and removed ids are dropped from the caches. List names not matched below are
    ''' ignored. A failed fetch for readers or zones stores Nothing under the key.
    ''' </summary>
    Public Sub ListUpdatedHandler(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))

        For Each i In lstInserted
            If (sList = "readers") Then
                ' reader
                htAllReaders(i) = GetRecordFromDB(Of ReaderData)(i)
            ElseIf (sList = "zones") Then
                htAllZones(i) = GetRecordFromDB(Of ZoneData)(i)
            ElseIf (sList = "reader_locations") Then
                ' reader
                Dim rl = GetRecordFromDB(Of ReaderLocationData)(i)
                ' Reader locations are keyed by reader_id, so the record must be fetched before
                ' the right key is known.
                If (rl IsNot Nothing) Then htReaderLocations(rl.reader_id) = rl
            ElseIf (sList = "users_last_zone") Then
                ' user_zone
                Dim ulz = GetRecordFromDB(Of UserLastZoneData)(i, "users_last_zone INNER JOIN users USING (id)")
                ' UpdateUserZone ignores Nothing, so a failed fetch leaves occupancy as it was.
                UpdateUserZone(ulz)
            ElseIf (sList = "map_views") Then
                Dim mv = GetRecordFromDB(Of MapViewData)(i)
                If (mv Is Nothing) Then Continue For
                ' An insert for a map view that is already listed leaves the existing entry
                ' unchanged, while the update path below replaces it.
                Dim bGotit As Boolean = False
                For Each l In lstMapViewData
                    If (l.id = i) Then
                        bGotit = True
                        Exit For
                    End If
                Next
                If (bGotit = False) Then
                    lstMapViewData.Add(mv)
                End If
            End If

        Next

        For Each i In lstupdated
            If (sList = "readers") Then
                ' reader
                htAllReaders(i) = GetRecordFromDB(Of ReaderData)(i)
            ElseIf (sList = "zones") Then
                htAllZones(i) = GetRecordFromDB(Of ZoneData)(i)
            ElseIf (sList = "reader_locations") Then
                ' reader
                Dim rl = GetRecordFromDB(Of ReaderLocationData)(i)
                If (rl IsNot Nothing) Then htReaderLocations(rl.reader_id) = rl
            ElseIf (sList = "users_last_zone") Then
                ' user_zone
                Dim ulz = GetRecordFromDB(Of UserLastZoneData)(i, "users_last_zone INNER JOIN users USING (id)")
                UpdateUserZone(ulz)
            ElseIf (sList = "map_views") Then
                Dim bGotit As Boolean = False
                Dim mv = GetRecordFromDB(Of MapViewData)(i)
                If (mv Is Nothing) Then Continue For
                ' The list is replaced in place by index so display order is kept; an update for
                ' an unknown id is added at the end.
                For n As Integer = 0 To lstMapViewData.Count - 1
                    If (lstMapViewData(n).id = i) Then
                        lstMapViewData(n) = mv
                        bGotit = True
                        Exit For
                    End If
                Next
                If (bGotit = False) Then
                    lstMapViewData.Add(mv)
                End If
            End If
        Next

        For Each i In lstRemoved
            If (sList = "readers") Then
                ' reader
                If htAllReaders.ContainsKey(i) Then
                    htAllReaders.Remove(i)
                End If
            ElseIf (sList = "zones") Then
                If htAllZones.ContainsKey(i) Then
                    htAllZones.Remove(i)
                End If
            ElseIf (sList = "reader_locations") Then
                ' reader
                Dim rl = GetRecordFromDB(Of ReaderLocationData)(i)
                If (rl IsNot Nothing) Then
                    If htReaderLocations.ContainsKey(rl.reader_id) Then
                        htReaderLocations.Remove(rl.reader_id)
                    End If
                End If
            ElseIf (sList = "users_last_zone" Or sList = "users") Then
                ' Removing either a user or their last-zone row takes the user's id out of every
                ' zone set.
                RemoveUserLastZone(i)
            ElseIf (sList = "map_views") Then
                ' remove from the list if we have it 
                For n As Integer = lstMapViewData.Count - 1 To 0 Step -1
                    If (lstMapViewData(n).id = i) Then
                        lstMapViewData.RemoveAt(n)
                        Exit For
                    End If
                Next
            End If
        Next


    End Sub

    ''' <summary>
    ''' Only the HashSet values change, never the Hashtable, so enumerating userZones.Keys stays
    ''' valid.
    ''' </summary>
    Private Sub RemoveUserLastZone(iUserID As Integer)

        For Each n As Integer In userZones.Keys
            Dim hs As HashSet(Of Integer) = CType(userZones(n), HashSet(Of Integer))
            If (hs.Contains(iUserID)) Then
                hs.Remove(iUserID)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Moves user ulz.id into the set for current_zone_id and takes it out of every other set. For
    ''' example, user 7 is in zone 3's set and the update says zone 5: 7 is removed from zone 3,
    ''' then added to zone 5's set, which is created if zone 5 has none yet. Zone 3's count drops by
    ''' 1 and zone 5's rises by 1.
    ''' </summary>
    Private Sub UpdateUserZone(ulz As UserLastZoneData)
        If (ulz IsNot Nothing) Then

            ' first make sure the user doesn't appear anywhere in the list of zones
            For Each zoneID As Integer In userZones.Keys
                If (zoneID <> ulz.current_zone_id) Then
                    Dim hs As HashSet(Of Integer) = CType(userZones(zoneID), HashSet(Of Integer))
                    If (hs.Contains(ulz.id)) Then
                        hs.Remove(ulz.id)
                    End If
                End If
            Next

            ' A new key is added only after the loop over Keys ends; adding it during that
            ' enumeration would invalidate it and throw.
            If (userZones.ContainsKey(ulz.current_zone_id)) Then
                Dim hs As HashSet(Of Integer) = CType(userZones(ulz.current_zone_id), HashSet(Of Integer))
                If (Not hs.Contains(ulz.id)) Then
                    hs.Add(ulz.id)
                End If

            Else
                Dim hs As New HashSet(Of Integer)
                hs.Add(ulz.id)
                userZones(ulz.current_zone_id) = hs

            End If
        End If
    End Sub
End Class
