' Stand-in for the DockPanelSuite VS2015 light theme package (WeifenLuo.WinFormsUI.Docking.VS2015LightTheme).
' A small, plain theme written against DockPanelSuite 3.1.1's base classes: flat tabs and captions in the
' VS2015 light colours. Drag-docking indicators are not supplied (Mono turns drag-docking off).
Imports System.Drawing.Drawing2D

Namespace WeifenLuo.WinFormsUI.Docking

    Public Class VS2015LightTheme
        Inherits ThemeBase

        Public Sub New()
            ' ApplyTo copies this over the DockPanel's own value.
            ShowAutoHideContentOnHover = False
            Dim f As New StandInFactories()
            Extender.DockPaneStripFactory = f
            Extender.DockPaneCaptionFactory = f
            Extender.AutoHideStripFactory = f
            Extender.AutoHideWindowFactory = f
            Extender.DockWindowFactory = f
            Extender.DockPaneSplitterControlFactory = f
            Extender.WindowSplitterControlFactory = f
            Extender.PaneIndicatorFactory = f
            Extender.PanelIndicatorFactory = f
            Extender.DockOutlineFactory = f
            Extender.DockIndicatorFactory = f
        End Sub
    End Class

    ''' <summary>Colours and small drawing helpers shared by the stand-in controls.</summary>
    Friend Module StandInLook
        Public ReadOnly Back As Color = Color.FromArgb(238, 238, 242)
        Public ReadOnly Accent As Color = Color.FromArgb(0, 122, 204)
        Public ReadOnly Idle As Color = Color.FromArgb(204, 206, 219)
        Public ReadOnly Ink As Color = Color.FromArgb(30, 30, 30)
        Public Const GlyphSize As Integer = 12

        Public Function TextFormat(Optional center As Boolean = False) As StringFormat
            Dim sf As New StringFormat(StringFormatFlags.NoWrap)
            sf.LineAlignment = StringAlignment.Center
            sf.Alignment = If(center, StringAlignment.Center, StringAlignment.Near)
            sf.Trimming = StringTrimming.EllipsisCharacter
            Return sf
        End Function

        Public Sub DrawCross(g As Graphics, r As Rectangle, c As Color)
            Using p As New Pen(c, 1.6F)
                g.DrawLine(p, r.Left + 2, r.Top + 2, r.Right - 2, r.Bottom - 2)
                g.DrawLine(p, r.Left + 2, r.Bottom - 2, r.Right - 2, r.Top + 2)
            End Using
        End Sub

        ''' <summary>A pin: upright when the pane is docked, lying down when it is auto-hidden.</summary>
        Public Sub DrawPin(g As Graphics, r As Rectangle, c As Color, lying As Boolean)
            Using p As New Pen(c, 1.4F)
                Dim mx = r.Left + r.Width \ 2, my = r.Top + r.Height \ 2
                If lying Then
                    g.DrawRectangle(p, r.Left + 4, my - 3, 6, 5)
                    g.DrawLine(p, r.Left + 4, my - 5, r.Left + 4, my + 4)
                    g.DrawLine(p, r.Left, my, r.Left + 4, my)
                Else
                    g.DrawRectangle(p, mx - 3, r.Top + 1, 5, 6)
                    g.DrawLine(p, mx - 5, r.Top + 7, mx + 4, r.Top + 7)
                    g.DrawLine(p, mx, r.Top + 7, mx, r.Bottom)
                End If
            End Using
        End Sub
    End Module

    ''' <summary>All the factories the theme has to supply; the drag helpers return Nothing.</summary>
    Friend Class StandInFactories
        Implements DockPanelExtender.IDockPaneStripFactory, DockPanelExtender.IDockPaneCaptionFactory,
            DockPanelExtender.IAutoHideStripFactory, DockPanelExtender.IAutoHideWindowFactory,
            DockPanelExtender.IDockWindowFactory, DockPanelExtender.IDockPaneSplitterControlFactory,
            DockPanelExtender.IWindowSplitterControlFactory, DockPanelExtender.IPaneIndicatorFactory,
            DockPanelExtender.IPanelIndicatorFactory, DockPanelExtender.IDockOutlineFactory,
            DockPanelExtender.IDockIndicatorFactory

        Public Function CreateDockPaneStrip(pane As DockPane) As DockPaneStripBase Implements DockPanelExtender.IDockPaneStripFactory.CreateDockPaneStrip
            Return New StandInPaneStrip(pane)
        End Function

        Public Function CreateDockPaneCaption(pane As DockPane) As DockPaneCaptionBase Implements DockPanelExtender.IDockPaneCaptionFactory.CreateDockPaneCaption
            Return New StandInPaneCaption(pane)
        End Function

        Public Function CreateAutoHideStrip(panel As DockPanel) As AutoHideStripBase Implements DockPanelExtender.IAutoHideStripFactory.CreateAutoHideStrip
            Return New StandInAutoHideStrip(panel)
        End Function

        Public Function CreateAutoHideWindow(panel As DockPanel) As DockPanel.AutoHideWindowControl Implements DockPanelExtender.IAutoHideWindowFactory.CreateAutoHideWindow
            Return New StandInAutoHideWindow(panel)
        End Function

        Public Function CreateDockWindow(dockPanel As DockPanel, dockState As DockState) As DockWindow Implements DockPanelExtender.IDockWindowFactory.CreateDockWindow
            Return New StandInDockWindow(dockPanel, dockState)
        End Function

        Public Function CreatePaneSplitter(pane As DockPane) As DockPane.SplitterControlBase Implements DockPanelExtender.IDockPaneSplitterControlFactory.CreateSplitterControl
            Dim s As New DockPane.SplitterControlBase(pane)
            s.BackColor = Back
            Return s
        End Function

        Public Function CreateWindowSplitter(host As ISplitterHost) As SplitterBase Implements DockPanelExtender.IWindowSplitterControlFactory.CreateSplitterControl
            Return New StandInWindowSplitter(host)
        End Function

        Public Function CreatePaneIndicator(theme As ThemeBase) As DockPanel.IPaneIndicator Implements DockPanelExtender.IPaneIndicatorFactory.CreatePaneIndicator
            Return Nothing
        End Function

        Public Function CreatePanelIndicator(style As DockStyle, theme As ThemeBase) As DockPanel.IPanelIndicator Implements DockPanelExtender.IPanelIndicatorFactory.CreatePanelIndicator
            Return Nothing
        End Function

        Public Function CreateDockOutline() As DockOutlineBase Implements DockPanelExtender.IDockOutlineFactory.CreateDockOutline
            Return Nothing
        End Function

        Public Function CreateDockIndicator(dockDragHandler As DockPanel.DockDragHandler) As DockPanel.DockDragHandler.DockIndicator Implements DockPanelExtender.IDockIndicatorFactory.CreateDockIndicator
            Return Nothing
        End Function
    End Class

    ''' <summary>The tab strip of a pane: document tabs on top (with a close cross), tool window tabs below.</summary>
    Friend Class StandInPaneStrip
        Inherits DockPaneStripBase

        Public Sub New(pane As DockPane)
            MyBase.New(pane)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Back
        End Sub

        Private ReadOnly Property IsDocument As Boolean
            Get
                Return Appearance = DockPane.AppearanceStyle.Document
            End Get
        End Property

        Private Function HasClose(t As Tab) As Boolean
            Return IsDocument AndAlso t.Content.DockHandler.CloseButton AndAlso t.Content.DockHandler.CloseButtonVisible
        End Function

        ''' <summary>Tab rectangles, left to right, squeezed to fit when there are too many.</summary>
        Private Function TabRects() As List(Of Rectangle)
            Dim widths As New List(Of Integer)
            For Each t As Tab In Tabs
                widths.Add(TextRenderer.MeasureText(t.Content.DockHandler.TabText, Font).Width + 16 + If(HasClose(t), GlyphSize + 6, 0))
            Next
            Dim total = widths.Sum()
            ' Tabs that overflow are scaled down to share the strip, e.g. widths 200 and 100 on a
            ' 150-pixel strip become 100 and 50; DockPanelSuite's own VS2015 strip instead keeps
            ' tabs at full size, hides those that do not fit and lists every document in a
            ' drop-down.
            Dim scale = If(total > Width AndAlso total > 0, Width / total, 1.0)
            Dim rects As New List(Of Rectangle)
            Dim x = 0
            For Each w In widths
                Dim sw = CInt(Math.Floor(w * scale))
                rects.Add(New Rectangle(x, 0, sw, Height - 2))
                x += sw
            Next
            Return rects
        End Function

        Private Function CloseRect(r As Rectangle) As Rectangle
            Return New Rectangle(r.Right - GlyphSize - 6, r.Top + (r.Height - GlyphSize) \ 2, GlyphSize, GlyphSize)
        End Function

        Private Function HitClose(p As Point) As Integer
            Dim rects = TabRects()
            For i = 0 To rects.Count - 1
                If HasClose(Tabs(i)) AndAlso CloseRect(rects(i)).Contains(p) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Function MeasureHeight() As Integer
            If Not IsDocument AndAlso Tabs.Count <= 1 Then Return 0
            Return Font.Height + 10
        End Function

        Protected Overrides Sub EnsureTabVisible(content As IDockContent)
            Invalidate() ' every tab is always on screen (they shrink to fit)
        End Sub

        Protected Overrides Function HitTest(point As Point) As Integer
            Dim rects = TabRects()
            For i = 0 To rects.Count - 1
                If rects(i).Contains(point) Then Return i
            Next
            Return -1
        End Function

        Public Overrides Function GetOutline(index As Integer) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim rects = TabRects()
            If index >= 0 AndAlso index < rects.Count Then path.AddRectangle(RectangleToScreen(rects(index)))
            Return path
        End Function

        Protected Overrides Function GetTabBounds(tab As Tab) As Rectangle
            Dim i = Tabs.IndexOf(tab)
            Dim rects = TabRects()
            Return If(i >= 0 AndAlso i < rects.Count, rects(i), Rectangle.Empty)
        End Function

        Protected Overrides Function MouseDownActivateTest(e As MouseEventArgs) As Boolean
            Return HitClose(e.Location) < 0
        End Function

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left Then
                Dim i = HitClose(e.Location)
                If i >= 0 Then TryCloseTab(i)
            End If
        End Sub

        Protected Overrides Sub OnRefreshChanges()
            Invalidate()
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H203 Then Return ' double-click would float the pane, and Mono cannot dock it back
            MyBase.WndProc(m)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            g.Clear(Back)
            Dim rects = TabRects()
            Dim active = DockPane.ActiveContent
            Using sf = TextFormat(Not IsDocument)
                For i = 0 To rects.Count - 1
                    Dim t = Tabs(i), r = rects(i)
                    Dim isActive = t.Content Is active
                    Dim fill = Back, fore = Ink
                    If IsDocument AndAlso isActive Then
                        fill = If(DockPane.IsActiveDocumentPane OrElse DockPane.IsActivated, Accent, Idle)
                        fore = If(fill = Accent, Color.White, Ink)
                    ElseIf isActive Then
                        fill = Color.White : fore = Accent
                    End If
                    Using b As New SolidBrush(fill) : g.FillRectangle(b, r) : End Using
                    Dim tr As New Rectangle(r.X + 8, r.Y, r.Width - 16 - If(HasClose(t), GlyphSize + 6, 0), r.Height)
                    Using b As New SolidBrush(fore) : g.DrawString(t.Content.DockHandler.TabText, Font, b, tr, sf) : End Using
                    If HasClose(t) Then DrawCross(g, CloseRect(r), fore)
                Next
            End Using
            If IsDocument Then
                Using b As New SolidBrush(If(DockPane.IsActiveDocumentPane, Accent, Idle))
                    g.FillRectangle(b, 0, Height - 2, Width, 2)
                End Using
            End If
        End Sub
    End Class

    ''' <summary>The caption of a docked or auto-hidden tool window pane, with close and pin buttons.</summary>
    Friend Class StandInPaneCaption
        Inherits DockPaneCaptionBase

        Public Sub New(pane As DockPane)
            MyBase.New(pane)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Back
        End Sub

        Private ReadOnly Property CloseRect As Rectangle
            Get
                Return New Rectangle(Width - GlyphSize - 6, (Height - GlyphSize) \ 2, GlyphSize, GlyphSize)
            End Get
        End Property

        Private ReadOnly Property PinRect As Rectangle
            Get
                Return New Rectangle(Width - 2 * GlyphSize - 12, (Height - GlyphSize) \ 2, GlyphSize, GlyphSize)
            End Get
        End Property

        Private ReadOnly Property ShowClose As Boolean
            Get
                Dim c = DockPane.ActiveContent
                Return c IsNot Nothing AndAlso c.DockHandler.CloseButton AndAlso c.DockHandler.CloseButtonVisible
            End Get
        End Property

        Private ReadOnly Property ShowPin As Boolean
            Get
                Select Case DockPane.DockState
                    Case DockState.DockLeft, DockState.DockRight, DockState.DockTop, DockState.DockBottom,
                         DockState.DockLeftAutoHide, DockState.DockRightAutoHide, DockState.DockTopAutoHide, DockState.DockBottomAutoHide
                        Return DockPane.IsDockStateValid(DockHelper.ToggleAutoHideState(DockPane.DockState))
                End Select
                Return False
            End Get
        End Property

        Protected Overrides Function MeasureHeight() As Integer
            Return Font.Height + 8
        End Function

        Protected Overrides Sub OnRefreshChanges()
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left Then Return
            If ShowClose AndAlso CloseRect.Contains(e.Location) Then
                DockPane.CloseActiveContent()
            ElseIf ShowPin AndAlso PinRect.Contains(e.Location) Then
                DockPane.DockState = DockHelper.ToggleAutoHideState(DockPane.DockState)
            End If
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H203 Then Return ' a floated pane cannot dock back under Mono
            MyBase.WndProc(m)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim active = DockPane.IsActivated
            Dim fore = If(active, Color.White, Ink)
            g.Clear(If(active, Accent, Back))
            Dim right = Width - 6 - If(ShowClose, GlyphSize + 6, 0) - If(ShowPin, GlyphSize + 6, 0)
            Using sf = TextFormat(), b As New SolidBrush(fore)
                g.DrawString(If(DockPane.CaptionText, ""), Font, b, New Rectangle(6, 0, Math.Max(0, right - 6), Height), sf)
            End Using
            If ShowClose Then DrawCross(g, CloseRect, fore)
            If ShowPin Then DrawPin(g, PinRect, fore, DockPane.IsAutoHide)
        End Sub
    End Class

    ''' <summary>The strips along the DockPanel's edges that hold the tabs of auto-hidden panes.</summary>
    Friend Class StandInAutoHideStrip
        Inherits AutoHideStripBase

        Private Shared ReadOnly States As DockState() = {DockState.DockTopAutoHide, DockState.DockBottomAutoHide, DockState.DockLeftAutoHide, DockState.DockRightAutoHide}

        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Back
        End Sub

        ''' <summary>Every auto-hide tab with its rectangle, pane after pane along each edge.</summary>
        Private Function TabRects() As List(Of KeyValuePair(Of Tab, Rectangle))
            Dim list As New List(Of KeyValuePair(Of Tab, Rectangle))
            For Each state In States
                Dim strip = GetTabStripRectangle(state)
                Dim vertical = state = DockState.DockLeftAutoHide OrElse state = DockState.DockRightAutoHide
                Dim pos = 0
                For Each pane As Pane In GetPanes(state)
                    For Each t As Tab In pane.AutoHideTabs
                        Dim len = TextRenderer.MeasureText(t.Content.DockHandler.TabText, Font).Width + 16
                        Dim r = If(vertical, New Rectangle(strip.X, strip.Y + pos, strip.Width, len),
                                             New Rectangle(strip.X + pos, strip.Y, len, strip.Height))
                        list.Add(New KeyValuePair(Of Tab, Rectangle)(t, r))
                        pos += len + 4
                    Next
                    pos += 8
                Next
            Next
            Return list
        End Function

        Protected Overrides Function MeasureHeight() As Integer
            Return Font.Height + 10
        End Function

        Protected Overrides Function HitTest(point As Point) As IDockContent
            For Each kv In TabRects()
                If kv.Value.Contains(point) Then Return kv.Key.Content
            Next
            Return Nothing
        End Function

        Protected Overrides Function GetTabBounds(tab As Tab) As Rectangle
            For Each kv In TabRects()
                If kv.Key Is tab Then Return kv.Value
            Next
            Return Rectangle.Empty
        End Function

        Protected Overrides Sub OnRefreshChanges()
            Invalidate()
        End Sub

        ' The base shapes this full-panel control with Region, which Mono ignores: stay behind the
        ' docked windows so that only the uncovered edges (where the tabs are) show and take clicks.
        Private Sub KeepAtBack()
            If Parent IsNot Nothing AndAlso Parent.Controls.GetChildIndex(Me) <> Parent.Controls.Count - 1 Then SendToBack()
        End Sub

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            KeepAtBack()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            KeepAtBack()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            g.Clear(Back)
            Dim lineW = DockPanel.Theme.Measures.AutoHideTabLineWidth
            Using sf = TextFormat(True)
                For Each kv In TabRects()
                    Dim r = kv.Value
                    Dim isActive = kv.Key.Content Is DockPanel.ActiveAutoHideContent
                    Dim fore = If(isActive, Accent, Ink)
                    Dim state = kv.Key.Content.DockHandler.DockState
                    Dim bar As Rectangle
                    Select Case state
                        Case DockState.DockLeftAutoHide : bar = New Rectangle(r.X, r.Y, lineW, r.Height)
                        Case DockState.DockRightAutoHide : bar = New Rectangle(r.Right - lineW, r.Y, lineW, r.Height)
                        Case DockState.DockTopAutoHide : bar = New Rectangle(r.X, r.Y, r.Width, lineW)
                        Case Else : bar = New Rectangle(r.X, r.Bottom - lineW, r.Width, lineW)
                    End Select
                    Using b As New SolidBrush(If(isActive, Accent, Idle)) : g.FillRectangle(b, bar) : End Using
                    Using b As New SolidBrush(fore)
                        If state = DockState.DockLeftAutoHide OrElse state = DockState.DockRightAutoHide Then
                            ' Turn the text a quarter clockwise so it runs down the strip.
                            Dim saved = g.Save()
                            Dim textW = r.Width - lineW
                            Dim left = If(state = DockState.DockLeftAutoHide, r.X + lineW, r.X)
                            g.TranslateTransform(left + textW, r.Y)
                            g.RotateTransform(90)
                            g.DrawString(kv.Key.Content.DockHandler.TabText, Font, b, New RectangleF(0, 0, r.Height, textW), sf)
                            g.Restore(saved)
                        Else
                            Dim tr = If(state = DockState.DockTopAutoHide, New Rectangle(r.X, r.Y + lineW, r.Width, r.Height - lineW),
                                                                          New Rectangle(r.X, r.Y, r.Width, r.Height - lineW))
                            g.DrawString(kv.Key.Content.DockHandler.TabText, Font, b, tr, sf)
                        End If
                    End Using
                Next
            End Using
        End Sub
    End Class

    ''' <summary>The panel an auto-hidden pane slides out in: splitter on the inner side, pane in the rest.</summary>
    Friend Class StandInAutoHideWindow
        Inherits DockPanel.AutoHideWindowControl

        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
            BackColor = Idle
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            Dim side As DockStyle
            Select Case DockState
                Case DockState.DockLeftAutoHide : side = DockStyle.Right
                Case DockState.DockRightAutoHide : side = DockStyle.Left
                Case DockState.DockTopAutoHide : side = DockStyle.Bottom
                Case DockState.DockBottomAutoHide : side = DockStyle.Top
                Case Else : side = DockStyle.None
            End Select
            If m_splitter IsNot Nothing AndAlso side <> DockStyle.None AndAlso m_splitter.Dock <> side Then m_splitter.Dock = side
            MyBase.OnLayout(levent)
            If ActivePane IsNot Nothing Then ActivePane.Bounds = DisplayingRectangle
        End Sub
    End Class

    ''' <summary>DockWindow's own constructor is Protected Friend; the base lays out its panes.</summary>
    Friend Class StandInDockWindow
        Inherits DockWindow

        Public Sub New(dockPanel As DockPanel, dockState As DockState)
            MyBase.New(dockPanel, dockState)
            BackColor = Back
        End Sub
    End Class

    ''' <summary>The splitter on the inner side of a dock window or of the auto-hide window.</summary>
    Friend Class StandInWindowSplitter
        Inherits SplitterBase

        Private ReadOnly _host As ISplitterHost

        Public Sub New(host As ISplitterHost)
            _host = host
            BackColor = Back
        End Sub

        Protected Overrides ReadOnly Property SplitterSize As Integer
            Get
                Dim m = _host.DockPanel.Theme.Measures
                Return If(_host.IsDockWindow, m.SplitterSize, m.AutoHideSplitterSize)
            End Get
        End Property

        Protected Overrides Sub StartDrag()
            Dim source = TryCast(_host, ISplitterDragSource)
            If source IsNot Nothing AndAlso Parent IsNot Nothing Then _host.DockPanel.BeginDrag(source, Parent.RectangleToScreen(Bounds))
        End Sub
    End Class

End Namespace
