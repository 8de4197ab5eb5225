' Builds a cSyncDB-based database that is handed a folder path under
' CommonApplicationData\Ralvaria and turns on the set of tables it syncs. The constructor first
' resolves that folder through GetAndCreateMusterDashboardPath, which may create it and grant the
' built-in Users group Modify rights, and then passes the path to the base class. The overrides
' report SQLite and SQL Server as the supported types, a migration version of 12, and migrations
' that blank entries in the versions table.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Ralvaria.DatabaseSyncClient
Imports Ralvaria.Utilities

Public Class cMusterDashboardDatabase
    Inherits cSyncDB
    Public Sub New()
        ' The path is worked out, and the folder possibly created, before the base constructor
        ' runs, because the shared function is called inside the MyBase.New argument.
        MyBase.New(GetAndCreateMusterDashboardPath())
        ' Each of these 25 tables is enabled on m_AllTables once the base constructor has
        ' finished.
        m_AllTables.ActivityQueue.IsEnabled = True
        m_AllTables.Badges.IsEnabled = True
        m_AllTables.BadgeTypes.IsEnabled = True
        m_AllTables.ClientSettings.IsEnabled = True
        m_AllTables.Companies.IsEnabled = True
        m_AllTables.Logins.IsEnabled = True
        m_AllTables.LoginsNtids.IsEnabled = True
        m_AllTables.Maps.IsEnabled = True
        m_AllTables.MapViews.IsEnabled = True
        m_AllTables.MapViewObjects.IsEnabled = True
        m_AllTables.MapViewSummariesTable.IsEnabled = True
        m_AllTables.MusterActivities.IsEnabled = True
        m_AllTables.MusterSites.IsEnabled = True
        m_AllTables.MusterSitesMonitoredZones.IsEnabled = True
        m_AllTables.MusterSitesMusterToZones.IsEnabled = True
        m_AllTables.Readers.IsEnabled = True
        m_AllTables.ReaderLocations.IsEnabled = True
        m_AllTables.ReaderProfiles.IsEnabled = True
        m_AllTables.Roles.IsEnabled = True
        m_AllTables.Udfs.IsEnabled = True
        m_AllTables.UsersLastZone.IsEnabled = True
        m_AllTables.Users.IsEnabled = True
        m_AllTables.UsersUdfs.IsEnabled = True
        m_AllTables.Versions.IsEnabled = True
        m_AllTables.Zones.IsEnabled = True
    End Sub
    Protected Overrides ReadOnly Property SupportedDBTypes() As List(Of DB_TYPES)
        Get
            ' A new list is built on every read.
            Return New List(Of DB_TYPES)({DB_TYPES.SQLite, DB_TYPES.SQLServer})
        End Get
    End Property
    ''' <summary>
    ''' Returns a path such as CommonApplicationData\Ralvaria\&lt;assembly name&gt;\ with a trailing
    ''' backslash. It is returned even if creating the folder or changing its permissions fails.
    ''' </summary>
    Public Shared Function GetAndCreateMusterDashboardPath(Optional allUsers As Boolean = True) As String
        Dim sFolder As String = ""
        Dim sAppName As String = My.Application.Info.AssemblyName
        ' If the assembly is named App and CommonApplicationData is C:\ProgramData, sFolder
        ' becomes C:\ProgramData\Ralvaria\App\.
        sFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Ralvaria\" & sAppName & "\"
        ' Permissions are only added when the folder is first created here; a folder that already
        ' exists keeps its current rules.
        If Not Directory.Exists(sFolder) Then

            ' The built-in Users group SID needs no domain SID, so Nothing is passed.
            Dim sid As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

            If Not Directory.Exists(sFolder) Then

                Try
                    Dim oDirInfo As DirectoryInfo = Directory.CreateDirectory(sFolder)
                    ' ContainerInherit with ObjectInherit passes the Modify grant down to
                    ' subfolders and files, and InheritOnly means it applies to those children but
                    ' not to the folder itself.
                    If allUsers Then
                        Dim dirSecurity As DirectorySecurity = oDirInfo.GetAccessControl()
                        ' Add the FileSystemAccessRule to the security settings.
                        Dim accessRule As FileSystemAccessRule = New FileSystemAccessRule(sid, FileSystemRights.Modify, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow)
                        Dim bRes As Boolean
                        dirSecurity.ModifyAccessRule(AccessControlModification.Add, accessRule, bRes)


                        ' Set the new access settings.
                        oDirInfo.SetAccessControl(dirSecurity)
                    End If
                Catch ex As Exception

                End Try

            End If
        End If

        Return sFolder
    End Function

    Protected Overrides Function GetMigrationVersion() As Integer
        Return 12
    End Function

    Protected Overrides Function RunMigration(ByVal iDbVersion As Integer, ByRef sErr As String) As Boolean
        'a function to run specific migrations as needed.. it does not step the version by itself
        If (iDbVersion = 7) Then
            m_db.ExecuteNonQuery("UPDATE versions SET version = '' WHERE table_name = 'badges'", "", Nothing, Nothing)
        End If
        If (iDbVersion >= 8) Then
            m_db.ExecuteNonQuery("UPDATE versions SET version = '' WHERE table_name = 'users'", "", Nothing, Nothing)
        End If

        ' Reports success on every path, so sErr is never set here.
        Return True
    End Function
End Class
