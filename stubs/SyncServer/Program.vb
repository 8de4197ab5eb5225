' Stand-in for the sync server: a console program (HttpListener on 127.0.0.1) over its own SQLite
' file, created from seed.sql when missing. It serves the tables to the sync client
' (Ralvaria.DatabaseSyncClient), checks logins and takes queued requests. The file is opened anew
' for every request, so changes made with the sqlite3 tool show at the client's next pass.
'   SyncServer.exe [--port 8750] [--db server.db] [--credential demo-credential] [--reader-id 1] [--verbose]
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module SyncServerProgram
    Private m_sDbFile As String = "server.db"
    Private m_sCredential As String = "demo-credential"
    Private m_sReaderID As String = "1"
    Private m_bVerbose As Boolean = False

    ''' <summary>Columns the server keeps to itself.</summary>
    Private ReadOnly m_setSecret As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"username", "password"}

    Function Main(args As String()) As Integer
        Dim iPort = 8750
        Try
            For i = 0 To args.Length - 1
                Dim sArg = args(i)
                Dim sValue As String = Nothing
                If sArg.Contains("=") Then
                    sValue = sArg.Substring(sArg.IndexOf("="c) + 1)
                    sArg = sArg.Substring(0, sArg.IndexOf("="c))
                ElseIf sArg <> "--verbose" AndAlso i + 1 < args.Length Then
                    i += 1
                    sValue = args(i)
                End If
                Select Case sArg
                    Case "--port" : iPort = Integer.Parse(sValue)
                    Case "--db" : m_sDbFile = sValue
                    Case "--credential" : m_sCredential = sValue
                    Case "--reader-id" : m_sReaderID = sValue
                    Case "--verbose" : m_bVerbose = True
                    Case Else : Throw New ArgumentException("unknown option " & sArg)
                End Select
            Next
        Catch ex As Exception
            Console.Error.WriteLine("SyncServer: " & ex.Message)
            Console.Error.WriteLine("usage: SyncServer.exe [--port 8750] [--db server.db] [--credential demo-credential] [--reader-id 1] [--verbose]")
            Return 2
        End Try
        m_sDbFile = Path.GetFullPath(m_sDbFile)
        If Not File.Exists(m_sDbFile) Then CreateDatabase()

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & iPort & "/")
        listener.Start()
        Console.WriteLine("Sync server on http://127.0.0.1:" & iPort & "/api/  database " & m_sDbFile &
                          "  credential '" & m_sCredential & "'  reader ID '" & m_sReaderID & "'")
        Do
            Dim ctx = listener.GetContext()
            Try
                Handle(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(Now.ToString("HH:mm:ss") & " " & ctx.Request.Url.AbsolutePath & " failed: " & ex.Message)
                Try
                    Reply(ctx, 500, New JObject From {{"error", ex.Message}})
                Catch
                End Try
            End Try
        Loop
    End Function

    Private Sub CreateDatabase()
        Dim sSeed = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.sql")
        If Not File.Exists(sSeed) Then sSeed = "seed.sql"
        Dim sTemp = m_sDbFile & ".tmp"
        If File.Exists(sTemp) Then File.Delete(sTemp)
        Using conn = Open(sTemp), tr = conn.BeginTransaction(), cmd As New SqliteCommand(File.ReadAllText(sSeed), conn, tr)
            cmd.ExecuteNonQuery()
            tr.Commit()
        End Using
        File.Move(sTemp, m_sDbFile)
        Console.WriteLine("Created " & m_sDbFile & " from " & sSeed)
    End Sub

    Private Function Open(Optional sFile As String = Nothing) As SqliteConnection
        Dim conn As New SqliteConnection("Data Source=" & If(sFile, m_sDbFile) & ";Version=3")
        conn.Open()
        Using cmd As New SqliteCommand("PRAGMA busy_timeout=10000", conn)
            cmd.ExecuteNonQuery()
        End Using
        Return conn
    End Function

    Private Sub Handle(ctx As HttpListenerContext)
        Dim req = ctx.Request
        Dim sPath = req.Url.AbsolutePath.TrimEnd("/"c)
        Dim sBody = ""
        If req.HasEntityBody Then
            Using r As New StreamReader(req.InputStream, Encoding.UTF8)
                sBody = r.ReadToEnd()
            End Using
        End If
        Dim iStatus As Integer
        Dim oReply As JObject = Nothing
        Dim m = Regex.Match(sPath, "^/api/sync/([A-Za-z_][A-Za-z0-9_]*)$")
        If req.HttpMethod = "POST" AndAlso sPath = "/api/login_check" Then
            iStatus = LoginCheck(sBody, oReply)
        ElseIf req.Headers("X-Credential") <> m_sCredential OrElse req.Headers("X-Reader-ID") <> m_sReaderID Then
            iStatus = 401
            oReply = New JObject From {{"error", "credential or reader ID refused"}}
        ElseIf req.HttpMethod = "GET" AndAlso m.Success Then
            iStatus = SyncTable(m.Groups(1).Value, oReply)
        ElseIf req.HttpMethod = "POST" AndAlso sPath = "/api/requests" Then
            iStatus = TakeRequest(sBody, oReply)
        Else
            iStatus = 404
            oReply = New JObject From {{"error", "no such call"}}
        End If
        If m_bVerbose OrElse iStatus <> 200 OrElse req.HttpMethod <> "GET" Then
            Console.WriteLine(Now.ToString("HH:mm:ss") & " " & req.HttpMethod & " " & sPath & " -> " & iStatus &
                              If(iStatus <> 200 AndAlso oReply("error") IsNot Nothing, " (" & CStr(oReply("error")) & ")", ""))
        End If
        Reply(ctx, iStatus, oReply)
    End Sub

    Private Sub Reply(ctx As HttpListenerContext, iStatus As Integer, oReply As JObject)
        Dim b = Encoding.UTF8.GetBytes(oReply.ToString(Formatting.None))
        ctx.Response.StatusCode = iStatus
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>{"version": hash of the rows, "rows": [{column: value}]}; BLOBs base64, secret columns left out.</summary>
    Private Function SyncTable(sTable As String, ByRef oReply As JObject) As Integer
        Using conn = Open()
            Using cmd As New SqliteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name=@t AND name NOT LIKE 'sqlite%'", conn)
                cmd.Parameters.AddWithValue("@t", sTable)
                If CLng(cmd.ExecuteScalar()) = 0 Then
                    oReply = New JObject From {{"error", "no table " & sTable}}
                    Return 404
                End If
            End Using
            Dim rows As New JArray()
            Using cmd As New SqliteCommand("SELECT * FROM [" & sTable & "] ORDER BY id", conn), rdr = cmd.ExecuteReader()
                While rdr.Read()
                    Dim row As New JObject()
                    For i = 0 To rdr.FieldCount - 1
                        If m_setSecret.Contains(rdr.GetName(i)) Then Continue For
                        Dim o = rdr.GetValue(i)
                        If IsDBNull(o) Then
                            row(rdr.GetName(i)) = JValue.CreateNull()
                        ElseIf TypeOf o Is Byte() Then
                            row(rdr.GetName(i)) = Convert.ToBase64String(CType(o, Byte()))
                        Else
                            row(rdr.GetName(i)) = New JValue(o)
                        End If
                    Next
                    rows.Add(row)
                End While
            End Using
            Dim sRows = rows.ToString(Formatting.None)
            Using sha As SHA1 = SHA1.Create()
                Dim sVersion = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(sRows))).Replace("-", "").ToLowerInvariant()
                oReply = New JObject From {{"version", sVersion}, {"rows", rows}}
            End Using
            Return 200
        End Using
    End Function

    ''' <summary>{"username","password"} -> {"login_id": N}, or 401.</summary>
    Private Function LoginCheck(sBody As String, ByRef oReply As JObject) As Integer
        Dim jo As JObject = Nothing
        Try
            jo = JObject.Parse(sBody)
        Catch ex As Exception
            oReply = New JObject From {{"error", "body is not JSON"}}
            Return 400
        End Try
        Using conn = Open(), cmd As New SqliteCommand("SELECT id FROM logins WHERE username=@u AND password=@p", conn)
            cmd.Parameters.AddWithValue("@u", If(CStr(jo("username")), ""))
            cmd.Parameters.AddWithValue("@p", If(CStr(jo("password")), ""))
            Dim o = cmd.ExecuteScalar()
            If o Is Nothing OrElse IsDBNull(o) Then
                oReply = New JObject From {{"error", "unknown user name or wrong password"}}
                Return 401
            End If
            oReply = New JObject From {{"login_id", CLng(o)}}
            Return 200
        End Using
    End Function

    ''' <summary>A queued request {"request_type", "payload", "created_at"}; finish_muster deletes the site's muster_activities.</summary>
    Private Function TakeRequest(sBody As String, ByRef oReply As JObject) As Integer
        Dim jo As JObject
        Dim payload As JObject
        Try
            jo = JObject.Parse(sBody)
            Dim tok = jo("payload")
            payload = If(tok Is Nothing OrElse tok.Type = JTokenType.Null, New JObject(),
                         If(tok.Type = JTokenType.String, JObject.Parse(CStr(tok)), CType(tok, JObject)))
        Catch ex As Exception
            oReply = New JObject From {{"error", "body is not a request: " & ex.Message}}
            Return 400
        End Try
        Select Case CStr(jo("request_type"))
            Case "finish_muster"
                Dim iSite = If(payload("muster_site_id") Is Nothing, 0, CInt(payload("muster_site_id")))
                Using conn = Open(), cmd As New SqliteCommand("DELETE FROM muster_activities WHERE muster_site_id=@s", conn)
                    cmd.Parameters.AddWithValue("@s", iSite)
                    Dim n = cmd.ExecuteNonQuery()
                    Console.WriteLine(Now.ToString("HH:mm:ss") & " finish_muster: site " & iSite & ", " & n & " muster activities deleted")
                    oReply = New JObject From {{"ok", True}, {"deleted", n}}
                End Using
                Return 200
            Case Else
                oReply = New JObject From {{"error", "unknown request_type " & CStr(jo("request_type"))}}
                Return 400
        End Select
    End Function
End Module
