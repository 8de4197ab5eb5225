Imports Ralvaria.Models

''' <summary>
''' What a details report shows: its title, the query that fills it, and the record it was opened
''' for, so a saved layout can build it again.
''' </summary>
Public Class DetailReportArguments
    Public Property Title As String
    Public Property Query As String
    Public Property RecordType As MapViewObjectData.RecordType
    Public Property RecordID As Integer
    Public Property MapViewID As Integer
    Public Property Columns As List(Of DetailColumnInformation)
End Class

''' <summary>
''' A column of a details report.
''' </summary>
Public Class DetailColumnInformation
End Class
