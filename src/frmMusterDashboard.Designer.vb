<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMusterDashboard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMusterDashboard))
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.miChangeDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowListsUpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MapViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.dockMain = New WeifenLuo.WinFormsUI.Docking.DockPanel()
        Me.VS2015LightTheme1 = New WeifenLuo.WinFormsUI.Docking.VS2015LightTheme()
        Me.NonFlickerSplitContainer1 = New Ralvaria.Controls.NonFlickerSplitContainer()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.tmrFlashOnActiveMuster = New System.Windows.Forms.Timer(Me.components)
        Me.AutoScaleButton1 = New Ralvaria.Controls.AutoScaleButton()
        Me.SynchronizeNowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.NonFlickerSplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NonFlickerSplitContainer1.Panel1.SuspendLayout()
        Me.NonFlickerSplitContainer1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsToolStripMenuItem, Me.mnuSettings, Me.miChangeDatabase, Me.ShowListsUpdateToolStripMenuItem, Me.LogoutToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(59, 29)
        Me.mnuFile.Text = "File"
        Me.mnuFile.ToolTipText = "Program Settings"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Size = New System.Drawing.Size(263, 30)
        Me.ReportsToolStripMenuItem.Text = "Reports"
        '
        'mnuSettings
        '
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Size = New System.Drawing.Size(263, 30)
        Me.mnuSettings.Text = "Sync Setup"
        '
        'miChangeDatabase
        '
        Me.miChangeDatabase.Name = "miChangeDatabase"
        Me.miChangeDatabase.Size = New System.Drawing.Size(263, 30)
        Me.miChangeDatabase.Text = "Database Setup"
        Me.miChangeDatabase.Visible = False
        '
        'ShowListsUpdateToolStripMenuItem
        '
        Me.ShowListsUpdateToolStripMenuItem.Name = "ShowListsUpdateToolStripMenuItem"
        Me.ShowListsUpdateToolStripMenuItem.Size = New System.Drawing.Size(263, 30)
        Me.ShowListsUpdateToolStripMenuItem.Text = "Show Lists Update"
        '
        'LogoutToolStripMenuItem
        '
        Me.LogoutToolStripMenuItem.Name = "LogoutToolStripMenuItem"
        Me.LogoutToolStripMenuItem.Size = New System.Drawing.Size(263, 30)
        Me.LogoutToolStripMenuItem.Text = "Logout"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(263, 30)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.25!)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.SynchronizeNowToolStripMenuItem, Me.MapViewToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(990, 33)
        Me.MenuStrip1.TabIndex = 12
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MapViewToolStripMenuItem
        '
        Me.MapViewToolStripMenuItem.Name = "MapViewToolStripMenuItem"
        Me.MapViewToolStripMenuItem.Size = New System.Drawing.Size(129, 29)
        Me.MapViewToolStripMenuItem.Text = "Dashboard"
        '
        'dockMain
        '
        Me.dockMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dockMain.DockBackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.dockMain.Location = New System.Drawing.Point(0, 33)
        Me.dockMain.Name = "dockMain"
        Me.dockMain.Padding = New System.Windows.Forms.Padding(6)
        Me.dockMain.ShowAutoHideContentOnHover = False
        Me.dockMain.ShowDocumentIcon = True
        Me.dockMain.Size = New System.Drawing.Size(990, 635)
        Me.dockMain.TabIndex = 13
        Me.dockMain.Theme = Me.VS2015LightTheme1
        '
        'NonFlickerSplitContainer1
        '
        Me.NonFlickerSplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NonFlickerSplitContainer1.Location = New System.Drawing.Point(0, 33)
        Me.NonFlickerSplitContainer1.Name = "NonFlickerSplitContainer1"
        Me.NonFlickerSplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'NonFlickerSplitContainer1.Panel1
        '
        Me.NonFlickerSplitContainer1.Panel1.Controls.Add(Me.FlowLayoutPanel1)
        Me.NonFlickerSplitContainer1.Size = New System.Drawing.Size(990, 635)
        Me.NonFlickerSplitContainer1.SplitterDistance = 80
        Me.NonFlickerSplitContainer1.TabIndex = 14
        Me.NonFlickerSplitContainer1.Visible = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.AutoScaleButton1)
        Me.FlowLayoutPanel1.Controls.Add(Me.Button1)
        Me.FlowLayoutPanel1.Controls.Add(Me.Button2)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(990, 80)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(41, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(159, 30)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Reports"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(206, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(136, 30)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Synchronize Now"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'tmrFlashOnActiveMuster
        '
        Me.tmrFlashOnActiveMuster.Interval = 3000
        '
        'AutoScaleButton1
        '
        Me.AutoScaleButton1.AutoScaleBorder = 0
        Me.AutoScaleButton1.Image = My.Resources.Resources.application_tile_horizontal
        Me.AutoScaleButton1.Location = New System.Drawing.Point(3, 3)
        Me.AutoScaleButton1.Name = "AutoScaleButton1"
        Me.AutoScaleButton1.Size = New System.Drawing.Size(32, 40)
        Me.AutoScaleButton1.TabIndex = 0
        Me.AutoScaleButton1.UseVisualStyleBackColor = True
        '
        'SynchronizeNowToolStripMenuItem
        '
        Me.SynchronizeNowToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SynchronizeNowToolStripMenuItem.Image = My.Resources.Resources.ic_server_disconnected
        Me.SynchronizeNowToolStripMenuItem.Name = "SynchronizeNowToolStripMenuItem"
        Me.SynchronizeNowToolStripMenuItem.Size = New System.Drawing.Size(207, 29)
        Me.SynchronizeNowToolStripMenuItem.Text = "Synchronize Now"
        '
        'frmMusterDashboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(990, 668)
        Me.Controls.Add(Me.dockMain)
        Me.Controls.Add(Me.NonFlickerSplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMusterDashboard"
        Me.Text = "XPressEntry Muster Dashboard"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.NonFlickerSplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.NonFlickerSplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NonFlickerSplitContainer1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuSettings As ToolStripMenuItem
    Friend WithEvents miChangeDatabase As ToolStripMenuItem
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ShowListsUpdateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents dockMain As WeifenLuo.WinFormsUI.Docking.DockPanel
    Friend WithEvents SynchronizeNowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MapViewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VS2015LightTheme1 As WeifenLuo.WinFormsUI.Docking.VS2015LightTheme
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NonFlickerSplitContainer1 As Ralvaria.Controls.NonFlickerSplitContainer
    Friend WithEvents AutoScaleButton1 As Ralvaria.Controls.AutoScaleButton
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents ReportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LogoutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tmrFlashOnActiveMuster As Timer
End Class
