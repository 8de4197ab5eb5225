Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Ralvaria.DatabaseSyncClient
Imports Ralvaria.Utilities

' The Mono test host crashes now and then when test classes run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the program's local database the way frmLogin does (cMusterDashboardDatabase through
''' cDatabaseSync) with the server stand-in's demo data copied in, and drives forms on this thread.
''' </summary>
Module TestSupport

    Public Function OpenDemoSync(Optional bDemoData As Boolean = True) As cDatabaseSync
        Dim db As New cMusterDashboardDatabase
        If File.Exists(db.DatabaseFile) Then File.Delete(db.DatabaseFile)
        Dim sync As New cDatabaseSync("1.0.0.0", db, New cClientSettings, False)
        Dim sMsg As String = ""
        Assert.True(sync.Initialize(sMsg, DB_TYPES.SQLite), sMsg)
        If bDemoData Then CopySeed(sync.GetDatabase(sMsg))
        Return sync
    End Function

    ''' <summary>A muster at site 1: users 3 and 4 scanned at reader 1, user 1 at reader 2.</summary>
    Public Sub AddMusterScans(db As cDb)
        db.ExecuteNonQuery("INSERT INTO muster_activities (muster_site_id, reader_id, user_id, zone_start_id, zone_end_id, timestamp) VALUES " &
                           "(1, 1, 3, 2, 5, '2024-06-03 09:00:00'), (1, 1, 4, 2, 5, '2024-06-03 09:01:00'), (1, 2, 1, 3, 5, '2024-06-03 09:02:00')")
    End Sub

    ''' <summary>Builds the server's seed database and copies the client's columns of every table.</summary>
    Public Sub CopySeed(db As cDb)
        Dim sSeedDb = Path.Combine(Path.GetTempPath(), "muster-seed-" & Guid.NewGuid().ToString("N") & ".db")
        Using conn As New SqliteConnection("Data Source=" & sSeedDb & ";Version=3"), cmd = conn.CreateCommand()
            conn.Open()
            cmd.CommandText = File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(DialogAnswerer).Assembly.Location), "seed.sql"))
            cmd.ExecuteNonQuery()
        End Using
        Using conn = db.OpenConnection(), cmd = conn.CreateCommand()
            cmd.CommandText = "ATTACH DATABASE '" & sSeedDb & "' AS seed"
            cmd.ExecuteNonQuery()
            Dim lstTables As New List(Of String)
            cmd.CommandText = "SELECT name FROM seed.sqlite_master WHERE type='table'"
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    lstTables.Add(rdr.GetString(0))
                End While
            End Using
            For Each sTable In lstTables
                Dim lstCols As New List(Of String)
                cmd.CommandText = "PRAGMA main.table_info(" & sTable & ")"
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        lstCols.Add(rdr.GetString(1))
                    End While
                End Using
                Dim sCols = String.Join(", ", lstCols)
                cmd.CommandText = "INSERT INTO main." & sTable & " (" & sCols & ") SELECT " & sCols & " FROM seed." & sTable
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>The dashboard as frmLogin opens it, shown on this thread with an empty saved layout.</summary>
    Public Function OpenDashboard(sync As cDatabaseSync, iLoginID As Integer, Optional bKeepLayout As Boolean = False) As frmMusterDashboard
        UseWinFormsContext()
        If Not bKeepLayout Then
            AppSetting("FormLocations") = ""
            AppSetting("FormSize") = New Size(1024, 740)
        End If
        Dim frm As New frmMusterDashboard(sync, iLoginID)
        frm.Show()
        Pump()
        Return frm
    End Function

    Public Sub UseWinFormsContext()
        If Not TypeOf SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then
            SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        End If
    End Sub

    ''' <summary>Runs the message loop until the condition holds or the time is up.</summary>
    Public Function Pump(Optional bUntil As Func(Of Boolean) = Nothing, Optional iMaxMs As Integer = 300) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If bUntil IsNot Nothing AndAlso bUntil() Then Return True
            Thread.Sleep(10)
        Loop While sw.ElapsedMilliseconds < If(bUntil Is Nothing, iMaxMs, Math.Max(iMaxMs, 15000))
        Return bUntil Is Nothing
    End Function

    ''' <summary>A top-level item of a form's menu bar (MenuStrip1).</summary>
    Public Function MenuItem(frm As Form, sName As String) As ToolStripMenuItem
        Return CType(CType(frm.Controls("MenuStrip1"), MenuStrip).Items(sName), ToolStripMenuItem)
    End Function

    ''' <summary>Presses a map view's Details button; returns the data view the dashboard shows for it.</summary>
    Public Function ShowDataView(dash As frmMusterDashboard, mv As frmMusterMapView) As frmMusterMapDataView
        CType(mv.Controls.Find("btnShowDetailsView", True)(0), Button).PerformClick()
        Pump()
        Return dash.g_lstDataViewForms.Single(Function(f) f.GetMapViewID() = mv.GetMapViewID())
    End Function

    ''' <summary>A user setting of the program (My.Settings is Friend to it).</summary>
    Public Property AppSetting(sName As String) As Object
        Get
            Return MySettings()(sName)
        End Get
        Set(value As Object)
            MySettings()(sName) = value
        End Set
    End Property

    Private Function MySettings() As Configuration.ApplicationSettingsBase
        Dim t = GetType(frmMusterDashboard).Assembly.GetType("XPressEntryMusterDashboard.My.MySettings")
        Return CType(t.GetProperty("Default", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Configuration.ApplicationSettingsBase)
    End Function

    ''' <summary>A private field of one of the program's forms.</summary>
    Public Function GetField(o As Object, sName As String) As Object
        Return o.GetType().GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).GetValue(o)
    End Function

    ''' <summary>Calls a private method of one of the program's forms.</summary>
    Public Function CallPrivate(o As Object, sName As String, ParamArray args As Object()) As Object
        Return o.GetType().GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ''' <summary>The texts a message box holds (Mono draws its message rather than putting it in a control).</summary>
    Public Function MessageText(f As Form) As String
        Return String.Join(" ", f.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(f)))
    End Function

    Public Function Ids(ParamArray a As Integer()) As List(Of Integer)
        Return New List(Of Integer)(a)
    End Function
End Module

''' <summary>Answers modal windows (dialogs, message boxes) that the code under test opens.</summary>
Public Class DialogAnswerer
    Implements IDisposable
    Private ReadOnly m_timer As New Windows.Forms.Timer With {.Interval = 100}
    Public ReadOnly Seen As New List(Of String)

    ''' <summary>answer gets each newly opened window other than the program's own forms.</summary>
    Public Sub New(answer As Action(Of Form))
        Dim setSeen As New HashSet(Of Form)
        AddHandler m_timer.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         If f.Visible AndAlso Not setSeen.Contains(f) AndAlso f.Modal Then
                                             setSeen.Add(f)
                                             Seen.Add(f.Text)
                                             answer(f)
                                         End If
                                     Next
                                 End Sub
        m_timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class

''' <summary>
''' The tests use the program's own data folder (My.Application.Info names the program there): a
''' database found there is moved aside before the tests and put back after them.
''' </summary>
Public Class ProgramDatabaseKeeper
    Implements IDisposable
    Private ReadOnly m_sFile As String = New cMusterDashboardDatabase().DatabaseFile
    Private ReadOnly m_sKept As String = m_sFile & ".kept-during-tests"

    Public Sub New()
        If File.Exists(m_sFile) AndAlso Not File.Exists(m_sKept) Then File.Move(m_sFile, m_sKept)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not File.Exists(m_sKept) Then Return
        File.Delete(m_sFile)
        File.Move(m_sKept, m_sFile)
    End Sub
End Class

<CollectionDefinition("Program database")>
Public Class ProgramDatabaseCollection
    Implements ICollectionFixture(Of ProgramDatabaseKeeper)
End Class
