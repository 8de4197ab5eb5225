' Stand-in for the Advanced DataGridView library (Zuby.ADGV): only the members this program calls.
Imports System.ComponentModel

Namespace Zuby.ADGV

    ''' <summary>
    ''' A DataGridView with cell search. Sorting is the grid's own column-header click sorting,
    ''' switched on for every column while FilterAndSortEnabled is True; there is no filter menu.
    ''' </summary>
    Public Class AdvancedDataGridView
        Inherits DataGridView

        Private m_filterAndSortEnabled As Boolean = True

        Public Property FilterStringChangedInvokeBeforeDatasourceUpdate As Boolean = True
        Public Property SortStringChangedInvokeBeforeDatasourceUpdate As Boolean = True
        Public Property MaxFilterButtonImageHeight As Integer = 16

        ''' <summary>When True every column sorts on a header click; when False none does.</summary>
        Public Property FilterAndSortEnabled As Boolean
            Get
                Return m_filterAndSortEnabled
            End Get
            Set(value As Boolean)
                m_filterAndSortEnabled = value
                For Each column As DataGridViewColumn In Columns
                    ApplySortMode(column)
                Next
            End Set
        End Property

        Protected Overrides Sub OnColumnAdded(e As DataGridViewColumnEventArgs)
            ApplySortMode(e.Column)
            MyBase.OnColumnAdded(e)
        End Sub

        Private Sub ApplySortMode(column As DataGridViewColumn)
            ' Whole-column selection modes do not allow automatic sorting.
            If SelectionMode = DataGridViewSelectionMode.FullColumnSelect OrElse
                SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect Then Return
            column.SortMode = If(m_filterAndSortEnabled, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        End Sub

        ''' <summary>
        ''' Finds the first cell at or after (rowIndex, columnIndex), row by row, whose text contains
        ''' valueToFind (or equals it when isWholeWordSearch). Only the named column is searched when
        ''' columnName is given. Hidden rows and columns are skipped. Returns Nothing if none matches.
        ''' </summary>
        Public Function FindCell(valueToFind As String, columnName As String, rowIndex As Integer, columnIndex As Integer,
                                 isWholeWordSearch As Boolean, isCaseSensitive As Boolean) As DataGridViewCell
            If String.IsNullOrEmpty(valueToFind) Then Return Nothing
            Dim onlyColumn As DataGridViewColumn = Nothing
            If Not String.IsNullOrEmpty(columnName) Then
                If Not Columns.Contains(columnName) Then Return Nothing
                onlyColumn = Columns(columnName)
            End If
            Dim comparison As StringComparison = If(isCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            For r As Integer = Math.Max(0, rowIndex) To Rows.Count - 1
                Dim row As DataGridViewRow = Rows(r)
                If row.IsNewRow OrElse Not row.Visible Then Continue For
                Dim firstColumn As Integer = If(r = rowIndex, Math.Max(0, columnIndex), 0)
                For c As Integer = firstColumn To Columns.Count - 1
                    Dim column As DataGridViewColumn = Columns(c)
                    If Not column.Visible OrElse (onlyColumn IsNot Nothing AndAlso column IsNot onlyColumn) Then Continue For
                    Dim value As Object = row.Cells(c).Value
                    If value Is Nothing OrElse TypeOf value Is DBNull Then Continue For
                    Dim text As String = value.ToString()
                    Dim found As Boolean = If(isWholeWordSearch, String.Equals(text, valueToFind, comparison), text.IndexOf(valueToFind, comparison) >= 0)
                    If found Then Return row.Cells(c)
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>Nothing to do: there is no filter menu to offer date-and-time filtering in.</summary>
        Public Sub SetFilterDateAndTimeEnabled(column As DataGridViewColumn, enabled As Boolean)
        End Sub

        ''' <summary>Removes the sort on the column (if the grid is sorted by it) and resets its sort mode.</summary>
        Public Sub CleanSort(column As DataGridViewColumn)
            If column Is Nothing Then Return
            If SortedColumn Is column Then
                Dim list As IBindingList = TryCast(DataSource, IBindingList)
                If list IsNot Nothing AndAlso list.SupportsSorting Then list.RemoveSort()
            End If
            column.HeaderCell.SortGlyphDirection = SortOrder.None
            ApplySortMode(column)
        End Sub

        ''' <summary>
        ''' Mono's DataGridView does not rebuild its columns and rows when the BindingSource it shows
        ''' gets a new data source or member, so the grid binds to it again then.
        ''' </summary>
        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            If m_boundSource IsNot Nothing Then
                RemoveHandler m_boundSource.DataSourceChanged, AddressOf Rebind
                RemoveHandler m_boundSource.DataMemberChanged, AddressOf Rebind
            End If
            m_boundSource = TryCast(DataSource, BindingSource)
            If m_boundSource IsNot Nothing Then
                AddHandler m_boundSource.DataSourceChanged, AddressOf Rebind
                AddHandler m_boundSource.DataMemberChanged, AddressOf Rebind
            End If
            MyBase.OnDataSourceChanged(e)
        End Sub

        Private m_boundSource As BindingSource

        Private Sub Rebind(sender As Object, e As EventArgs)
            Dim source As BindingSource = m_boundSource
            DataSource = Nothing
            DataSource = source
        End Sub

        ''' <summary>Mono shows the new-row line even in a read-only grid; .NET does not.</summary>
        Protected Overrides Sub OnReadOnlyChanged(e As EventArgs)
            AllowUserToAddRows = Not Me.ReadOnly
            MyBase.OnReadOnlyChanged(e)
        End Sub

        Public Sub SetDoubleBuffered()
            DoubleBuffered = True
        End Sub

    End Class

End Namespace
