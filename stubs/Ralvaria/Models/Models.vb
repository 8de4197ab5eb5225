' Stand-in for the maker's data model library (Ralvaria.Models): the records this program reads.
Namespace Ralvaria.Models

    <ParentTable("maps")>
    Public Class MapData
        Inherits BaseData
        Public Property ba_image As Byte()
        Public Property reference_points As String

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            ba_image = TryCast(GetValue(dr, "ba_image"), Byte())
            reference_points = GetString(dr, "reference_points")
        End Sub
    End Class

    <ParentTable("map_views", "id")>
    Public Class MapViewData
        Inherits BaseData
        Public Property name As String
        Public Property map_id As Integer
        Public Property muster_site_id As Integer

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            name = GetString(dr, "name")
            map_id = GetInt(dr, "map_id")
            muster_site_id = GetInt(dr, "muster_site_id")
        End Sub

        Public Overrides Function ToString() As String
            Return name
        End Function
    End Class

    <ParentTable("map_view_objects")>
    Public Class MapViewObjectData
        Inherits BaseData

        Public Enum RecordType
            Zone = 0
            Door = 1
            User = 2
            MusterReader = 3
            Summary = 99
        End Enum

        Public Property map_view_id As Integer
        Public Property record_type As Integer
        Public Property record_id As Integer
        Public Property name As String
        Public Property map_loc_x As Single
        Public Property map_loc_y As Single
        Public Property width As Integer
        Public Property height As Integer
        Public Property z_order As Integer
        Public Property foreColor As Integer
        Public Property backColor As Integer
        Public Property fixed_location As Boolean
        Public Property child_map_view_id As Integer
        Public Property exclude_from_details As Boolean
        ''' <summary>Set when the object was deleted on the server; "" while it stands.</summary>
        Public Property deleted_at As String
        ''' <summary>The reader or zone record, set by the program.</summary>
        Public Property RecordData As BaseData

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            map_view_id = GetInt(dr, "map_view_id")
            record_type = GetInt(dr, "record_type")
            record_id = GetInt(dr, "record_id")
            name = GetString(dr, "name")
            map_loc_x = CSng(GetDouble(dr, "map_loc_x"))
            map_loc_y = CSng(GetDouble(dr, "map_loc_y"))
            width = GetInt(dr, "width")
            height = GetInt(dr, "height")
            z_order = GetInt(dr, "z_order")
            foreColor = GetArgb(dr, "fore_color")
            backColor = GetArgb(dr, "back_color")
            fixed_location = GetBool(dr, "fixed_location")
            child_map_view_id = GetInt(dr, "child_map_view_id")
            exclude_from_details = GetBool(dr, "exclude_from_details")
            deleted_at = GetString(dr, "deleted_at")
        End Sub

        ''' <summary>An ARGB colour stored signed or unsigned, as a signed 32-bit value.</summary>
        Private Shared Function GetArgb(dr As DataRow, sColumn As String) As Integer
            Dim l = CLng(GetDouble(dr, sColumn))
            Return CInt(If(l > Integer.MaxValue, l - 4294967296L, l))
        End Function
    End Class

    <ParentTable("map_view_summaries", "display_order")>
    Public Class MapViewSummaryData
        Inherits BaseData
        Public Property name As String
        Public Property map_view_id As Integer
        Public Property query_sql As String
        Public Property display_order As Integer
        Public Property is_hazard_condition As Boolean
        Public Property query_result_value As String = ""

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            name = GetString(dr, "name")
            map_view_id = GetInt(dr, "map_view_id")
            query_sql = GetString(dr, "query_sql")
            display_order = GetInt(dr, "display_order")
            is_hazard_condition = GetBool(dr, "is_hazard_condition")
        End Sub

        Public Function GetCountQueryFromSummaryQuery() As String
            Return "SELECT COUNT(*) FROM (" & query_sql.Replace("REPLACE_MAP_VIEW_ID", map_view_id.ToString()) & ")"
        End Function
    End Class

    <ParentTable("muster_activities")>
    Public Class MusterActivityData
        Inherits BaseData
        Public Property reader_id As Integer
        Public Property user_id As Integer
        Public Property muster_site_id As Integer
        Public Property zone_start_id As Integer
        Public Property zone_end_id As Integer
        ''' <summary>Stored in UTC.</summary>
        Public Property timestamp As Date

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            reader_id = GetInt(dr, "reader_id")
            user_id = GetInt(dr, "user_id")
            muster_site_id = GetInt(dr, "muster_site_id")
            zone_start_id = GetInt(dr, "zone_start_id")
            zone_end_id = GetInt(dr, "zone_end_id")
            timestamp = GetDate(dr, "timestamp")
        End Sub
    End Class

    <ParentTable("readers")>
    Public Class ReaderData
        Inherits BaseData
        Public Property name As String

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            name = GetString(dr, "name")
        End Sub
    End Class

    <ParentTable("zones")>
    Public Class ZoneData
        Inherits BaseData
        Public Property name As String
        Public Property parent_zone_id As Integer

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            name = GetString(dr, "name")
            parent_zone_id = GetInt(dr, "parent_zone_id")
        End Sub
    End Class

    <ParentTable("reader_locations")>
    Public Class ReaderLocationData
        Inherits BaseData
        Public Property reader_id As Integer
        Private m_dLatitude As Double
        Private m_dLongitude As Double

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            reader_id = GetInt(dr, "reader_id")
            m_dLatitude = GetDouble(dr, "latitude")
            m_dLongitude = GetDouble(dr, "longitude")
        End Sub

        Public Function GetLatitude() As Double
            Return m_dLatitude
        End Function

        Public Function GetLongitude() As Double
            Return m_dLongitude
        End Function
    End Class

    ''' <summary>The id is the user's id; the row lives in users_last_zone.</summary>
    <ParentTable("user_occupancy")>
    Public Class UserLastZoneData
        Inherits BaseData
        Public Property current_zone_id As Integer
        Public Property last_seen_reader_id As Integer

        Public Sub New(dr As DataRow)
            MyBase.New(dr)
            current_zone_id = GetInt(dr, "zone_id")
            last_seen_reader_id = GetInt(dr, "last_seen_reader_id")
        End Sub
    End Class
End Namespace
