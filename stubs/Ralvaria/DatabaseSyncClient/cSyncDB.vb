' Stand-in for the maker's database sync client library (Ralvaria.DatabaseSyncClient): the local
' SQLite database, its tables (the table list below) and its migrations.
Imports System.Data.Common
Imports System.IO
Imports Ralvaria.Utilities

Namespace Ralvaria.DatabaseSyncClient

    ''' <summary>One local table: its name, its column definitions and whether the program wants it.</summary>
    Public Class cSyncTable
        Public ReadOnly Property TableName As String
        ''' <summary>Column definitions for CREATE TABLE.</summary>
        Public ReadOnly Property Columns As String
        ''' <summary>False for the local-only tables (versions, activity_queue).</summary>
        Public ReadOnly Property IsServerTable As Boolean
        Public Property IsEnabled As Boolean

        Public Sub New(sTableName As String, sColumns As String, Optional bServerTable As Boolean = True)
            TableName = sTableName
            Columns = sColumns
            IsServerTable = bServerTable
        End Sub
    End Class

    ''' <summary>Every table the client knows; a program enables the ones it uses.</summary>
    Public Class cSyncTables
        Private Const ID As String = "id INTEGER PRIMARY KEY, "
        Public ReadOnly Users As New cSyncTable("users", ID & "employee_no TEXT, first_name TEXT, last_name TEXT, company_id INTEGER")
        Public ReadOnly Companies As New cSyncTable("companies", ID & "name TEXT")
        Public ReadOnly Badges As New cSyncTable("badges", ID & "user_id INTEGER, badge_no TEXT, invalid INTEGER")
        Public ReadOnly BadgeTypes As New cSyncTable("badge_types", ID & "name TEXT")
        Public ReadOnly Udfs As New cSyncTable("udfs", ID & "name TEXT, show_globally INTEGER")
        Public ReadOnly UsersUdfs As New cSyncTable("users_udfs", ID & "user_id INTEGER, udf_id INTEGER, value TEXT")
        Public ReadOnly Logins As New cSyncTable("logins", ID & "user_id INTEGER, client_settings_id INTEGER")
        Public ReadOnly LoginsNtids As New cSyncTable("logins_ntids", ID & "login_id INTEGER, ntid TEXT, sid TEXT")
        Public ReadOnly ClientSettings As New cSyncTable("client_settings", ID & "enabled_muster_dashboards TEXT, enabled_muster_dashboard_columns TEXT")
        Public ReadOnly Roles As New cSyncTable("roles", ID & "name TEXT")
        Public ReadOnly Readers As New cSyncTable("readers", ID & "name TEXT")
        Public ReadOnly ReaderProfiles As New cSyncTable("reader_profiles", ID & "name TEXT")
        Public ReadOnly ReaderLocations As New cSyncTable("reader_locations", ID & "reader_id INTEGER, latitude DOUBLE, longitude DOUBLE")
        Public ReadOnly Zones As New cSyncTable("zones", ID & "name TEXT, parent_zone_id INTEGER")
        Public ReadOnly UsersLastZone As New cSyncTable("users_last_zone", ID & "user_id INTEGER, zone_id INTEGER, current_zone_timestamp TEXT, last_seen_reader_id INTEGER")
        Public ReadOnly Maps As New cSyncTable("maps", ID & "name TEXT, ba_image BLOB, reference_points TEXT")
        Public ReadOnly MapViews As New cSyncTable("map_views", ID & "name TEXT, map_id INTEGER, muster_site_id INTEGER")
        Public ReadOnly MapViewObjects As New cSyncTable("map_view_objects", ID & "map_view_id INTEGER, record_type INTEGER, record_id INTEGER, name TEXT, " &
            "map_loc_x DOUBLE, map_loc_y DOUBLE, width INTEGER, height INTEGER, z_order INTEGER, fore_color INTEGER, back_color INTEGER, " &
            "fixed_location INTEGER, child_map_view_id INTEGER, exclude_from_details INTEGER, deleted_at TEXT")
        Public ReadOnly MapViewSummariesTable As New cSyncTable("map_view_summaries", ID & "map_view_id INTEGER, name TEXT, query_sql TEXT, display_order INTEGER, is_hazard_condition INTEGER")
        Public ReadOnly MusterSites As New cSyncTable("muster_sites", ID & "name TEXT")
        Public ReadOnly MusterSitesMonitoredZones As New cSyncTable("muster_sites_monitored_zones", ID & "muster_site_id INTEGER, zone_id INTEGER")
        Public ReadOnly MusterSitesMusterToZones As New cSyncTable("muster_sites_muster_to_zones", ID & "muster_site_id INTEGER, zone_id INTEGER")
        Public ReadOnly MusterActivities As New cSyncTable("muster_activities", ID & "muster_site_id INTEGER, reader_id INTEGER, user_id INTEGER, zone_start_id INTEGER, zone_end_id INTEGER, timestamp TEXT")
        Public ReadOnly Versions As New cSyncTable("versions", "table_name TEXT PRIMARY KEY, version TEXT", False)
        Public ReadOnly ActivityQueue As New cSyncTable("activity_queue", "id INTEGER PRIMARY KEY AUTOINCREMENT, request_type TEXT, payload TEXT, created_at TEXT", False)

        ''' <summary>All tables, in declaration order.</summary>
        Public Function All() As List(Of cSyncTable)
            Return Me.GetType().GetFields().Where(Function(f) f.FieldType Is GetType(cSyncTable)).
                Select(Function(f) CType(f.GetValue(Me), cSyncTable)).ToList()
        End Function
    End Class

    ''' <summary>
    ''' The local database: a SQLite file in the folder given to New. A program subclasses this,
    ''' enables its tables and may add migrations.
    ''' </summary>
    Public Class cSyncDB
        Public Const DATABASE_FILE_NAME As String = "MusterDashboard.db"
        Friend Const SETTINGS_TABLE As String = "settings"
        Protected m_AllTables As New cSyncTables
        Protected m_db As cDb = Nothing
        Private ReadOnly m_sFile As String

        Public Sub New(sFolder As String)
            Dim sDir = If(sFolder, "")
            If Path.DirectorySeparatorChar <> "\"c Then sDir = sDir.Replace("\"c, Path.DirectorySeparatorChar)
            m_sFile = Path.Combine(sDir, DATABASE_FILE_NAME)
        End Sub

        ''' <summary>Full path of the database file.</summary>
        Public ReadOnly Property DatabaseFile As String
            Get
                Return m_sFile
            End Get
        End Property

        Protected Overridable ReadOnly Property SupportedDBTypes As List(Of DB_TYPES)
            Get
                Return New List(Of DB_TYPES)({DB_TYPES.SQLite})
            End Get
        End Property

        ''' <summary>The schema version this program expects; stored in the settings table.</summary>
        Protected Overridable Function GetMigrationVersion() As Integer
            Return 0
        End Function

        ''' <summary>Runs the step to version iDbVersion; the caller stores the version.</summary>
        Protected Overridable Function RunMigration(ByVal iDbVersion As Integer, ByRef sErr As String) As Boolean
            Return True
        End Function

        Friend ReadOnly Property Database As cDb
            Get
                Return m_db
            End Get
        End Property

        Friend Function EnabledTables() As List(Of cSyncTable)
            Return m_AllTables.All().Where(Function(t) t.IsEnabled).ToList()
        End Function

        ''' <summary>Opens (creating if needed) the database, its tables and runs the migrations.</summary>
        Friend Function Open(eType As DB_TYPES, ByRef sMsg As String) As Boolean
            If Not SupportedDBTypes.Contains(eType) Then
                sMsg = "Database type " & eType.ToString() & " is not supported by this program."
                Return False
            End If
            If eType <> DB_TYPES.SQLite Then
                sMsg = "SQL Server is not available on this machine; only SQLite databases can be opened."
                Return False
            End If
            Try
                Dim sDir = Path.GetDirectoryName(m_sFile)
                If sDir <> "" AndAlso Not Directory.Exists(sDir) Then Directory.CreateDirectory(sDir)
            Catch ex As Exception
                sMsg = "Cannot create the database folder: " & ex.Message
                Return False
            End Try
            Dim db As New cDb(m_sFile, DB_TYPES.SQLite)
            Dim sErr As String = ""
            Dim bNew = NullToInteger(db.ExecuteScalarQuery("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name='" & SETTINGS_TABLE & "'", "", Nothing, Nothing, sErr)) = 0
            If sErr <> "" Then
                sMsg = "Cannot open " & m_sFile & ": " & sErr
                Return False
            End If
            Dim lstCreate As New List(Of String) From {"CREATE TABLE IF NOT EXISTS " & SETTINGS_TABLE & " (name TEXT PRIMARY KEY, value TEXT)"}
            ' versions and activity_queue are the client's own bookkeeping and always exist.
            For Each t In m_AllTables.All().Where(Function(x) x.IsEnabled OrElse Not x.IsServerTable)
                lstCreate.Add("CREATE TABLE IF NOT EXISTS " & t.TableName & " (" & t.Columns & ")")
            Next
            For Each sSQL In lstCreate
                db.ExecuteNonQuery(sSQL, "", Nothing, Nothing, sErr)
                If sErr <> "" Then
                    sMsg = "Cannot create a table: " & sErr
                    Return False
                End If
            Next
            m_db = db

            Dim iTarget = GetMigrationVersion()
            If bNew Then
                ' A new database already has the current schema: nothing to migrate.
                SetSetting("db_version", iTarget.ToString())
            Else
                Dim iStored = NullToInteger(GetSetting("db_version"))
                For v = iStored + 1 To iTarget
                    sErr = ""
                    If Not RunMigration(v, sErr) Then
                        sMsg = "Migration to version " & v & " failed: " & sErr
                        Return False
                    End If
                    SetSetting("db_version", v.ToString())
                Next
            End If
            Return True
        End Function

        Friend Function GetSetting(sName As String) As String
            Dim p As New List(Of DbParameter) From {m_db.NewDbParameter("@n", DbType.String, sName)}
            Dim dt = m_db.GetDataTableBySQL("SELECT value FROM " & SETTINGS_TABLE & " WHERE name=@n", Nothing, Nothing, "", p)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
            Return NullToString(dt.Rows(0)(0))
        End Function

        Friend Function SetSetting(sName As String, sValue As String, Optional ByRef sErr As String = "") As Boolean
            Dim p As New List(Of DbParameter) From {m_db.NewDbParameter("@n", DbType.String, sName), m_db.NewDbParameter("@v", DbType.String, sValue)}
            sErr = ""
            m_db.ExecuteNonQuery("INSERT OR REPLACE INTO " & SETTINGS_TABLE & " (name, value) VALUES (@n, @v)", "", Nothing, Nothing, sErr, p)
            Return sErr = ""
        End Function
    End Class
End Namespace
