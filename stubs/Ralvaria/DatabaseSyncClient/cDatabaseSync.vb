' Stand-in for the maker's database sync client library (Ralvaria.DatabaseSyncClient): opens the
' local database and keeps it in step with the sync server (see stubs/SyncServer) from a
' background thread.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Ralvaria.Utilities

Namespace Ralvaria.DatabaseSyncClient

    ''' <summary>
    ''' One pass (every SYNC_INTERVAL_MS, or at once after SyncNow): post the queued requests, then
    ''' fetch every enabled server table and merge the ones whose version changed. Events are raised
    ''' from the sync thread.
    ''' </summary>
    Public Class cDatabaseSync
        Public Const SYNC_INTERVAL_MS As Integer = 5000
        Public Const HEADER_CREDENTIAL As String = "X-Credential"
        Public Const HEADER_READER_ID As String = "X-Reader-ID"

        Public Event WebsocketConnected()
        Public Event WebsocketDisconnected()
        Public Event QueueThreadUpdated(iSize As Integer)
        Public Event ListUpdated(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstUpdated As List(Of Integer), lstRemoved As List(Of Integer))
        Public Event SyncDone()

        Private ReadOnly m_sVersion As String
        Private ReadOnly m_syncDB As cSyncDB
        Private ReadOnly m_settings As cSettings
        Private ReadOnly m_lock As New Object
        Private ReadOnly m_evtWake As New AutoResetEvent(False)
        Private m_bOpen As Boolean = False
        Private m_thread As Thread = Nothing
        Private m_iState As Integer = -1          ' -1 not announced yet, 0 disconnected, 1 connected
        Private m_iGeneration As Integer = 0      ' bumped by Initialize and OpenSettings
        Private m_setReported As New HashSet(Of String)
        Private m_frmLists As frmUpdateLists = Nothing
        Private ReadOnly m_lstEarlyLog As New List(Of String)
        Private m_serverSync As cServerSync = Nothing

        ''' <summary>bReserved is accepted for the callers and not used.</summary>
        Public Sub New(sVersion As String, db As cSyncDB, settings As cSettings, bReserved As Boolean)
            m_sVersion = sVersion
            m_syncDB = db
            m_settings = settings
        End Sub

        Friend ReadOnly Property Settings As cSettings
            Get
                Return m_settings
            End Get
        End Property

        ''' <summary>
        ''' Opens the database, loads the settings and starts the sync thread. Later calls return True
        ''' and only make the next pass announce the connection state again.
        ''' </summary>
        Public Function Initialize(ByRef sMsg As String, Optional dbType As DB_TYPES = DB_TYPES.SQLite) As Boolean
            SyncLock m_lock
                m_iGeneration += 1
                m_iState = -1
                If m_bOpen Then Return True
                If m_syncDB Is Nothing OrElse m_settings Is Nothing Then
                    sMsg = "No database or settings object was given."
                    Return False
                End If
                If Not m_syncDB.Open(dbType, sMsg) Then
                    Log(sMsg, LOG_LEVEL.ERROR_MSG)
                    Return False
                End If
                m_settings.Load(m_syncDB)
                m_bOpen = True
                Log("Database " & m_syncDB.DatabaseFile & " opened.", LOG_LEVEL.INFO_MSG)
                m_thread = New Thread(AddressOf ThreadMain) With {.IsBackground = True, .Name = "DatabaseSync"}
                m_thread.Start()
            End SyncLock
            Return True
        End Function

        Public Function GetDatabase(ByRef sMsg As String) As cDb
            If Not m_bOpen Then sMsg = "The database is not open; call Initialize first."
            Return If(m_bOpen, m_syncDB.Database, Nothing)
        End Function

        Public Function GetSettings(ByRef sMsg As String) As cSettings
            If m_settings Is Nothing Then sMsg = "No settings object was given."
            Return m_settings
        End Function

        ''' <summary>Nothing until a server address is set.</summary>
        Public Function GetServerSync() As cServerSync
            If m_settings Is Nothing OrElse String.IsNullOrWhiteSpace(m_settings.ServerAddress) Then Return Nothing
            SyncLock m_lock
                If m_serverSync Is Nothing Then m_serverSync = New cServerSync(Me)
                Return m_serverSync
            End SyncLock
        End Function

        ''' <summary>Stores the current settings in the local database and starts a pass.</summary>
        Public Function SaveSettings(ByRef sMsg As String) As Boolean
            If Not m_bOpen AndAlso Not Initialize(sMsg) Then Return False
            If Not m_settings.Save(m_syncDB, sMsg) Then Return False
            SyncLock m_lock
                m_iGeneration += 1
                m_iState = -1
                m_setReported = New HashSet(Of String)
            End SyncLock
            SyncNow()
            Return True
        End Function

        ''' <summary>The modal "Sync Setup" dialog: server address, credential and reader ID.</summary>
        Public Sub OpenSettings(ByRef bChanged As Boolean)
            Dim sMsg = ""
            Using frm As New Form With {.Text = "Sync Setup", .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False,
                                        .MinimizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen,
                                        .ClientSize = New Size(420, 150)}
                Dim lstBoxes As New List(Of TextBox)
                Dim aLabels = {"Server address:", "Credential:", "Reader ID:"}
                Dim aNames = {"txtServerAddress", "txtCredential", "txtReaderID"}
                Dim aValues = {m_settings.ServerAddress, m_settings.Credential, m_settings.ReaderID}
                For i = 0 To 2
                    frm.Controls.Add(New Label With {.Text = aLabels(i), .Left = 10, .Top = 15 + i * 32, .Width = 110})
                    Dim txt As New TextBox With {.Name = aNames(i), .Left = 125, .Top = 12 + i * 32, .Width = 280, .Text = If(aValues(i), "")}
                    frm.Controls.Add(txt)
                    lstBoxes.Add(txt)
                Next
                Dim btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Left = 240, .Top = 112, .DialogResult = DialogResult.OK}
                Dim btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .Left = 330, .Top = 112, .DialogResult = DialogResult.Cancel}
                frm.Controls.AddRange({btnOK, btnCancel})
                frm.AcceptButton = btnOK
                frm.CancelButton = btnCancel
                If frm.ShowDialog() <> DialogResult.OK Then Return
                Dim aNew = lstBoxes.Select(Function(t) t.Text.Trim()).ToArray()
                For i = 0 To 2
                    If aNew(i) <> If(aValues(i), "") Then bChanged = True
                Next
                m_settings.ServerAddress = aNew(0)
                m_settings.Credential = aNew(1)
                m_settings.ReaderID = aNew(2)
            End Using
            If SaveSettings(sMsg) Then
                Log("Sync settings saved; server " & m_settings.ServerAddress & ".", LOG_LEVEL.INFO_MSG)
            Else
                Log("Sync settings not saved: " & sMsg, LOG_LEVEL.ERROR_MSG)
            End If
        End Sub

        Public Sub SyncNow()
            m_evtWake.Set()
        End Sub

        ''' <summary>The one log window of this client.</summary>
        Public Function GetListsForm() As frmUpdateLists
            SyncLock m_lock
                If m_frmLists Is Nothing OrElse m_frmLists.IsDisposed Then
                    m_frmLists = New frmUpdateLists()
                    For Each s In m_lstEarlyLog
                        m_frmLists.AppendLine(s)
                    Next
                    m_lstEarlyLog.Clear()
                End If
                Return m_frmLists
            End SyncLock
        End Function

        ''' <summary>Queues a request in activity_queue; the sync thread posts it to the server.</summary>
        Public Function EnqueueRequest(db As cDb, request As cBaseRequest, o1 As Object, o2 As Object, ByRef sResult As String, sTimestamp As String) As Boolean
            If db Is Nothing Then db = m_syncDB.Database
            If db Is Nothing OrElse request Is Nothing Then
                sResult = "No database or request."
                Return False
            End If
            Dim sErr = ""
            Dim p As New List(Of DbParameter) From {db.NewDbParameter("@t", DbType.String, request.request_type),
                db.NewDbParameter("@p", DbType.String, request.payload), db.NewDbParameter("@c", DbType.String, If(sTimestamp, cDb.UtcNowForDBInsert))}
            db.ExecuteNonQuery("INSERT INTO activity_queue (request_type, payload, created_at) VALUES (@t, @p, @c)", "", Nothing, Nothing, sErr, p)
            If sErr <> "" Then
                sResult = sErr
                Log("Could not queue " & request.request_type & ": " & sErr, LOG_LEVEL.ERROR_MSG)
                Return False
            End If
            sResult = ""
            Log("Queued request " & request.request_type & " " & request.payload, LOG_LEVEL.INFO_MSG)
            SyncNow()
            Return True
        End Function

        Friend Sub ForgetVersions()
            If m_bOpen Then m_syncDB.Database.ExecuteNonQuery("UPDATE versions SET version = ''")
        End Sub

        Private Sub Log(sMsg As String, eLevel As LOG_LEVEL)
            Trace.WriteLine("DatabaseSync: " & sMsg)
            SyncLock m_lock
                If m_frmLists Is Nothing Then
                    If m_lstEarlyLog.Count > 500 Then m_lstEarlyLog.RemoveAt(0)
                    Dim sPrefix = If(eLevel = LOG_LEVEL.ERROR_MSG, "ERROR: ", If(eLevel = LOG_LEVEL.WARNING_MSG, "WARNING: ", ""))
                    m_lstEarlyLog.Add(DateTime.Now.ToString("HH:mm:ss") & " " & sPrefix & sMsg)
                    Return
                End If
            End SyncLock
            m_frmLists.WriteMessage(sMsg, eLevel)
        End Sub

        ''' <summary>
        ''' Calls each handler of an event on its own: a failing handler (e.g. of a window that was
        ''' closed) is logged and stops neither the others nor the thread.
        ''' </summary>
        Private Sub Raise(evt As [Delegate], ParamArray args As Object())
            If evt Is Nothing Then Return
            For Each d In evt.GetInvocationList()
                Try
                    d.DynamicInvoke(args)
                Catch ex As Exception
                    Log("An event handler failed: " & If(ex.InnerException, ex).Message, LOG_LEVEL.ERROR_MSG)
                End Try
            Next
        End Sub

        Private Sub ThreadMain()
            Do
                Dim setReported As New HashSet(Of String)
                Try
                    RunPass(setReported)
                Catch ex As Exception
                    ReportError("Sync pass failed: " & ex.Message, setReported)
                End Try
                m_setReported = setReported
                m_evtWake.WaitOne(SYNC_INTERVAL_MS)
            Loop
        End Sub

        ''' <summary>Logs an error once while it keeps happening pass after pass.</summary>
        Private Sub ReportError(sMsg As String, setThisPass As HashSet(Of String))
            setThisPass.Add(sMsg)
            If Not m_setReported.Contains(sMsg) Then Log(sMsg, LOG_LEVEL.ERROR_MSG)
        End Sub

        Private Sub SetConnected(bConnected As Boolean, iGeneration As Integer, sDetail As String)
            Dim iNew = If(bConnected, 1, 0)
            Dim bRaise As Boolean
            SyncLock m_lock
                bRaise = m_iState <> iNew
                ' Initialize/OpenSettings during this pass: announce again at the next one.
                m_iState = If(iGeneration = m_iGeneration, iNew, -1)
            End SyncLock
            If Not bRaise Then Return
            If bConnected Then
                Log("Connected to " & sDetail, LOG_LEVEL.INFO_MSG)
                Raise(WebsocketConnectedEvent)
            Else
                Raise(WebsocketDisconnectedEvent)
            End If
        End Sub

        Private Sub RunPass(setReported As HashSet(Of String))
            Dim iGeneration = m_iGeneration
            Dim ss = GetServerSync()
            If ss Is Nothing Then
                ReportError("No server address set; open Sync Setup.", setReported)
                SetConnected(False, iGeneration, "")
                Return
            End If
            Dim sBase = ss.BuildBaseURL()
            Try
                PostQueue(sBase, setReported)
                For Each t In m_syncDB.EnabledTables().Where(Function(x) x.IsServerTable)
                    Try
                        PullTable(sBase, t)
                    Catch ex As Exception When Not IsFatal(ex)
                        ReportError("Table " & t.TableName & ": " & Describe(ex), setReported)
                    End Try
                Next
            Catch ex As WebException
                ReportError(Describe(ex) & " (" & sBase & ")", setReported)
                SetConnected(False, iGeneration, "")
                Return
            End Try
            SetConnected(True, iGeneration, sBase)
            Raise(SyncDoneEvent)
        End Sub

        ''' <summary>Unreachable server or refused credential: the pass stops.</summary>
        Private Shared Function IsFatal(ex As Exception) As Boolean
            Dim wex = TryCast(ex, WebException)
            If wex Is Nothing Then Return False
            Dim resp = TryCast(wex.Response, HttpWebResponse)
            Return resp Is Nothing OrElse resp.StatusCode = HttpStatusCode.Unauthorized OrElse resp.StatusCode = HttpStatusCode.Forbidden
        End Function

        Private Shared Function Describe(ex As Exception) As String
            Dim wex = TryCast(ex, WebException)
            If wex Is Nothing Then Return ex.Message
            Dim resp = TryCast(wex.Response, HttpWebResponse)
            If resp Is Nothing Then Return "Server unreachable: " & wex.Message
            If resp.StatusCode = HttpStatusCode.Unauthorized Then Return "Server answered 401: credential or reader ID refused"
            Return "Server answered " & CInt(resp.StatusCode) & " " & resp.StatusDescription
        End Function

        Private Function Http(sMethod As String, sUrl As String, sBody As String) As String
            Dim req = CType(WebRequest.Create(sUrl), HttpWebRequest)
            req.Method = sMethod
            req.Proxy = Nothing
            req.Timeout = 15000
            req.ReadWriteTimeout = 60000
            req.Headers(HEADER_CREDENTIAL) = If(m_settings.Credential, "")
            req.Headers(HEADER_READER_ID) = If(m_settings.ReaderID, "")
            req.UserAgent = "Ralvaria.DatabaseSyncClient/" & m_sVersion
            If sBody IsNot Nothing Then
                Dim b = Encoding.UTF8.GetBytes(sBody)
                req.ContentType = "application/json"
                req.ContentLength = b.Length
                Using s = req.GetRequestStream()
                    s.Write(b, 0, b.Length)
                End Using
            End If
            Using resp = req.GetResponse(), r As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                Return r.ReadToEnd()
            End Using
        End Function

        Private Shared Function ParseJson(s As String) As JToken
            Using r As New JsonTextReader(New StringReader(s)) With {.DateParseHandling = DateParseHandling.None}
                Return JToken.ReadFrom(r)
            End Using
        End Function

        ''' <summary>Posts activity_queue rows oldest first; each one the server took (or rejected for good) is deleted.</summary>
        Private Sub PostQueue(sBase As String, setReported As HashSet(Of String))
            Dim db = m_syncDB.Database
            Dim dt = db.GetDataTableBySQL("SELECT id, request_type, payload, created_at FROM activity_queue ORDER BY id")
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
            For Each dr As DataRow In dt.Rows
                Dim sType = NullToString(dr("request_type"))
                Dim oPayload As JToken
                Try
                    oPayload = ParseJson(NullToString(dr("payload"), "{}"))
                Catch ex As Exception
                    oPayload = New JValue(NullToString(dr("payload")))
                End Try
                Dim body As New JObject From {{"request_type", sType}, {"payload", oPayload}, {"created_at", NullToString(dr("created_at"))}}
                Try
                    Http("POST", sBase & "requests", body.ToString(Formatting.None))
                    Log("Sent request " & sType & ".", LOG_LEVEL.INFO_MSG)
                Catch ex As WebException When Not IsFatal(ex)
                    ReportError("Request " & sType & " dropped: " & Describe(ex), setReported)
                End Try
                db.ExecuteNonQuery("DELETE FROM activity_queue WHERE id=@id", "", Nothing, Nothing, "",
                                   New List(Of DbParameter) From {db.NewDbParameter("@id", DbType.Int64, dr("id"))})
            Next
            Dim iLeft = NullToInteger(db.ExecuteScalarQuery("SELECT COUNT(*) FROM activity_queue"))
            Raise(QueueThreadUpdatedEvent, iLeft)
        End Sub

        Private Sub PullTable(sBase As String, t As cSyncTable)
            Dim db = m_syncDB.Database
            Dim jo = CType(ParseJson(Http("GET", sBase & "sync/" & t.TableName, Nothing)), JObject)
            Dim sVersion = NullToString(CType(jo("version"), JValue)?.Value)
            Dim p As New List(Of DbParameter) From {db.NewDbParameter("@t", DbType.String, t.TableName)}
            Dim sLocal = NullToString(db.ExecuteScalarQuery("SELECT version FROM versions WHERE table_name=@t", p, "", Nothing, Nothing, ""))
            If sVersion <> "" AndAlso sVersion = sLocal Then Return
            Dim rows = If(TryCast(jo("rows"), JArray), New JArray())
            Dim lstIns As New List(Of Integer), lstUpd As New List(Of Integer), lstRem As New List(Of Integer)
            MergeRows(t.TableName, rows, sVersion, lstIns, lstUpd, lstRem)
            If lstIns.Count + lstUpd.Count + lstRem.Count = 0 Then Return
            Log(t.TableName & ": " & rows.Count & " rows (" & lstIns.Count & " new, " & lstUpd.Count & " changed, " & lstRem.Count & " removed)", LOG_LEVEL.INFO_MSG)
            Raise(ListUpdatedEvent, t.TableName, rows.Count, lstIns, lstUpd, lstRem)
        End Sub

        ''' <summary>Diffs the server rows by id against the local table (its own columns only) and stores the version, in one transaction.</summary>
        Private Sub MergeRows(sTable As String, rows As JArray, sVersion As String, lstIns As List(Of Integer), lstUpd As List(Of Integer), lstRem As List(Of Integer))
            Dim db = m_syncDB.Database
            Dim sErr = ""
            Dim dtCols = db.GetDataTableBySQL("PRAGMA table_info(" & sTable & ")", Nothing, Nothing, sErr)
            If dtCols Is Nothing Then Throw New Exception(sErr)
            Dim lstCols = dtCols.Rows.Cast(Of DataRow).Select(Function(r) NullToString(r("name"))).ToList()
            Dim setBlob = New HashSet(Of String)(dtCols.Rows.Cast(Of DataRow).Where(Function(r) NullToString(r("type")).ToUpperInvariant() = "BLOB").Select(Function(r) NullToString(r("name"))))
            Dim dtLocal = db.GetDataTableBySQL("SELECT * FROM " & sTable, Nothing, Nothing, sErr)
            If dtLocal Is Nothing Then Throw New Exception(sErr)
            Dim dictLocal As New Dictionary(Of Long, DataRow)
            For Each dr As DataRow In dtLocal.Rows
                dictLocal(CLng(dr("id"))) = dr
            Next
            Dim setSeen As New HashSet(Of Long)
            Dim sColList = String.Join(", ", lstCols.Select(Function(c) "[" & c & "]"))
            Dim sParList = String.Join(", ", lstCols.Select(Function(c, i) "@p" & i))
            Dim sSetList = String.Join(", ", lstCols.Select(Function(c, i) "[" & c & "]=@p" & i))
            Using conn = db.OpenConnection(), tr = conn.BeginTransaction()
                For Each jr In rows.OfType(Of JObject)()
                    Dim lID = CLng(FromJson(jr("id"), False))
                    If Not setSeen.Add(lID) Then Continue For
                    Dim aValues = lstCols.Select(Function(c) FromJson(jr(c), setBlob.Contains(c))).ToArray()
                    Dim sSQL As String = Nothing
                    Dim drLocal As DataRow = Nothing
                    If Not dictLocal.TryGetValue(lID, drLocal) Then
                        sSQL = "INSERT INTO " & sTable & " (" & sColList & ") VALUES (" & sParList & ")"
                        lstIns.Add(CInt(lID))
                    ElseIf Enumerable.Range(0, lstCols.Count).Any(Function(i) Norm(drLocal(lstCols(i))) <> Norm(aValues(i))) Then
                        sSQL = "UPDATE " & sTable & " SET " & sSetList & " WHERE id=@id"
                        lstUpd.Add(CInt(lID))
                    End If
                    If sSQL Is Nothing Then Continue For
                    Using cmd As New SqliteCommand(sSQL, conn, tr)
                        For i = 0 To lstCols.Count - 1
                            cmd.Parameters.AddWithValue("@p" & i, aValues(i))
                        Next
                        cmd.Parameters.AddWithValue("@id", lID)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                For Each lID In dictLocal.Keys.Where(Function(k) Not setSeen.Contains(k)).ToList()
                    Using cmd As New SqliteCommand("DELETE FROM " & sTable & " WHERE id=@id", conn, tr)
                        cmd.Parameters.AddWithValue("@id", lID)
                        cmd.ExecuteNonQuery()
                    End Using
                    lstRem.Add(CInt(lID))
                Next
                Using cmd As New SqliteCommand("INSERT OR REPLACE INTO versions (table_name, version) VALUES (@t, @v)", conn, tr)
                    cmd.Parameters.AddWithValue("@t", sTable)
                    cmd.Parameters.AddWithValue("@v", sVersion)
                    cmd.ExecuteNonQuery()
                End Using
                tr.Commit()
            End Using
        End Sub

        ''' <summary>A JSON value as a database value (BLOB columns arrive base64).</summary>
        Private Shared Function FromJson(tok As JToken, bBlob As Boolean) As Object
            If tok Is Nothing OrElse tok.Type = JTokenType.Null OrElse tok.Type = JTokenType.Undefined Then Return DBNull.Value
            Select Case tok.Type
                Case JTokenType.Integer : Return CLng(tok)
                Case JTokenType.Float : Return CDbl(tok)
                Case JTokenType.Boolean : Return If(CBool(tok), 1L, 0L)
                Case JTokenType.String
                    If bBlob Then Return Convert.FromBase64String(CStr(tok))
                    Return CStr(tok)
                Case Else : Return tok.ToString(Formatting.None)
            End Select
        End Function

        ''' <summary>A value as comparable text: numbers invariant, BLOBs base64, NULL distinct from "".</summary>
        Private Shared Function Norm(o As Object) As String
            If o Is Nothing OrElse IsDBNull(o) Then Return ChrW(0)
            If TypeOf o Is Byte() Then Return Convert.ToBase64String(CType(o, Byte()))
            If TypeOf o Is Double Then Return CDbl(o).ToString("R", CultureInfo.InvariantCulture)
            If TypeOf o Is IFormattable Then Return CType(o, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Return o.ToString()
        End Function
    End Class
End Namespace
