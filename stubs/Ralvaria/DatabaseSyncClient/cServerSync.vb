' Stand-in for the maker's database sync client library (Ralvaria.DatabaseSyncClient): the view of
' the server that a cDatabaseSync talks to.
Namespace Ralvaria.DatabaseSyncClient

    Public Class cServerSync
        Private ReadOnly m_sync As cDatabaseSync

        Friend Sub New(sync As cDatabaseSync)
            m_sync = sync
        End Sub

        ''' <summary>The server address (http:// added when missing, no trailing slash) followed by "/api/".</summary>
        Public Function BuildBaseURL() As String
            Dim s = If(m_sync.Settings.ServerAddress, "").Trim().TrimEnd("/"c)
            If Not s.Contains("://") Then s = "http://" & s
            Return s & "/api/"
        End Function

        ''' <summary>Forgets every table's version, so the next pass (started now) compares all rows again.</summary>
        Public Sub RefreshReaderStream()
            m_sync.ForgetVersions()
            m_sync.SyncNow()
        End Sub
    End Class
End Namespace
