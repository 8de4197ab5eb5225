Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Ralvaria.DatabaseSyncClient

''' <summary>
''' The local database's migration run, sign-in through the server's login_check, the dashboard's
''' reading of the signed-in user, and the sync against the server stand-in.
''' </summary>
<Collection("Program database")>
Public Class SyncAndLoginTests

    ''' <summary>
    ''' Covers the sign-in and sync side of the program. The tests cover migrating an older local
    ''' database, signing in against an HttpListener that answers login_check, the Sync Setup
    ''' dialog, menu contents that depend on the login, and a real sync against a server process
    ''' started under mono. FreePort takes a free loopback port by binding port 0 and releasing it.
    ''' DialogAnswerer answers the modal windows that clicks open. Tests that set a server address
    ''' end with StopWriting, which waits for a pass that finds no address, because the next test's
    ''' OpenDemoSync deletes and recreates the database file.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim iPort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return iPort
    End Function

    ''' <summary>
    ''' No SyncNow follows where this is used, so the sync's own passes pick up the saved address,
    ''' credential and reader id.
    ''' </summary>
    Private Shared Sub PointAt(sync As cDatabaseSync, sAddress As String, sCredential As String)
        Dim settings = sync.GetSettings("")
        settings.ServerAddress = sAddress
        settings.Credential = sCredential
        settings.ReaderID = "1"
        Assert.True(sync.SaveSettings(""))
    End Sub

    ''' <summary>What the sync wrote to its lists pane.</summary>
    Private Shared Function ListsLog(sync As cDatabaseSync) As String
        Dim frm = sync.GetListsForm()
        If frm.Handle = IntPtr.Zero Then Return ""
        ' StopWriting counts its messages in this text.
        Return frm.Controls("txtLog").Text
    End Function

    <Fact>
    Public Sub OpeningAnOlderDatabaseRunsTheProgramsMigrations()
        Dim db = OpenDemoSync(False).GetDatabase("")
        ' Makes the database look older, with version rows for three tables and db_version 6. A
        ' new cDatabaseSync then migrates it.
        db.ExecuteNonQuery("INSERT INTO versions (table_name, version) VALUES ('badges', 'b'), ('users', 'u'), ('zones', 'z')")
        db.ExecuteNonQuery("UPDATE settings SET value='6' WHERE name='db_version'")

        Dim sMsg As String = ""
        Assert.True(New cDatabaseSync("1", New cMusterDashboardDatabase, New cClientSettings, False).Initialize(sMsg), sMsg)

        Dim dt = db.GetDataTableBySQL("SELECT table_name || '=' || version FROM versions ORDER BY table_name")
        ' After migration, badges and users have empty versions, zones keeps z, and db_version
        ' reads 12.
        Assert.Equal({"badges=", "users=", "zones=z"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
        Assert.Equal("12", CStr(db.ExecuteScalarQuery("SELECT value FROM settings WHERE name='db_version'")))
    End Sub

    <Fact>
    Public Sub SignInByNameAndPasswordOpensTheDashboardAndLogoutComesBack()
        Dim iPort = FreePort()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
        listener.Start()
        Dim lstBodies As New List(Of String)
        Dim serve As New Thread(Sub()
                                    While listener.IsListening
                                        Try
                                            ' Once the listener is closed in Finally, GetContext
                                            ' fails. The empty Catch lets the loop end through
                                            ' IsListening, and IsBackground keeps the thread from
                                            ' holding the process open.
                                            Dim ctx = listener.GetContext()
                                            Dim sBody = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                                            ' Only login_check bodies are kept, under a lock
                                            ' because the list is read on the test thread.
                                            If ctx.Request.Url.AbsolutePath = "/api/login_check" Then SyncLock lstBodies : lstBodies.Add(sBody) : End SyncLock
                                            Dim bOK = ctx.Request.Url.AbsolutePath = "/api/login_check" AndAlso sBody = "{""username"":""admin"",""password"":""admin""}"
                                            ' A success status whose body is not JSON.
                                            Dim bPage = sBody.Contains("""password"":""page""")
                                            ' Sync calls get 404: each pass ends without changes and raises SyncDone.
                                            ctx.Response.StatusCode = If(bOK OrElse bPage, 200, If(ctx.Request.Url.AbsolutePath = "/api/login_check", 401, 404))
                                            Dim b = Text.Encoding.UTF8.GetBytes(If(bOK, "{""login_id"": 1}", If(bPage, "<html></html>", "{}")))
                                            ctx.Response.OutputStream.Write(b, 0, b.Length)
                                            ctx.Response.Close()
                                        Catch
                                        End Try
                                    End While
                                End Sub) With {.IsBackground = True}
        serve.Start()
        Try
            Dim sync = OpenDemoSync()
            PointAt(sync, "http://127.0.0.1:" & iPort, "demo-credential")
            ' An empty FormLocations makes the dashboard open without a saved layout.
            UseWinFormsContext()
            AppSetting("FormLocations") = ""
            Dim frm As New frmLogin
            frm.Show()
            Pump()
            frm.Controls("txtUserName").Text = "admin"
            frm.Controls("txtPassword").Text = "wrong"
            CType(frm.Controls("btnLogin"), Button).PerformClick()
            ' A wrong password gets 401; the form reports Login Failed and stays open.
            Assert.True(Pump(Function() frm.Controls("lblLoginResult").Text.EndsWith(" Login Failed")))
            Assert.True(frm.Visible)
            ' Cleared so the next wait sees the second attempt's result, not the first's.
            frm.Controls("lblLoginResult").Text = ""
            frm.Controls("txtPassword").Text = "page"
            CType(frm.Controls("btnLogin"), Button).PerformClick()
            Assert.True(Pump(Function() frm.Controls("lblLoginResult").Text.EndsWith(" Login Failed")))
            Assert.True(frm.Visible)

            ' Signed in twice; the sync's log (its Trace output) from each sign-in to two passes after it, then Logout.
            Dim swTrace As New StringWriter
            Dim traceLog As New TextWriterTraceListener(swTrace)
            ' iStart marks where the current sign-in's trace text begins. iPasses counts SyncDone
            ' events and is incremented with Interlocked because the sync raises events on its own
            ' thread.
            Dim iStart = 0, iPasses = 0
            Dim loginSync = CType(GetField(frm, "m_RalvariaSync"), cDatabaseSync)
            AddHandler loginSync.SyncDone, Sub() Interlocked.Increment(iPasses)
            Dim lstLogs As New List(Of String)
            Trace.Listeners.Add(traceLog)
            ' The dashboard opens modally, so the answerer gets it. It forces a pass and waits
            ' until the count is more than one past iSeen, that is, two passes. It then stores the
            ' trace written since this sign-in and logs out through the File menu.
            Using New DialogAnswerer(Sub(f)
                                         If TypeOf f Is frmMusterDashboard Then
                                             Dim iSeen = iPasses
                                             loginSync.SyncNow()
                                             Pump(Function() iPasses > iSeen + 1)
                                             lstLogs.Add(swTrace.ToString().Substring(iStart))
                                             MenuItem(f, "mnuFile").DropDownItems("LogoutToolStripMenuItem").PerformClick()
                                         End If
                                     End Sub)
                ' Two rounds, so the second sign-in runs after a dashboard has been closed by
                ' Logout. Each round waits for its stored log and for the login form to be visible
                ' again, then checks that both fields were emptied.
                For i = 1 To 2
                    frm.Controls("txtUserName").Text = "admin"
                    frm.Controls("txtPassword").Text = "admin"
                    iStart = swTrace.ToString().Length
                    CType(frm.Controls("btnLogin"), Button).PerformClick()
                    Assert.True(Pump(Function() lstLogs.Count = i AndAlso frm.Visible))
                    Assert.Equal("", frm.Controls("txtUserName").Text)
                    Assert.Equal("", frm.Controls("txtPassword").Text)
                Next
            End Using
            StopWriting(sync)
            StopWriting(loginSync)
            Trace.Listeners.Remove(traceLog)
            ' Four bodies were posted (wrong, page, admin, admin); Take(3) compares the first
            ' three in order.
            Assert.Equal({"{""username"":""admin"",""password"":""wrong""}", "{""username"":""admin"",""password"":""page""}", "{""username"":""admin"",""password"":""admin""}"}, lstBodies.Take(3))
            ' The dashboard closed at Logout no longer handles the sync's events.
            Assert.DoesNotContain("An event handler failed", lstLogs(1))
            frm.Close()
        Finally
            listener.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SyncSetupLeftWithoutCredentialClosesTheProgramWithItsMessage()
        OpenDemoSync()
        UseWinFormsContext()
        Dim frm As New frmLogin
        frm.Show()
        Pump()
        Dim lstSeen As New List(Of String)
        Using New DialogAnswerer(Sub(f)
                                     ' Message boxes are read through MessageText, and Sync Setup
                                     ' by its title.
                                     lstSeen.Add(If(f.Text = "Sync Setup", f.Text, MessageText(f)))
                                     If f.Text = "Sync Setup" Then
                                         ' Address and reader id are filled in, while the
                                         ' credential is left empty.
                                         f.Controls("txtServerAddress").Text = "http://127.0.0.1:1"
                                         f.Controls("txtReaderID").Text = "1"
                                         CType(f.Controls("btnOK"), Button).PerformClick()
                                     Else
                                         f.Close()
                                     End If
                                 End Sub)
            CType(frm.Controls("btnSettings"), Button).PerformClick()
        End Using
        ' The login form's sync now has an address, so it is stopped before the next test replaces
        ' the file.
        StopWriting(CType(GetField(frm, "m_RalvariaSync"), cDatabaseSync))
        Assert.Equal("Sync Setup", lstSeen(0))
        Assert.Contains("Maps Client is not connected to a server.  Exiting Application", lstSeen(1))
        ' Either state is accepted once the program exits through the message.
        Assert.True(frm.IsDisposed OrElse Not frm.Visible)
    End Sub

    <Fact>
    Public Sub DashboardReadsTheSignedInUsersPermittedMapViews()
        Dim sync = OpenDemoSync()
        ' Login 2 is permitted only Main Site, while login 1 below gets both views.
        Dim dash = OpenDashboard(sync, 2)
        Dim menu = MenuItem(dash, "MapViewToolStripMenuItem")
        Assert.Equal({"Main Site"}, menu.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        dash.Close()

        dash = OpenDashboard(sync, 1)
        menu = MenuItem(dash, "MapViewToolStripMenuItem")
        Assert.Equal({"Main Site", "Building B"}, menu.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        dash.Close()
    End Sub

    ''' <summary>
    ''' Takes the server address away and waits for the pass that sees it gone, so no pass of this
    ''' sync still touches the database file when the next test replaces it (a disk I/O error there).
    ''' </summary>
    Private Shared Sub StopWriting(sync As cDatabaseSync)
        ' Counts the message lines already logged, clears the address and forces a pass. A count
        ' above the old one means a pass ran without an address, and Pump's condition form waits
        ' up to 15 seconds for it.
        Dim iSeen = Text.RegularExpressions.Regex.Matches(ListsLog(sync), "No server address set").Count
        sync.GetSettings("").ServerAddress = ""
        sync.SyncNow()
        Pump(Function() Text.RegularExpressions.Regex.Matches(ListsLog(sync), "No server address set").Count > iSeen)
    End Sub

    Private Shared Function StartServer(iPort As Integer, sDbFile As String) As Process
        ' Finds the server build four folders up from the test assembly and runs it under mono
        ' with the port and database file. The fixed 1.5 s sleep gives it time to start before a
        ' sync is pointed at it.
        Dim sExe = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(DialogAnswerer).Assembly.Location), "..", "..", "..", "..", "stubs", "SyncServer", "bin", "Debug", "net48", "SyncServer.exe"))
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & sExe & """ --port " & iPort & " --db """ & sDbFile & """") With {.UseShellExecute = False})
        Thread.Sleep(1500)
        Return p
    End Function

    <Fact>
    Public Sub SyncBringsTheServersTablesAndSynchronizeNowPicksUpAChange()
        Dim iPort = FreePort()
        ' A file name per port keeps each run's server database apart.
        Dim sServerDb = Path.Combine(Path.GetTempPath(), "muster-test-server-" & iPort & ".db")
        Dim server = StartServer(iPort, sServerDb)
        Dim sync As cDatabaseSync = Nothing
        Try
            ' Started without demo rows, so the 8 users counted below can only have come from the
            ' server.
            sync = OpenDemoSync(False)
            ' The address is given here as host and port only.
            PointAt(sync, "127.0.0.1:" & iPort, "demo-credential")
            Dim db = sync.GetDatabase("")
            Assert.True(Pump(Function() CInt(db.ExecuteScalarQuery("SELECT COUNT(*) FROM users")) = 8))
            Assert.True(Pump(Function() ListsLog(sync).Contains("map_view_objects")))

            Dim dash = OpenDashboard(sync, 1)
            ' Renames zone 6 directly in the server's file. Synchronize Now must bring it over,
            ' and Pump allows 15 s despite the 3000.
            Using conn As New SqliteConnection("Data Source=" & sServerDb & ";Version=3"), cmd = conn.CreateCommand()
                conn.Open()
                cmd.CommandText = "UPDATE zones SET name='Yard' WHERE id=6"
                cmd.ExecuteNonQuery()
            End Using
            MenuItem(dash, "SynchronizeNowToolStripMenuItem").PerformClick()
            Assert.True(Pump(Function() CStr(db.ExecuteScalarQuery("SELECT name FROM zones WHERE id=6")) = "Yard", 3000))
            dash.Close()
        Finally
            ' The sync is stopped before the server is killed, including when an assertion fails.
            If sync IsNot Nothing Then StopWriting(sync)
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AWrongCredentialIsRefusedAndNothingIsSynced()
        Dim iPort = FreePort()
        Dim server = StartServer(iPort, Path.Combine(Path.GetTempPath(), "muster-test-server-" & iPort & ".db"))
        Try
            Dim sync = OpenDemoSync(False)
            PointAt(sync, "http://127.0.0.1:" & iPort, "not-the-credential")
            ' The wrong credential is logged as refused, and the users table stays at 0.
            Assert.True(Pump(Function() ListsLog(sync).Contains("refused")))
            Assert.Equal(0, CInt(sync.GetDatabase("").ExecuteScalarQuery("SELECT COUNT(*) FROM users")))
            StopWriting(sync)
        Finally
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ChangingSyncSetupInTheDashboardReloadsIt()
        Dim sync = OpenDemoSync()
        Dim dash = OpenDashboard(sync, 1)
        Dim first = dash.g_lstMapsViewForms(0)
        ShowDataView(dash, first)
        ' The answerer changes the credential and sets the reader id to 7, then presses OK.
        Using New DialogAnswerer(Sub(f)
                                     If f.Text = "Sync Setup" Then
                                         f.Controls("txtCredential").Text = "demo-credential"
                                         f.Controls("txtReaderID").Text = "7"
                                         CType(f.Controls("btnOK"), Button).PerformClick()
                                     End If
                                 End Sub)
            MenuItem(dash, "mnuFile").DropDownItems("mnuSettings").PerformClick()
        End Using
        ' The new settings were saved, and the dashboard rebuilt its layout: a new map view form
        ' replaces the first.
        Assert.Equal("7", sync.GetSettings("").ReaderID)
        Assert.Equal(1, dash.g_lstMapsViewForms.Count)
        Assert.NotSame(first, dash.g_lstMapsViewForms(0))
        ' The saved layout, data view included, is built again.
        Assert.Equal(1, dash.g_lstDataViewForms.Count)
        dash.Close()
    End Sub
End Class
