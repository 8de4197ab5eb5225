' Signs a user in, either by matching the current Windows account against a local table or by
' posting a username and password to the sync server, and then opens the muster dashboard. On load
' the form starts the database sync client, gets its local database and settings, adds SQLite
' indexes and tries an automatic login at once. TryLogin returns a LoginResult that btnLogin_Click
' uses to decide between showing a failure time and handing the login_id to OpenMapsClient. The
' sync client, database and settings set up in Load are shared by the login and settings handlers.
Imports Ralvaria.DatabaseSyncClient
Imports System.Text.Json
Imports RestSharp
Imports Ralvaria.Utilities
Imports System.Security.Principal
Imports System.Data.Common

Public Class frmLogin
    ''' <summary>
    ''' Serialized with System.Text.Json, so the JSON keys are the property names exactly as
    ''' declared: username and password.
    ''' </summary>
    Private Class LoginInfo
        Property username As String
        Property password As String

        Sub New(sUsername As String, sPassword As String)
            username = sUsername
            password = sPassword
        End Sub
    End Class
    ''' <summary>
    ''' A failed result keeps login_id at -1 unless a lookup set it to some other value.
    ''' </summary>
    Private Class LoginResult
        Property success As Boolean
        Property message As String

        Property login_id As Integer

        Sub New(bSuccess As Boolean, sMessage As String, iLoginID As Integer)
            success = bSuccess
            message = sMessage
            login_id = iLoginID
        End Sub
    End Class
    Dim m_RalvariaSync As cDatabaseSync = Nothing
    Dim m_db As cDb = Nothing
    Dim m_bLoading As Boolean = True
    Dim m_settings As cClientSettings = Nothing

    Private sharedAPI As XPEAPIAndDatabaseInterface = Nothing

    Public Function IgnoreSSL() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The login form stays hidden while the dashboard runs modally. An OK result shows the login
    ''' form again, and any other result closes it. The Using block disposes the dashboard on both
    ''' paths, including the early Return.
    ''' </summary>
    Private Sub OpenMapsClient(login As LoginResult)
        Using dashboard As New frmMusterDashboard(m_RalvariaSync, login.login_id)
            Hide()
            If dashboard.ShowDialog() = DialogResult.OK Then
                MyBase.Show()
                Return
            End If
        End Using
        Close()
    End Sub

    ''' <summary>
    ''' If the sync client was not created at load, there is nothing to configure. After the dialog
    ''' closes, a missing settings object, credential or reader ID shuts the form down.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        Dim bChanged As Boolean = False
        If m_RalvariaSync Is Nothing Then Exit Sub
        m_RalvariaSync.OpenSettings(bChanged)

        If m_settings Is Nothing OrElse String.IsNullOrEmpty(m_settings.Credential) OrElse String.IsNullOrEmpty(m_settings.ReaderID) Then
            MsgBox("Maps Client is not connected to a server.  Exiting Application")
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Enter in the password box runs the same login path as the button.
    ''' </summary>
    Private Sub txtPassword_KeyUp(sender As Object, e As KeyEventArgs) Handles txtPassword.KeyUp
        If e.KeyCode = Keys.Enter Then
            btnLogin_Click(sender, e)
        End If
    End Sub

    ' Certificate validation for the server connection
    Private Function ValidateServerCertificate(sender As Object, cert As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' If the load throws, bError blocks the automatic login; otherwise btnLogin_Click runs with
    ''' whatever the boxes hold.
    ''' </summary>
    Private Async Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Upgrade pulls user settings forward from an earlier install once, and the flag stops it
        ' from running again.
        If Not My.Settings.SettingsUpdated Then
            My.Settings.Upgrade()
            My.Settings.SettingsUpdated = True
            My.Settings.Save()
        End If

        ' Holding Shift while the app starts clears the saved window positions.
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) <> 0 Then
            My.Settings.FormLocations = ""
        End If

        Dim version As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        g_sApplicationVersion = CStr(version.Major) & "." & CStr(version.Minor) & "." & CStr(version.Build) & "." & CStr(version.Revision)
        Dim db As New cMusterDashboardDatabase
        Dim settings As New cClientSettings
        Dim sMsg As String = ""
        Dim bError = False
        Try


            m_RalvariaSync = New cDatabaseSync(g_sApplicationVersion, db, settings, False)
            m_RalvariaSync.Initialize(sMsg, DB_TYPES.SQLite)
            m_db = m_RalvariaSync.GetDatabase(sMsg)
            m_settings = m_RalvariaSync.GetSettings(sMsg)
            ' IF NOT EXISTS lets these statements run on every start without failing once the
            ' indexes already exist.
            If m_db IsNot Nothing AndAlso m_db.GetDBType() = DB_TYPES.SQLite Then

                ' --- SQLite: indexes ---
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_map_view_objects_composite ON map_view_objects(record_type, record_id, map_view_id);", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_users_udfs_user_id_value ON users_udfs(user_id, value);", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_users_last_zone_zone_id ON users_last_zone(zone_id)", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_users_last_zone_user_id ON users_last_zone(user_id)", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_badges_user_id ON badges(user_id)", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_zones_parent_zone_id ON zones(parent_zone_id)", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_users_udfs_user_id_udf_id ON users_udfs(user_id, udf_id);", "", Nothing, Nothing)
                m_db.ExecuteNonQuery("CREATE INDEX IF NOT EXISTS idx_users_last_zone_zone_timestamp ON users_last_zone(zone_id, current_zone_timestamp DESC);", "", Nothing, Nothing)

            End If

            m_RalvariaSync.GetDatabase(sMsg)

        Catch ex As Exception
            MsgBox(ex.Message)
            bError = True
        End Try
        If Not bError Then
            btnLogin_Click(sender, e)
        End If


    End Sub

    ''' <summary>
    ''' Two paths. When both fields are empty and a database is open, only the Windows-identity
    ''' lookup is tried and its answer is final. Otherwise, including empty fields with no database,
    ''' the credentials go to the server.
    ''' </summary>
    Private Async Function TryLogin(sUsername As String, sPassword As String) As Task(Of LoginResult)
        Dim sMsg As String = ""
        Dim login_id As Integer = -1
        If String.IsNullOrEmpty(sUsername) AndAlso String.IsNullOrEmpty(sPassword) AndAlso m_db IsNot Nothing Then
            Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()


            Dim parameters As New List(Of DbParameter)
            parameters.Add(m_db.NewDbParameter("@ntid", System.Data.DbType.String, identity.Name))
            parameters.Add(m_db.NewDbParameter("@sid", System.Data.DbType.String, identity.User.Value))
            login_id = m_db.ExecuteScalarQuery(
    "SELECT login_id FROM logins_ntids WHERE ntid = @ntid AND sid=@sid",
                    parameters, "", Nothing, Nothing, sMsg)
            ' Only a positive login_id counts as success on the Windows path.
            If login_id > 0 Then
                Return New LoginResult(True, sMsg, login_id)

            Else
                Return New LoginResult(False, sMsg, login_id)
            End If
        End If

        ' Without the sync client or its server connection, no URL can be built, so the attempt
        ' fails with the message still empty.
        If m_RalvariaSync Is Nothing Then
            Return New LoginResult(False, sMsg, login_id)
        End If
        If m_RalvariaSync.GetServerSync() Is Nothing Then
            Return New LoginResult(False, sMsg, login_id)
        End If

        Dim BaseUrl As String = m_RalvariaSync.GetServerSync().BuildBaseURL()

        Dim ClientOptions As New RestClientOptions(BaseUrl)
        ' Certificates are checked by ValidateServerCertificate, which accepts only those with no policy
        ' errors.
        ClientOptions.RemoteCertificateValidationCallback = AddressOf ValidateServerCertificate
        Using Client As New RestClient(ClientOptions)

            ' The request body is the JSON text of the username and password.
            Dim JsonContent As String = JsonSerializer.Serialize(New LoginInfo(sUsername, sPassword))
            Dim request As New RestRequest("login_check", Method.Post)
            request.AddBody(JsonContent, ContentType.Binary)


            Dim response As RestResponse = Await Client.ExecuteAsync(request)


            ' Any non-success HTTP status, or a body that is not JSON with a login_id, falls through to
            ' a failed result with login_id -1.
            If response.IsSuccessful Then
                Try
                    Dim json As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response.Content)

                    ' On this path success comes from the HTTP status and a parseable login_id,
                    ' not from checking whether the value is positive.
                    login_id = CInt(json.Item("login_id"))
                    Return New LoginResult(True, sMsg, login_id)
                Catch ex As Exception
                    sMsg = ex.Message
                End Try
            End If
        End Using


        Return New LoginResult(False, sMsg, login_id)

    End Function

    ''' <summary>
    ''' Async Sub, so the login form stays responsive while the server call is awaited.
    ''' </summary>
    Private Async Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click

        Dim login As LoginResult = Await TryLogin(txtUserName.Text, txtPassword.Text)

        ' A failure shows only the time, for example "10:15:32 AM Login Failed", and not the
        ' message from TryLogin.
        If login Is Nothing OrElse login.success = False Then
            lblLoginResult.Text = Now.ToLongTimeString() & " Login Failed"
            Exit Sub
        End If

        ' The boxes are cleared before the dashboard opens, so the login form comes back empty
        ' when the dashboard returns OK.
        txtUserName.Text = ""
        txtPassword.Text = ""
        OpenMapsClient(login)
    End Sub

End Class
