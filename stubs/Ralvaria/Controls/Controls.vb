' Stand-in for the maker's controls library (Ralvaria.Controls): double-buffered containers and a button that fits its image.
Namespace Ralvaria.Controls

    Public Class CustomPanel
        Inherits Panel
        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub
    End Class

    Public Class NonFlickerSplitContainer
        Inherits SplitContainer
        Public Sub New()
            DoubleBuffered = True
        End Sub
    End Class

    ''' <summary>Draws its Image scaled to the button, inset by AutoScaleBorder pixels.</summary>
    Public Class AutoScaleButton
        Inherits Button
        Private m_image As Image
        Public Property AutoScaleBorder As Integer

        Public Shadows Property Image As Image
            Get
                Return m_image
            End Get
            Set(value As Image)
                m_image = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If m_image Is Nothing Then Return
            Dim r = Rectangle.Inflate(ClientRectangle, -AutoScaleBorder - 3, -AutoScaleBorder - 3)
            Dim scale = Math.Min(r.Width / m_image.Width, r.Height / m_image.Height)
            Dim sz As New Size(CInt(m_image.Width * scale), CInt(m_image.Height * scale))
            e.Graphics.DrawImage(m_image, New Rectangle(r.X + (r.Width - sz.Width) \ 2, r.Y + (r.Height - sz.Height) \ 2, sz.Width, sz.Height))
        End Sub
    End Class
End Namespace
