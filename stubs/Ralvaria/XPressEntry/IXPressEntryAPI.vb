' Stand-in for the maker's API interfaces (namespace XPressEntry): declarations only; the program reads the database, never an API object.
Imports Ralvaria.Models
Imports Ralvaria.Models.modXPEModelDataTypes

Namespace XPressEntry
    Public Interface IXPressEntryAPI
        Function GetMapViewSummary(ByRef m As MapViewSummaryData, ByRef sErr As String) As Boolean
        Function GetMapViewSummaries(iMapViewID As Integer, ByRef sErr As String) As List(Of MapViewSummaryData)
        Function FindDataObjects(eType As ApplicationDataTypes, sWhere As String, iStart As Integer, iCount As Integer, sOrderBy As String, ByRef sErr As String) As List(Of BaseData)
        Function GetDataObject(eType As ApplicationDataTypes, iID As Integer, ByRef sErr As String) As BaseData
        Function FinishMuster(iSiteID As Integer, iUserID As Integer, oReader As Object, oZone As Object, bForce As Boolean, ByRef sResult As String) As Boolean
    End Interface

    Public Interface IXPressEntryMusterAPI
        Function GetScannedMusterUsers(iSiteID As Integer, sFilter As String, iLimit As Integer, ByRef sErr As String) As List(Of MusterActivityData)
    End Interface
End Namespace
