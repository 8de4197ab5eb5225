' Stand-in for the ObjectListView library (BrightIdeasSoftware): only the members this program calls.
Namespace BrightIdeasSoftware

    ''' <summary>Arguments of ObjectListView.FormatCell: change SubItem's colours to format the cell.</summary>
    Public Class FormatCellEventArgs
        Inherits EventArgs

        Public Sub New(model As Object, columnIndex As Integer, item As ListViewItem, subItem As ListViewItem.ListViewSubItem)
            Me.Model = model
            Me.ColumnIndex = columnIndex
            Me.Item = item
            Me.SubItem = subItem
        End Sub

        Public ReadOnly Property Model As Object
        Public ReadOnly Property ColumnIndex As Integer
        Public ReadOnly Property Item As ListViewItem
        Public ReadOnly Property SubItem As ListViewItem.ListViewSubItem

    End Class

End Namespace
