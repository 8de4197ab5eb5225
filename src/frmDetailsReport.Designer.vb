Imports BrightIdeasSoftware
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDetailsReport
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDetailsReport))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.olvSummaries = New BrightIdeasSoftware.ObjectListView()
        Me.AdvancedDataGridViewSearchToolBar1 = New Zuby.ADGV.AdvancedDataGridViewSearchToolBar()
        Me.tsbSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.adgvDetails = New Zuby.ADGV.AdvancedDataGridView()
        Me.bindingSource_main = New System.Windows.Forms.BindingSource(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        CType(Me.olvSummaries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvancedDataGridViewSearchToolBar1.SuspendLayout()
        CType(Me.adgvDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bindingSource_main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'olvSummaries
        '
        Me.olvSummaries.AlternateRowBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.olvSummaries.CellEditUseWholeCell = False
        Me.olvSummaries.CellPadding = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(0, 0, 0, 0))
        Me.olvSummaries.Cursor = System.Windows.Forms.Cursors.Default
        Me.olvSummaries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.olvSummaries.EmptyListMsg = "No Summaries Entered"
        Me.olvSummaries.EmptyListMsgFont = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvSummaries.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.25!)
        Me.olvSummaries.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.olvSummaries.HideSelection = False
        Me.olvSummaries.Location = New System.Drawing.Point(0, 0)
        Me.olvSummaries.MultiSelect = False
        Me.olvSummaries.Name = "olvSummaries"
        Me.olvSummaries.RowHeight = 60
        Me.olvSummaries.ShowGroups = False
        Me.olvSummaries.Size = New System.Drawing.Size(800, 450)
        Me.olvSummaries.TabIndex = 4
        Me.olvSummaries.UseCompatibleStateImageBehavior = False
        Me.olvSummaries.View = System.Windows.Forms.View.Details
        '
        'AdvancedDataGridViewSearchToolBar1
        '
        Me.AdvancedDataGridViewSearchToolBar1.AllowMerge = False
        Me.AdvancedDataGridViewSearchToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.AdvancedDataGridViewSearchToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbSave, Me.tsbRefresh})
        Me.AdvancedDataGridViewSearchToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.AdvancedDataGridViewSearchToolBar1.MaximumSize = New System.Drawing.Size(0, 27)
        Me.AdvancedDataGridViewSearchToolBar1.MinimumSize = New System.Drawing.Size(0, 27)
        Me.AdvancedDataGridViewSearchToolBar1.Name = "AdvancedDataGridViewSearchToolBar1"
        Me.AdvancedDataGridViewSearchToolBar1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.AdvancedDataGridViewSearchToolBar1.Size = New System.Drawing.Size(800, 27)
        Me.AdvancedDataGridViewSearchToolBar1.TabIndex = 5
        Me.AdvancedDataGridViewSearchToolBar1.Text = "AdvancedDataGridViewSearchToolBar1"
        '
        'tsbSave
        '
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSave.Image = CType(resources.GetObject("tsbSave.Image"), System.Drawing.Image)
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.tsbSave.Size = New System.Drawing.Size(23, 24)
        Me.tsbSave.Text = "Save"
        '
        'tsbRefresh
        '
        Me.tsbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRefresh.Image = CType(resources.GetObject("tsbRefresh.Image"), System.Drawing.Image)
        Me.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.tsbRefresh.Size = New System.Drawing.Size(23, 24)
        Me.tsbRefresh.Text = "Refresh"
        '
        'adgvDetails
        '
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.adgvDetails.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.adgvDetails.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.adgvDetails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.adgvDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.adgvDetails.FilterAndSortEnabled = True
        Me.adgvDetails.FilterStringChangedInvokeBeforeDatasourceUpdate = True
        Me.adgvDetails.Location = New System.Drawing.Point(0, 27)
        Me.adgvDetails.MaxFilterButtonImageHeight = 23
        Me.adgvDetails.Name = "adgvDetails"
        Me.adgvDetails.ReadOnly = True
        Me.adgvDetails.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.adgvDetails.RowHeadersVisible = False
        Me.adgvDetails.Size = New System.Drawing.Size(800, 423)
        Me.adgvDetails.SortStringChangedInvokeBeforeDatasourceUpdate = True
        Me.adgvDetails.TabIndex = 6
        '
        'frmDetailsReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.adgvDetails)
        Me.Controls.Add(Me.AdvancedDataGridViewSearchToolBar1)
        Me.Controls.Add(Me.olvSummaries)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDetailsReport"
        Me.Text = "Details Report"
        CType(Me.olvSummaries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvancedDataGridViewSearchToolBar1.ResumeLayout(False)
        Me.AdvancedDataGridViewSearchToolBar1.PerformLayout()
        CType(Me.adgvDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bindingSource_main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents olvSummaries As ObjectListView
    Friend WithEvents AdvancedDataGridViewSearchToolBar1 As Zuby.ADGV.AdvancedDataGridViewSearchToolBar
    Friend WithEvents adgvDetails As Zuby.ADGV.AdvancedDataGridView
    Private WithEvents bindingSource_main As System.Windows.Forms.BindingSource
    Friend WithEvents tsbSave As ToolStripButton
    Friend WithEvents tsbRefresh As ToolStripButton
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
End Class
