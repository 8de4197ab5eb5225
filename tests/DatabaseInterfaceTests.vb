Imports Ralvaria.Models

''' <summary>
''' XPEAPIAndDatabaseInterface on the program's local database holding the demo data.
''' Demo zones: Plant (1) with children Warehouse (2: users 3, 4, 5) and Office (3: users 1, 6, 7);
''' Building B Lobby (4: user 8); Parking Lot (6: user 2).
''' </summary>
<Collection("Program database")>
Public Class DatabaseInterfaceTests
    Private ReadOnly m_db As Ralvaria.Utilities.cDb
    Private ReadOnly m_api As XPEAPIAndDatabaseInterface

    Public Sub New()
        m_db = OpenDemoSync().GetDatabase("")
        ' Built over the demo database with Nothing as the second argument; each test gets its own
        ' instance.
        m_api = New XPEAPIAndDatabaseInterface(m_db, Nothing)
    End Sub

    <Fact>
    Public Sub LookupListsLoadFromTheDatabase()
        ' Two map views, expected in this order.
        Assert.Equal({"Main Site", "Building B"}, m_api.lstMapViewData.Select(Function(m) m.name).ToArray())
        Assert.Equal("Front Door", m_api.GetCachedReader(3).name)
        Assert.Equal(1, m_api.GetCachedZone(2).parent_zone_id)
        Assert.Equal(2, CType(m_api.htReaderLocations(2), ReaderLocationData).reader_id)
        ' userZones maps a zone id to a HashSet of user ids; a set has no order, so it is sorted
        ' before comparing.
        Assert.Equal({3, 4, 5}, CType(m_api.userZones(2), HashSet(Of Integer)).OrderBy(Function(i) i).ToArray())
    End Sub

    <Fact>
    Public Sub ZoneOccupancyCountsChildZones()
        ' Zone 1 (Plant) counts its children, Warehouse 3 + Office 3 = 6, and zone 5, which holds
        ' none of the demo users, gives 0.
        Assert.Equal(3, m_api.GetZoneOccupancyCount(2))
        Assert.Equal(6, m_api.GetZoneOccupancyCount(1))
        Assert.Equal(0, m_api.GetZoneOccupancyCount(5))
    End Sub

    <Fact>
    Public Sub MapViewObjectsComeBackWithTheirRecords()
        Dim lst = m_api.GetMapViewObjects(1)
        ' Map view 1 has seven objects, and object 7 links to map view 2.
        Assert.Equal(7, lst.Count)
        Assert.Equal("Warehouse", CType(lst.Single(Function(o) o.id = 2).RecordData, ZoneData).name)
        Assert.Equal("Muster Point B", CType(lst.Single(Function(o) o.id = 5).RecordData, ReaderData).name)
        Assert.Equal("Front Door", CType(lst.Single(Function(o) o.id = 6).RecordData, ReaderData).name)
        Assert.Equal(2, lst.Single(Function(o) o.id = 7).child_map_view_id)

        ' A soft-deleted object is left out.
        m_db.ExecuteNonQuery("UPDATE map_view_objects SET deleted_at='2024-06-03 09:00:00' WHERE id=7")
        Assert.Equal({1, 2, 3, 4, 5, 6}, m_api.GetMapViewObjects(1).Select(Function(o) o.id).OrderBy(Function(i) i).ToArray())
    End Sub

    <Fact>
    Public Sub SummariesComeBackWithTheirCounts()
        Dim sErr As String = ""
        Dim lst = m_api.GetMapViewSummaries(1, sErr)
        Assert.Equal("", sErr)
        ' No scans are added in this class, so all 8 on site are Not Mustered and Mustered is 0.
        Assert.Equal({"Total On Site:8", "In Plant:7", "Not Mustered:8", "Mustered:0"}, lst.Select(Function(s) s.name & ":" & s.query_result_value).ToArray())
    End Sub

    <Fact>
    Public Sub MusterActivitiesNewestFirstWithScanCountsPerReader()
        ' Three scans at muster site 1 and one at site 2.
        m_db.ExecuteNonQuery("INSERT INTO muster_activities (muster_site_id, reader_id, user_id, zone_start_id, zone_end_id, timestamp) VALUES " &
                             "(1, 1, 3, 2, 5, '2024-06-03 09:00:00'), (1, 1, 4, 2, 5, '2024-06-03 09:02:00'), (1, 2, 1, 3, 5, '2024-06-03 09:01:00'), (2, 2, 5, 2, 5, '2024-06-03 09:03:00')")
        Dim lst = m_api.GetMusterActivities(1, "")
        ' Only site 1's activities come back, newest first: 09:02 (user 4), 09:01 (user 1), 09:00
        ' (user 3); user 5's scan at site 2 is left out.
        Assert.Equal({4, 1, 3}, lst.Select(Function(a) a.user_id).ToArray())
        Assert.Equal(New Date(2024, 6, 3, 9, 2, 0), lst(0).timestamp)
        ' Reader 1 has users 3 and 4 at site 1. Reader 2 has user 1 there and user 5 at site 2,
        ' yet it is expected to count 1.
        Assert.Equal(2, m_api.GetMusterScanCountForReader(m_api.GetCachedReader(1)))
        Assert.Equal(1, m_api.GetMusterScanCountForReader(m_api.GetCachedReader(2)))
    End Sub

    <Fact>
    Public Sub FailingSummaryQueryLeavesItsErrorInsteadOfThrowing()
        m_db.ExecuteNonQuery("UPDATE map_view_summaries SET query_sql='SELECT user_id FROM no_such_table' WHERE id=2")
        Dim sErr As String = ""
        Dim lst = m_api.GetMapViewSummaries(1, sErr)
        Assert.Contains("no_such_table", sErr)
        ' The broken summary reads "-1" while summary 1 still gives its 8, so one failing query
        ' does not stop the others.
        Assert.Equal("-1", lst.Single(Function(s) s.id = 2).query_result_value)
        Assert.Equal("8", lst.Single(Function(s) s.id = 1).query_result_value)
    End Sub
End Class
