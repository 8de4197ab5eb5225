' Stand-in for the maker's data model library (Ralvaria.Models): base record, table attribute and type list.
Imports System.Globalization
Imports System.Reflection

Namespace Ralvaria.Models

    <AttributeUsage(AttributeTargets.Class)>
    Public Class ParentTable
        Inherits Attribute
        Public table_name As String
        Public order_by As String

        Public Sub New(sTableName As String, Optional sOrderBy As String = "")
            table_name = sTableName
            order_by = sOrderBy
        End Sub
    End Class

    Public Module modXPEModelDataTypes
        Public Enum ApplicationDataTypes
            MapData
            MapViewData
            MapViewObjectData
            MapViewSummaryData
            MusterActivityData
            ReaderData
            ZoneData
            ReaderLocationData
            UserLastZoneData
        End Enum
    End Module

    ''' <summary>
    ''' A record read from one table row. Columns missing from the row and NULLs read as 0 or "".
    ''' </summary>
    Public MustInherit Class BaseData
        Public Property id As Integer

        Public Sub New()
        End Sub

        Public Sub New(dr As DataRow)
            id = GetInt(dr, "id")
        End Sub

        ''' <summary>The model type whose ParentTable names this table, or -1.</summary>
        Public Shared Function GetXPETypeFromTableName(sTableName As String) As ApplicationDataTypes
            For Each t In GetType(BaseData).Assembly.GetTypes()
                Dim pt = t.GetCustomAttribute(Of ParentTable)()
                If pt IsNot Nothing AndAlso String.Equals(pt.table_name, sTableName, StringComparison.OrdinalIgnoreCase) Then
                    Return CType([Enum].Parse(GetType(ApplicationDataTypes), t.Name), ApplicationDataTypes)
                End If
            Next
            Return CType(-1, ApplicationDataTypes)
        End Function

        Protected Shared Function GetValue(dr As DataRow, sColumn As String) As Object
            If dr Is Nothing OrElse Not dr.Table.Columns.Contains(sColumn) Then Return Nothing
            Dim o = dr(sColumn)
            Return If(IsDBNull(o), Nothing, o)
        End Function

        Protected Shared Function GetInt(dr As DataRow, sColumn As String) As Integer
            Return Utilities.NullToInteger(GetValue(dr, sColumn))
        End Function

        Protected Shared Function GetString(dr As DataRow, sColumn As String) As String
            Return Utilities.NullToString(GetValue(dr, sColumn))
        End Function

        Protected Shared Function GetBool(dr As DataRow, sColumn As String) As Boolean
            Return GetInt(dr, sColumn) <> 0
        End Function

        Protected Shared Function GetDouble(dr As DataRow, sColumn As String) As Double
            Dim d As Double
            Double.TryParse(GetString(dr, sColumn), NumberStyles.Any, CultureInfo.InvariantCulture, d)
            Return d
        End Function

        Protected Shared Function GetDate(dr As DataRow, sColumn As String) As Date
            Dim o = GetValue(dr, sColumn)
            If TypeOf o Is Date Then Return CDate(o)
            Dim d As Date
            Date.TryParse(Utilities.NullToString(o), CultureInfo.InvariantCulture, DateTimeStyles.None, d)
            Return d
        End Function
    End Class
End Namespace
