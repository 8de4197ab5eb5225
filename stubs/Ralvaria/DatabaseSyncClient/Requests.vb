' Stand-in for the maker's database sync client library (Ralvaria.DatabaseSyncClient): requests
' that the client queues in activity_queue and the sync thread posts to the server.
Imports Newtonsoft.Json

Namespace Ralvaria.DatabaseSyncClient

    ''' <summary>A queued request: its type and a JSON payload.</summary>
    Public Class cBaseRequest
        Public Property request_type As String
        Public Property payload As String

        Public Sub New(sRequestType As String, sPayload As String)
            request_type = sRequestType
            payload = sPayload
        End Sub
    End Class

    ''' <summary>Ends the muster at a site; the server then deletes the site's muster_activities.</summary>
    Public Class cFinishMusterRequest
        Inherits cBaseRequest

        Public Sub New(iSiteID As Integer, iUserID As Integer)
            MyBase.New("finish_muster", JsonConvert.SerializeObject(New Dictionary(Of String, Integer) From {{"muster_site_id", iSiteID}, {"user_id", iUserID}}))
        End Sub
    End Class
End Namespace
