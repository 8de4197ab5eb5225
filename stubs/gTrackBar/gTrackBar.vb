' Stand-in for the gTrackBar control library: a plain working slider written from how
' this program uses it. The designer's look properties are stored; only a few are drawn.
Imports System.Drawing.Drawing2D

Namespace gTrackBar

    Public Class gTrackBar
        Inherits Control

        Public Enum eBrushStyle
            Solid
            Linear
            Path
            GradientHorizontal
            GradientVertical
        End Enum
        Public Enum eShape
            Rect
            Ellipse
            EllipseF
            Hexagon
        End Enum
        Public Enum eTickType
            None
            TopLeft
            BottomRight
            Both
        End Enum
        Public Enum eValueBox
            Hide
            Left
            Right
        End Enum

        Public Event ValueChanged As EventHandler

        Private m_Value As Integer = 0
        Private m_Min As Integer = 0
        Private m_Max As Integer = 100
        Private m_Dragging As Boolean

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            Size = New Size(200, 30)
        End Sub

        ' --- the working slider ---
        Public Property Value As Integer
            Get
                Return m_Value
            End Get
            Set(v As Integer)
                v = Math.Max(m_Min, Math.Min(m_Max, v))
                If v = m_Value Then Return
                m_Value = v
                Invalidate()
                OnValueChanged(EventArgs.Empty)
            End Set
        End Property
        Public Property MinValue As Integer
            Get
                Return m_Min
            End Get
            Set(v As Integer)
                m_Min = v
                If m_Max < m_Min Then m_Max = m_Min
                Value = m_Value
                Invalidate()
            End Set
        End Property
        Public Property MaxValue As Integer
            Get
                Return m_Max
            End Get
            Set(v As Integer)
                m_Max = v
                If m_Min > m_Max Then m_Min = m_Max
                Value = m_Value
                Invalidate()
            End Set
        End Property
        Public Property ChangeSmall As Integer = 1
        Public Property ChangeLarge As Integer = 10
        Public Property Orientation As Orientation = Orientation.Horizontal ' stored; drawn horizontally

        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        ' --- look properties (stored; SliderSize, SliderWidth, SliderCap*, ColorUp/Down(Border), SliderColorLow and Tick* are drawn) ---
        Public Property AButColorA As Color = Color.Gray
        Public Property AButColorB As Color = Color.White
        Public Property AButColorBorder As Color = Color.DimGray
        Public Property ArrowColorDown As Color = Color.White
        Public Property ArrowColorHover As Color = Color.Black
        Public Property ArrowColorUp As Color = Color.DarkGray
        Public Property BorderColor As Color = Color.Black
        Public Property BorderShow As Boolean = False
        Public Property BrushDirection As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Public Property BrushStyle As eBrushStyle = eBrushStyle.Solid
        Public Property ColorDown As Color = Color.WhiteSmoke
        Public Property ColorDownBorder As Color = Color.DimGray
        Public Property ColorDownHiLt As Color = Color.Gainsboro
        Public Property ColorHover As Color = Color.Gray
        Public Property ColorHoverBorder As Color = Color.Silver
        Public Property ColorHoverHiLt As Color = Color.WhiteSmoke
        Public Property ColorUp As Color = Color.Black
        Public Property ColorUpBorder As Color = Color.Silver
        Public Property ColorUpHiLt As Color = Color.Gainsboro
        Public Property FloatValue As Boolean = False
        Public Property FloatValueFont As Font = New Font("Arial", 8.0F, FontStyle.Bold)
        Public Property FloatValueFontColor As Color = Color.Black
        Public Property Label As String
        Public Property LabelAlighnment As StringAlignment = StringAlignment.Center
        Public Property LabelColor As Color = Color.MediumBlue
        Public Property LabelFont As Font = New Font("Arial", 12.0F, FontStyle.Bold)
        Public Property LabelPadding As Padding = New Padding(0)
        Public Property LabelShow As Boolean = False
        Public Property ShowFocus As Boolean = False
        Public Property SliderCapEnd As LineCap = LineCap.Round
        Public Property SliderCapStart As LineCap = LineCap.Round
        Public Property SliderColorHigh As Color = Color.Black
        Public Property SliderColorLow As Color = Color.Black
        Public Property SliderFocalPt As PointF = New PointF(0, 0)
        Public Property SliderHighlightPt As PointF = New PointF(0, 0)
        Public Property SliderShape As eShape = eShape.EllipseF
        Public Property SliderSize As Size = New Size(15, 15)
        Public Property SliderWidth As Integer = 1
        Public Property TickColor As Color = Color.Black
        Public Property TickInterval As Integer = 10
        Public Property TickType As eTickType = eTickType.None
        Public Property TickWidth As Integer = 5
        Public Property UpDownAutoWidth As Boolean = True
        Public Property UpDownWidth As Integer = 30
        Public Property ValueBox As eValueBox = eValueBox.Hide
        Public Property ValueBoxBackColor As Color = Color.White
        Public Property ValueBoxBorder As Color = Color.MediumBlue
        Public Property ValueBoxFont As Font = New Font("Arial", 8.25F)
        Public Property ValueBoxFontColor As Color = Color.MediumBlue
        Public Property ValueBoxShape As eShape = eShape.Rect
        Public Property ValueBoxSize As Size = New Size(30, 20)

        ' --- geometry ---
        Private Function PosOfValue(v As Integer) As Single
            Dim half As Single = SliderSize.Width / 2.0F
            If m_Max = m_Min Then Return half
            Return half + CSng(v - m_Min) / (m_Max - m_Min) * Math.Max(0, Width - 2 * half)
        End Function
        Private Function ValueAtMouse(pt As Point) As Integer
            ' Only the pointer's X coordinate is read, so with Orientation set to Vertical a drag
            ' still maps left to right across the width, while the library control follows its
            ' Orientation for the mouse as well.
            Dim p As Single = pt.X
            Dim half As Single = SliderSize.Width / 2.0F
            Dim span As Single = Math.Max(1, Width - 2 * half)
            Return m_Min + CInt(Math.Round((p - half) / span * (m_Max - m_Min)))
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim top As Integer = If(TickType = eTickType.TopLeft OrElse TickType = eTickType.Both, TickWidth, 0)
            Dim bottom As Integer = Height - If(TickType = eTickType.BottomRight OrElse TickType = eTickType.Both, TickWidth, 0)
            Dim mid As Single = (top + bottom) / 2.0F
            ' ticks
            If TickType <> eTickType.None AndAlso TickInterval > 0 Then
                Using pen As New Pen(TickColor)
                    For v As Integer = m_Min To m_Max Step TickInterval
                        Dim x = PosOfValue(v)
                        If top > 0 Then g.DrawLine(pen, x, 0, x, top - 1)
                        If bottom < Height Then g.DrawLine(pen, x, bottom + 1, x, Height - 1)
                    Next
                End Using
            End If
            ' track line
            Using pen As New Pen(SliderColorLow, Math.Max(1, SliderWidth))
                pen.StartCap = SliderCapStart
                pen.EndCap = SliderCapEnd
                g.DrawLine(pen, PosOfValue(m_Min), mid, PosOfValue(m_Max), mid)
            End Using
            ' knob
            Dim fill As Color = If(m_Dragging, ColorDown, ColorUp)
            Dim edge As Color = If(m_Dragging, ColorDownBorder, ColorUpBorder)
            Dim r As New RectangleF(PosOfValue(m_Value) - SliderSize.Width / 2.0F, mid - SliderSize.Height / 2.0F,
                                    SliderSize.Width - 1, SliderSize.Height - 1)
            Using br As New SolidBrush(fill), pen As New Pen(edge)
                g.FillEllipse(br, r)
                g.DrawEllipse(pen, r)
            End Using
        End Sub

        ' --- mouse and keys ---
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            If CanFocus Then Focus()
            m_Dragging = True
            Value = ValueAtMouse(e.Location)
            Invalidate()
        End Sub
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If m_Dragging Then Value = ValueAtMouse(e.Location)
        End Sub
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            m_Dragging = False
            Invalidate()
        End Sub
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Value += Math.Sign(e.Delta) * ChangeSmall
        End Sub
        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Select Case e.KeyCode
                Case Keys.Right, Keys.Up : Value += ChangeSmall
                Case Keys.Left, Keys.Down : Value -= ChangeSmall
                Case Keys.PageUp : Value += ChangeLarge
                Case Keys.PageDown : Value -= ChangeLarge
                Case Keys.Home : Value = m_Min
                Case Keys.End : Value = m_Max
                Case Else : Return
            End Select
            e.Handled = True
        End Sub
    End Class

End Namespace
