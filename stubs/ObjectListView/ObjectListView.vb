' Stand-in for the ObjectListView library (BrightIdeasSoftware): only the members this program calls.
Imports System.ComponentModel
Imports System.Reflection

Namespace BrightIdeasSoftware

    ''' <summary>
    ''' A details ListView that holds model objects, one row each (the model is the row's Tag).
    ''' Each cell shows the AspectName value of its OLVColumn, read from the model by reflection.
    ''' Rows stay in the order they were added until Sort is called; ListView's own auto-sort is
    ''' kept out (Sorting is only stored).
    ''' </summary>
    Public Class ObjectListView
        Inherits ListView
        Implements ISupportInitialize

        Private ReadOnly m_emptyLabel As New Label()
        Private m_rowHeight As Integer = -1
        Private m_emptyShown As Boolean = False

        ''' <summary>Raised for every cell when UseCellFormatEvents is True.</summary>
        Public Event FormatCell As EventHandler(Of FormatCellEventArgs)

        Public Sub New()
            View = View.Details
            m_emptyLabel.TextAlign = ContentAlignment.MiddleCenter
            m_emptyLabel.ForeColor = Color.Gray
            m_emptyLabel.Visible = False
            Controls.Add(m_emptyLabel)
        End Sub

        Public ReadOnly Property AllColumns As New List(Of OLVColumn)
        ''' <summary>Stored only: rows are not painted in alternating colours.</summary>
        Public Property AlternateRowBackColor As Color = Color.Empty
        Public Property CellEditUseWholeCell As Boolean = True
        Public Property CellPadding As Nullable(Of Rectangle) = Nothing
        Public Property UseCellFormatEvents As Boolean = False

        ''' <summary>Kept away from ListView.Sorting so rows are never re-sorted on insert.</summary>
        Public Shadows Property Sorting As SortOrder = SortOrder.None

        ''' <summary>Text shown in the list while it has no rows.</summary>
        Public Property EmptyListMsg As String
            Get
                Return m_emptyLabel.Text
            End Get
            Set(value As String)
                m_emptyLabel.Text = value
                UpdateEmptyMessage()
            End Set
        End Property

        Public Property EmptyListMsgFont As Font
            Get
                Return m_emptyLabel.Font
            End Get
            Set(value As Font)
                m_emptyLabel.Font = value
            End Set
        End Property

        ''' <summary>Row height in pixels (at most 256), or -1 for the default height.</summary>
        Public Property RowHeight As Integer
            Get
                Return m_rowHeight
            End Get
            Set(value As Integer)
                m_rowHeight = If(value <= 0, -1, Math.Min(value, 256))
                Dim old As ImageList = SmallImageList
                If m_rowHeight = -1 Then
                    SmallImageList = Nothing
                Else
                    ' An empty image list of that height makes every row at least that tall.
                    SmallImageList = New ImageList() With {.ImageSize = New Size(1, m_rowHeight)}
                End If
                If old IsNot Nothing Then old.Dispose()
            End Set
        End Property

        ''' <summary>The models, in row order.</summary>
        Public ReadOnly Property Objects As IEnumerable
            Get
                Return Items.Cast(Of ListViewItem)().Select(Function(item) item.Tag).ToList()
            End Get
        End Property

        ''' <summary>The model of the (first) selected row, or Nothing.</summary>
        Public ReadOnly Property SelectedObject As Object
            Get
                If SelectedItems.Count = 0 Then Return Nothing
                Return SelectedItems(0).Tag
            End Get
        End Property

        Public Sub AddObject(model As Object)
            If model Is Nothing Then Return
            Dim item As New ListViewItem()
            FillItem(item, model)
            Items.Add(item)
            UpdateEmptyMessage()
        End Sub

        Public Sub ClearObjects()
            Items.Clear()
            UpdateEmptyMessage()
        End Sub

        ''' <summary>Re-reads the row of the model (found by Equals), or adds a row when it has none.</summary>
        Public Sub UpdateObject(model As Object)
            If model Is Nothing Then Return
            Dim item As ListViewItem = FindItem(model)
            If item Is Nothing Then
                AddObject(model)
            Else
                FillItem(item, model)
            End If
        End Sub

        Public Sub UpdateObjects(models As IEnumerable)
            If models Is Nothing Then Return
            BeginUpdate()
            For Each model As Object In models
                UpdateObject(model)
            Next
            EndUpdate()
        End Sub

        Public Sub RemoveObject(model As Object)
            If model Is Nothing Then Return
            Dim item As ListViewItem = FindItem(model)
            If item IsNot Nothing Then Items.Remove(item)
            UpdateEmptyMessage()
        End Sub

        ''' <summary>Orders the rows by the column's aspect (the column may belong to any list).</summary>
        Public Overloads Sub Sort(column As OLVColumn, order As SortOrder)
            If column Is Nothing OrElse order = SortOrder.None Then Return
            Dim rows As List(Of ListViewItem) = Items.Cast(Of ListViewItem)().ToList()
            Dim comparer As New AspectComparer()
            Dim key As Func(Of ListViewItem, Object) = Function(item) GetAspect(item.Tag, column.AspectName)
            Dim sorted As List(Of ListViewItem) = If(order = SortOrder.Ascending,
                rows.OrderBy(key, comparer), rows.OrderByDescending(key, comparer)).ToList()
            BeginUpdate()
            Items.Clear()
            Items.AddRange(sorted.ToArray())
            EndUpdate()
        End Sub

        ''' <summary>Re-reads the aspects of every row, then repaints.</summary>
        Public Overrides Sub Refresh()
            BeginUpdate()
            For Each item As ListViewItem In Items
                FillItem(item, item.Tag)
            Next
            EndUpdate()
            MyBase.Refresh()
        End Sub

        Private Function FindItem(model As Object) As ListViewItem
            For Each item As ListViewItem In Items
                If Object.Equals(item.Tag, model) Then Return item
            Next
            Return Nothing
        End Function

        Private Sub FillItem(item As ListViewItem, model As Object)
            item.Tag = model
            Dim count As Integer = Math.Max(1, Columns.Count)
            While item.SubItems.Count < count
                item.SubItems.Add("")
            End While
            While item.SubItems.Count > count
                item.SubItems.RemoveAt(item.SubItems.Count - 1)
            End While
            For i As Integer = 0 To Columns.Count - 1
                Dim column As OLVColumn = TryCast(Columns(i), OLVColumn)
                Dim value As Object = If(column Is Nothing, Nothing, GetAspect(model, column.AspectName))
                item.SubItems(i).Text = If(value Is Nothing, "", value.ToString())
            Next
            If UseCellFormatEvents Then
                item.UseItemStyleForSubItems = False
                For i As Integer = 0 To Columns.Count - 1
                    Dim subItem As ListViewItem.ListViewSubItem = item.SubItems(i)
                    subItem.ForeColor = ForeColor
                    subItem.BackColor = BackColor
                    RaiseEvent FormatCell(Me, New FormatCellEventArgs(model, i, item, subItem))
                Next
            End If
        End Sub

        ''' <summary>Value of the model's public property of that name (case-insensitive), or Nothing.</summary>
        Private Shared Function GetAspect(model As Object, aspectName As String) As Object
            If model Is Nothing OrElse String.IsNullOrEmpty(aspectName) Then Return Nothing
            Dim prop As PropertyInfo = model.GetType().GetProperty(aspectName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If prop Is Nothing Then Return Nothing
            Try
                Return prop.GetValue(model, Nothing)
            Catch ex As TargetInvocationException
                Return Nothing
            End Try
        End Function

        ''' <summary>Compares aspect values: Nothing first, same-type comparables directly, else as text.</summary>
        Private Class AspectComparer
            Implements IComparer(Of Object)

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer(Of Object).Compare
                If x Is Nothing OrElse y Is Nothing Then Return If(x Is Nothing, 0, 1) - If(y Is Nothing, 0, 1)
                If x.GetType() Is y.GetType() AndAlso TypeOf x Is IComparable Then
                    Return DirectCast(x, IComparable).CompareTo(y)
                End If
                Return String.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase)
            End Function
        End Class

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResizeFreeSpaceColumns()
            UpdateEmptyMessage()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            ResizeFreeSpaceColumns()
            UpdateEmptyMessage()
        End Sub

        ''' <summary>Gives the FillsFreeSpace columns the width the other columns leave.</summary>
        Private Sub ResizeFreeSpaceColumns()
            Dim fillers As List(Of OLVColumn) = Columns.OfType(Of OLVColumn)().Where(Function(c) c.FillsFreeSpace).ToList()
            If fillers.Count = 0 Then Return
            Dim fixedWidth As Integer = Columns.Cast(Of ColumnHeader)().Where(Function(c) Not fillers.Contains(c)).Sum(Function(c) c.Width)
            Dim share As Integer = (ClientSize.Width - fixedWidth - 4) \ fillers.Count
            For Each column As OLVColumn In fillers
                Dim width As Integer = Math.Max(share, Math.Max(column.MinimumWidth, 30))
                If column.Width <> width Then column.Width = width
            Next
        End Sub

        ''' <summary>Shows EmptyListMsg below the header while the list has no rows.</summary>
        Private Sub UpdateEmptyMessage()
            Dim top As Integer = If(HeaderStyle = ColumnHeaderStyle.None OrElse Columns.Count = 0, 0, Font.Height + 8)
            m_emptyLabel.Bounds = New Rectangle(0, top, ClientSize.Width, Math.Max(0, ClientSize.Height - top))
            m_emptyLabel.BackColor = BackColor
            Dim show As Boolean = Items.Count = 0 AndAlso Not String.IsNullOrEmpty(EmptyListMsg)
            m_emptyLabel.Visible = show
            If show AndAlso Not m_emptyShown Then
                ' Re-adding the shown label puts it above the list's own item area (under Mono
                ' BringToFront does not).
                Controls.Remove(m_emptyLabel)
                Controls.Add(m_emptyLabel)
            End If
            m_emptyShown = show
        End Sub

    End Class

End Namespace
