''' <summary>
''' Shared client settings: a default data folder plus global connection string and type.
''' </summary>
Public Module modMapsViewClient
    Public Const DEFAULT_PATH As String = "C:\ProgramData\Ralvaria\XPTrackClient"


    Public g_sApplicationVersion As String
    Public g_sConn As String = ""
    Public g_iConnType As Integer = -1
End Module
