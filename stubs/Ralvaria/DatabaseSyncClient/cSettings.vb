' Stand-in for the maker's database sync client library (Ralvaria.DatabaseSyncClient): the sync
' settings, kept in the local database's settings table.
Namespace Ralvaria.DatabaseSyncClient

    ''' <summary>
    ''' Where the server is and how this client identifies itself. cDatabaseSync loads the values at
    ''' Initialize and its Sync Setup dialog edits this same object.
    ''' </summary>
    Public Class cSettings
        ''' <summary>Host and port of the sync server, e.g. "127.0.0.1:8750" or "http://server:8750".</summary>
        Public Property ServerAddress As String = ""
        ''' <summary>Sent to the server in the X-Credential header.</summary>
        Public Property Credential As String = ""
        ''' <summary>Sent to the server in the X-Reader-ID header.</summary>
        Public Property ReaderID As String = ""

        Friend Sub Load(db As cSyncDB)
            ServerAddress = db.GetSetting("server_address")
            Credential = db.GetSetting("credential")
            ReaderID = db.GetSetting("reader_id")
        End Sub

        Friend Function Save(db As cSyncDB, ByRef sErr As String) As Boolean
            Return db.SetSetting("server_address", If(ServerAddress, ""), sErr) AndAlso
                   db.SetSetting("credential", If(Credential, ""), sErr) AndAlso
                   db.SetSetting("reader_id", If(ReaderID, ""), sErr)
        End Function
    End Class
End Namespace
