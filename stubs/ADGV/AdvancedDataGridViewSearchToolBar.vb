' Stand-in for the Advanced DataGridView library (Zuby.ADGV): only the members this program calls.
Namespace Zuby.ADGV

    ''' <summary>
    ''' A tool strip with a column choice, a search box, case-sensitive and whole-word options, and
    ''' "find next" / "from begin" buttons. It raises Search; the owner does the searching.
    ''' </summary>
    Public Class AdvancedDataGridViewSearchToolBar
        Inherits ToolStrip

        Private Const AllColumnsText As String = "(All Columns)"

        Private ReadOnly m_columnBox As New ToolStripComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120, .ToolTipText = "Column to search"}
        Private ReadOnly m_searchBox As New SearchTextBox() With {.ToolTipText = "Value to search"}
        Private ReadOnly m_findNextButton As New ToolStripButton("Find next")
        Private ReadOnly m_fromBeginButton As New ToolStripButton("From begin")
        Private ReadOnly m_caseSensitiveButton As New ToolStripButton("Aa") With {.CheckOnClick = True, .ToolTipText = "Case sensitive"}
        Private ReadOnly m_wholeWordButton As New ToolStripButton("Whole") With {.CheckOnClick = True, .ToolTipText = "Whole cell"}
        Private ReadOnly m_columns As New List(Of DataGridViewColumn)

        ''' <summary>Raised by "find next", "from begin" and Enter in the search box (not for an empty search).</summary>
        Public Event Search As EventHandler(Of AdvancedDataGridViewSearchToolBarSearchEventArgs)

        Public Sub New()
            MyBase.New()
            m_columnBox.Items.Add(AllColumnsText)
            m_columnBox.SelectedIndex = 0
            Items.AddRange(New ToolStripItem() {m_columnBox, m_searchBox,
                m_findNextButton, m_fromBeginButton, m_caseSensitiveButton, m_wholeWordButton, New ToolStripSeparator()})
            AddHandler m_findNextButton.Click, Sub() RaiseSearch(False)
            AddHandler m_fromBeginButton.Click, Sub() RaiseSearch(True)
            AddHandler m_searchBox.KeyDown, AddressOf SearchBox_KeyDown
        End Sub

        ''' <summary>Offers "(All Columns)" and every visible column of the grid.</summary>
        Public Sub SetColumns(columns As DataGridViewColumnCollection)
            m_columns.Clear()
            m_columnBox.Items.Clear()
            m_columnBox.Items.Add(AllColumnsText)
            If columns IsNot Nothing Then
                For Each column As DataGridViewColumn In columns
                    If Not column.Visible Then Continue For
                    m_columns.Add(column)
                    m_columnBox.Items.Add(column.HeaderText)
                Next
            End If
            m_columnBox.SelectedIndex = 0
        End Sub

        Private Sub SearchBox_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode <> Keys.Enter Then Return
            e.SuppressKeyPress = True
            RaiseSearch(False)
        End Sub

        Private Sub RaiseSearch(fromBegin As Boolean)
            If String.IsNullOrEmpty(m_searchBox.Text) Then Return
            Dim index As Integer = m_columnBox.SelectedIndex - 1
            Dim column As DataGridViewColumn = If(index >= 0 AndAlso index < m_columns.Count, m_columns(index), Nothing)
            RaiseEvent Search(Me, New AdvancedDataGridViewSearchToolBarSearchEventArgs(
                m_searchBox.Text, column, m_caseSensitiveButton.Checked, m_wholeWordButton.Checked, fromBegin))
        End Sub

        ''' <summary>A search box of fixed width (Mono lays a plain ToolStripTextBox out 0 pixels wide).</summary>
        Private Class SearchTextBox
            Inherits ToolStripTextBox

            Private Const BoxWidth As Integer = 150

            Public Sub New()
                TextBox.Width = BoxWidth
            End Sub

            Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
                Return New Size(BoxWidth, MyBase.GetPreferredSize(constrainingSize).Height)
            End Function
        End Class

    End Class

End Namespace
