' Stand-in for the ObjectListView library (BrightIdeasSoftware): only the members this program calls.
Namespace BrightIdeasSoftware

    ''' <summary>A list column whose cells show the AspectName property of each row's model.</summary>
    Public Class OLVColumn
        Inherits ColumnHeader

        ''' <summary>Property (or field) of the model shown in this column; "a.b" follows a path.</summary>
        Public Property AspectName As String = ""
        ''' <summary>The column takes the width the other columns leave free.</summary>
        Public Property FillsFreeSpace As Boolean = False
        Public Property MinimumWidth As Integer = -1
        Public Property Groupable As Boolean = True
        Public Property Hideable As Boolean = True
        Public Property IsEditable As Boolean = True
        Public Property Sortable As Boolean = True
        Public Property WordWrap As Boolean = False
        Public Property HeaderFont As Font = Nothing
        Public Property CellVerticalAlignment As Nullable(Of StringAlignment) = Nothing

    End Class

End Namespace
