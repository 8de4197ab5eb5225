<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMusterMapView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMusterMapView))
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.panelPicture = New System.Windows.Forms.Panel()
        Me.pnlMap = New Ralvaria.Controls.CustomPanel()
        Me.pbMapImage = New System.Windows.Forms.PictureBox()
        Me.pnlMapControlMain = New System.Windows.Forms.Panel()
        Me.pnlMapControls = New System.Windows.Forms.Panel()
        Me.lblPercentage = New System.Windows.Forms.Label()
        Me.picFullScreen = New System.Windows.Forms.PictureBox()
        Me.TrackBarZoom = New gTrackBar.gTrackBar()
        Me.btnShowDetailsView = New System.Windows.Forms.Button()
        Me.Panel5.SuspendLayout()
        Me.panelPicture.SuspendLayout()
        Me.pnlMap.SuspendLayout()
        CType(Me.pbMapImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMapControlMain.SuspendLayout()
        Me.pnlMapControls.SuspendLayout()
        CType(Me.picFullScreen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel5
        '
        Me.Panel5.AutoSize = True
        Me.Panel5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.panelPicture)
        Me.Panel5.Controls.Add(Me.pnlMapControlMain)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(691, 479)
        Me.Panel5.TabIndex = 10
        '
        'panelPicture
        '
        Me.panelPicture.AutoScroll = True
        Me.panelPicture.BackColor = System.Drawing.SystemColors.Window
        Me.panelPicture.Controls.Add(Me.pnlMap)
        Me.panelPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelPicture.Location = New System.Drawing.Point(0, 32)
        Me.panelPicture.Name = "panelPicture"
        Me.panelPicture.Size = New System.Drawing.Size(689, 445)
        Me.panelPicture.TabIndex = 2
        '
        'pnlMap
        '
        Me.pnlMap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMap.AutoScroll = True
        Me.pnlMap.Controls.Add(Me.pbMapImage)
        Me.pnlMap.Location = New System.Drawing.Point(2, 0)
        Me.pnlMap.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlMap.Name = "pnlMap"
        Me.pnlMap.Size = New System.Drawing.Size(685, 443)
        Me.pnlMap.TabIndex = 416
        '
        'pbMapImage
        '
        Me.pbMapImage.BackColor = System.Drawing.Color.White
        Me.pbMapImage.ImageLocation = ""
        Me.pbMapImage.InitialImage = Nothing
        Me.pbMapImage.Location = New System.Drawing.Point(2, 2)
        Me.pbMapImage.Margin = New System.Windows.Forms.Padding(2)
        Me.pbMapImage.Name = "pbMapImage"
        Me.pbMapImage.Size = New System.Drawing.Size(125, 125)
        Me.pbMapImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbMapImage.TabIndex = 12
        Me.pbMapImage.TabStop = False
        '
        'pnlMapControlMain
        '
        Me.pnlMapControlMain.BackColor = System.Drawing.Color.LightGray
        Me.pnlMapControlMain.Controls.Add(Me.pnlMapControls)
        Me.pnlMapControlMain.Controls.Add(Me.btnShowDetailsView)
        Me.pnlMapControlMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMapControlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMapControlMain.Name = "pnlMapControlMain"
        Me.pnlMapControlMain.Size = New System.Drawing.Size(689, 32)
        Me.pnlMapControlMain.TabIndex = 1
        '
        'pnlMapControls
        '
        Me.pnlMapControls.Controls.Add(Me.lblPercentage)
        Me.pnlMapControls.Controls.Add(Me.picFullScreen)
        Me.pnlMapControls.Controls.Add(Me.TrackBarZoom)
        Me.pnlMapControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMapControls.Location = New System.Drawing.Point(0, 0)
        Me.pnlMapControls.Name = "pnlMapControls"
        Me.pnlMapControls.Size = New System.Drawing.Size(614, 32)
        Me.pnlMapControls.TabIndex = 399
        '
        'lblPercentage
        '
        Me.lblPercentage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercentage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercentage.Location = New System.Drawing.Point(566, 6)
        Me.lblPercentage.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblPercentage.Name = "lblPercentage"
        Me.lblPercentage.Size = New System.Drawing.Size(46, 20)
        Me.lblPercentage.TabIndex = 416
        Me.lblPercentage.Text = "100%"
        Me.lblPercentage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picFullScreen
        '
        Me.picFullScreen.Image = CType(resources.GetObject("picFullScreen.Image"), System.Drawing.Image)
        Me.picFullScreen.Location = New System.Drawing.Point(8, 6)
        Me.picFullScreen.Margin = New System.Windows.Forms.Padding(2)
        Me.picFullScreen.Name = "picFullScreen"
        Me.picFullScreen.Size = New System.Drawing.Size(20, 20)
        Me.picFullScreen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFullScreen.TabIndex = 400
        Me.picFullScreen.TabStop = False
        '
        'TrackBarZoom
        '
        Me.TrackBarZoom.AButColorA = System.Drawing.Color.Gray
        Me.TrackBarZoom.AButColorB = System.Drawing.Color.White
        Me.TrackBarZoom.AButColorBorder = System.Drawing.Color.DimGray
        Me.TrackBarZoom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBarZoom.ArrowColorDown = System.Drawing.Color.White
        Me.TrackBarZoom.ArrowColorHover = System.Drawing.Color.Black
        Me.TrackBarZoom.ArrowColorUp = System.Drawing.Color.DarkGray
        Me.TrackBarZoom.BackColor = System.Drawing.Color.Transparent
        Me.TrackBarZoom.BorderColor = System.Drawing.Color.Black
        Me.TrackBarZoom.BorderShow = False
        Me.TrackBarZoom.BrushDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.TrackBarZoom.BrushStyle = gTrackBar.gTrackBar.eBrushStyle.GradientHorizontal
        Me.TrackBarZoom.ChangeLarge = 25
        Me.TrackBarZoom.ChangeSmall = 5
        Me.TrackBarZoom.ColorDown = System.Drawing.Color.WhiteSmoke
        Me.TrackBarZoom.ColorDownBorder = System.Drawing.Color.DimGray
        Me.TrackBarZoom.ColorDownHiLt = System.Drawing.Color.Gainsboro
        Me.TrackBarZoom.ColorHover = System.Drawing.Color.Gray
        Me.TrackBarZoom.ColorHoverBorder = System.Drawing.Color.Silver
        Me.TrackBarZoom.ColorHoverHiLt = System.Drawing.Color.WhiteSmoke
        Me.TrackBarZoom.ColorUp = System.Drawing.Color.Black
        Me.TrackBarZoom.ColorUpBorder = System.Drawing.Color.Silver
        Me.TrackBarZoom.ColorUpHiLt = System.Drawing.Color.Gainsboro
        Me.TrackBarZoom.FloatValue = False
        Me.TrackBarZoom.FloatValueFont = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TrackBarZoom.FloatValueFontColor = System.Drawing.Color.Black
        Me.TrackBarZoom.Label = Nothing
        Me.TrackBarZoom.LabelAlighnment = System.Drawing.StringAlignment.Center
        Me.TrackBarZoom.LabelColor = System.Drawing.Color.MediumBlue
        Me.TrackBarZoom.LabelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TrackBarZoom.LabelPadding = New System.Windows.Forms.Padding(0)
        Me.TrackBarZoom.LabelShow = False
        Me.TrackBarZoom.Location = New System.Drawing.Point(38, 6)
        Me.TrackBarZoom.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TrackBarZoom.MaxValue = 200
        Me.TrackBarZoom.MinValue = 0
        Me.TrackBarZoom.Name = "TrackBarZoom"
        Me.TrackBarZoom.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TrackBarZoom.ShowFocus = False
        Me.TrackBarZoom.Size = New System.Drawing.Size(531, 20)
        Me.TrackBarZoom.SliderCapEnd = System.Drawing.Drawing2D.LineCap.Round
        Me.TrackBarZoom.SliderCapStart = System.Drawing.Drawing2D.LineCap.Round
        Me.TrackBarZoom.SliderColorHigh = System.Drawing.Color.Black
        Me.TrackBarZoom.SliderColorLow = System.Drawing.Color.Black
        Me.TrackBarZoom.SliderFocalPt = CType(resources.GetObject("TrackBarZoom.SliderFocalPt"), System.Drawing.PointF)
        Me.TrackBarZoom.SliderHighlightPt = CType(resources.GetObject("TrackBarZoom.SliderHighlightPt"), System.Drawing.PointF)
        Me.TrackBarZoom.SliderShape = gTrackBar.gTrackBar.eShape.EllipseF
        Me.TrackBarZoom.SliderSize = New System.Drawing.Size(15, 15)
        Me.TrackBarZoom.SliderWidth = 1
        Me.TrackBarZoom.TabIndex = 399
        Me.TrackBarZoom.TabStop = False
        Me.TrackBarZoom.TickColor = System.Drawing.Color.Black
        Me.TrackBarZoom.TickInterval = 15
        Me.TrackBarZoom.TickType = gTrackBar.gTrackBar.eTickType.BottomRight
        Me.TrackBarZoom.TickWidth = 5
        Me.TrackBarZoom.UpDownAutoWidth = True
        Me.TrackBarZoom.UpDownWidth = 30
        Me.TrackBarZoom.Value = 100
        Me.TrackBarZoom.ValueBox = gTrackBar.gTrackBar.eValueBox.Hide
        Me.TrackBarZoom.ValueBoxBackColor = System.Drawing.Color.White
        Me.TrackBarZoom.ValueBoxBorder = System.Drawing.Color.MediumBlue
        Me.TrackBarZoom.ValueBoxFont = New System.Drawing.Font("Arial", 8.25!)
        Me.TrackBarZoom.ValueBoxFontColor = System.Drawing.Color.MediumBlue
        Me.TrackBarZoom.ValueBoxShape = gTrackBar.gTrackBar.eShape.Hexagon
        Me.TrackBarZoom.ValueBoxSize = New System.Drawing.Size(30, 20)
        '
        'btnShowDetailsView
        '
        Me.btnShowDetailsView.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnShowDetailsView.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnShowDetailsView.Location = New System.Drawing.Point(614, 0)
        Me.btnShowDetailsView.Name = "btnShowDetailsView"
        Me.btnShowDetailsView.Size = New System.Drawing.Size(75, 32)
        Me.btnShowDetailsView.TabIndex = 417
        Me.btnShowDetailsView.Text = "Details"
        Me.btnShowDetailsView.UseVisualStyleBackColor = True
        '
        'frmMapsViewClient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(691, 479)
        Me.Controls.Add(Me.Panel5)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMapsViewClient"
        Me.Text = "Map Views Client"
        Me.Panel5.ResumeLayout(False)
        Me.panelPicture.ResumeLayout(False)
        Me.pnlMap.ResumeLayout(False)
        Me.pnlMap.PerformLayout()
        CType(Me.pbMapImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMapControlMain.ResumeLayout(False)
        Me.pnlMapControls.ResumeLayout(False)
        CType(Me.picFullScreen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel5 As Panel
    Friend WithEvents panelPicture As Panel
    Friend WithEvents pnlMap As Ralvaria.Controls.CustomPanel
    Friend WithEvents pbMapImage As PictureBox
    Friend WithEvents pnlMapControlMain As Panel
    Friend WithEvents pnlMapControls As Panel
    Friend WithEvents lblPercentage As Label
    Friend WithEvents picFullScreen As PictureBox
    Friend WithEvents TrackBarZoom As gTrackBar.gTrackBar
    Friend WithEvents btnShowDetailsView As Button
End Class
