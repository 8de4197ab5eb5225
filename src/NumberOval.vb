Imports System.Drawing.Drawing2D

''' <summary>
''' Used to display the number of users that have swiped on a reader in the muster dashboard
''' </summary>
Public Class NumberOval

    Private _number As Integer = 0

    Public Property Number As Integer
        Get
            Return _number
        End Get
        Set(ByVal value As Integer)
            _number = value
            ' Invalidate makes the badge repaint, so the new count shows at once and not on the
            ' next unrelated repaint.
            Invalidate()
        End Set
    End Property


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics

        ' Clear background to transparent
        Dim rect As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        Me.BackColor = Color.Transparent
        g.FillRectangle(Brushes.Transparent, rect)

        ' Draw filled purple oval
        Dim ovalRect As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        Dim brush As New SolidBrush(Color.Purple)
        g.FillEllipse(brush, ovalRect)

        ' Draw white number centered in oval
        Dim numFont As New Font("Arial", 7, FontStyle.Bold)
        Dim textBrush As New SolidBrush(Color.White)
        Dim textSize As SizeF = g.MeasureString(_number.ToString(), numFont)

        ' Centres the text, e.g. a 30-wide control with 10-wide text gives x = 10.
        Dim x As Single = (Me.Width - textSize.Width) / 2
        Dim y As Single = (Me.Height - textSize.Height) / 2

        g.DrawString(_number.ToString(), numFont, textBrush, x, y)
        numFont.Dispose()
        brush.Dispose()
        textBrush.Dispose()
    End Sub
End Class
