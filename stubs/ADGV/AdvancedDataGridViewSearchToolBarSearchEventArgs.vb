' Stand-in for the Advanced DataGridView library (Zuby.ADGV): only the members this program calls.
Namespace Zuby.ADGV

    ''' <summary>What to search for, as chosen in an AdvancedDataGridViewSearchToolBar.</summary>
    Public Class AdvancedDataGridViewSearchToolBarSearchEventArgs
        Inherits EventArgs

        Public Sub New(valueToSearch As String, columnToSearch As DataGridViewColumn, caseSensitive As Boolean, wholeWord As Boolean, fromBegin As Boolean)
            Me.ValueToSearch = valueToSearch
            Me.ColumnToSearch = columnToSearch
            Me.CaseSensitive = caseSensitive
            Me.WholeWord = wholeWord
            Me.FromBegin = fromBegin
        End Sub

        Public ReadOnly Property ValueToSearch As String
        ''' <summary>The column to search, or Nothing for all columns.</summary>
        Public ReadOnly Property ColumnToSearch As DataGridViewColumn
        Public ReadOnly Property CaseSensitive As Boolean
        Public ReadOnly Property WholeWord As Boolean
        Public ReadOnly Property FromBegin As Boolean

    End Class

End Namespace
