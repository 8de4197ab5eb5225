' Stand-in for the maker's map drawing library (Ralvaria.Mapping): draws a map with its boxes and points.
Imports System.Drawing.Drawing2D

Namespace Ralvaria.Mapping

    ''' <summary>
    ''' One map image plus what is drawn on it. Positions are map pixels; iOriginX/iOriginY shift them.
    ''' The drawn picture is the map scaled by the zoom percent.
    ''' </summary>
    Public Class MapInformation
        Public Property iWidth As Integer
        Public Property iHeight As Integer
        Public Property iOriginX As Integer
        Public Property iOriginY As Integer
        Public Property bShowRefPointsOnMap As Boolean
        Public Property refPoints As New Dictionary(Of Integer, ReferencePoint)
        Public Property lstMapZoneRect As New List(Of MapZoneRect)
        Public Property lstMapPointNames As New List(Of MapPointNames)

        Private m_imgOriginal As Image
        Private m_iZoomPercent As Integer = 100

        ''' <summary>Keeps a copy of the map image (the caller's may lose its stream) and takes its size.</summary>
        Public Sub SetOriginalImage(img As Image)
            If m_imgOriginal IsNot Nothing Then m_imgOriginal.Dispose()
            m_imgOriginal = Nothing
            If img Is Nothing Then Return
            Try
                m_imgOriginal = New Bitmap(img)
            Catch ex As Exception
                m_imgOriginal = img
            End Try
            iWidth = img.Width
            iHeight = img.Height
        End Sub

        ''' <summary>Remembers the zoom used for drawing and hit detection (at least 1%).</summary>
        Public Sub ZoomImage(iPercent As Integer)
            m_iZoomPercent = Math.Max(1, iPercent)
        End Sub

        ''' <summary>
        ''' Draws the map at iPercent with boxes (in ascending z order), named points, optional reference
        ''' points and sText (top left, if any) into a new bitmap shown by the picture box.
        ''' </summary>
        Public Sub UpdateMap(panel As Control, pictureBox As PictureBox, iPercent As Integer, sText As String)
            ZoomImage(iPercent)
            Dim z As Single = m_iZoomPercent / 100.0F
            Dim bmp As New Bitmap(Math.Max(1, CInt(Math.Round(Math.Max(iWidth, 1) * z))),
                                  Math.Max(1, CInt(Math.Round(Math.Max(iHeight, 1) * z))))
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.InterpolationMode = InterpolationMode.HighQualityBilinear
                If m_imgOriginal IsNot Nothing Then g.DrawImage(m_imgOriginal, 0, 0, bmp.Width, bmp.Height)

                Dim fontFamily = Drawing.FontFamily.GenericSansSerif
                Using fontName As New Font(fontFamily, Math.Max(7.0F, 9 * z), FontStyle.Regular, GraphicsUnit.Point),
                      fontCount As New Font(fontFamily, Math.Max(8.0F, 14 * z), FontStyle.Bold, GraphicsUnit.Point)
                    For Each zr In lstMapZoneRect.OrderBy(Function(r) r.iZOrder)
                        DrawZoneRect(g, zr, z, fontName, fontCount)
                    Next
                    For Each mpn In lstMapPointNames
                        DrawPointName(g, mpn, z, fontName)
                    Next
                    If bShowRefPointsOnMap Then
                        For Each kv In refPoints
                            Dim p = ToPicture(kv.Value.point, z)
                            Using pen As New Pen(Color.Magenta, 2)
                                g.DrawLine(pen, p.X - 8, p.Y, p.X + 8, p.Y)
                                g.DrawLine(pen, p.X, p.Y - 8, p.X, p.Y + 8)
                            End Using
                            g.DrawString("R" & kv.Key, fontName, Brushes.Magenta, p.X + 4, p.Y + 4)
                        Next
                    End If
                    If Not String.IsNullOrEmpty(sText) Then
                        Dim sz = g.MeasureString(sText, fontCount)
                        Using br As New SolidBrush(Color.FromArgb(200, Color.White))
                            g.FillRectangle(br, 2, 2, sz.Width, sz.Height)
                        End Using
                        g.DrawString(sText, fontCount, Brushes.Black, 2, 2)
                    End If
                End Using
            End Using

            Dim old = pictureBox.Image
            pictureBox.Image = bmp
            If old IsNot Nothing AndAlso old IsNot m_imgOriginal Then old.Dispose()
            If panel IsNot Nothing Then panel.Invalidate()
        End Sub

        Private Sub DrawZoneRect(g As Graphics, zr As MapZoneRect, z As Single, fontName As Font, fontCount As Font)
            Dim b = zr.GetBounds()
            Dim p = ToPicture(b.Location, z)
            Dim rc As New RectangleF(p.X, p.Y, Math.Max(b.Width * z, 1), Math.Max(b.Height * z, 1))
            Dim cFill = zr.nameBgColor
            Dim cText = If(zr.nameTextColor.A = 0, Color.Black, zr.nameTextColor)
            If zr.Blink Then
                ' Inverted colours and a thick yellow/red frame.
                cFill = Color.FromArgb(255, cText)
                cText = If(zr.nameBgColor.A = 0, Color.White, Color.FromArgb(255, zr.nameBgColor))
            End If
            Using br As New SolidBrush(cFill)
                g.FillRectangle(br, rc)
            End Using
            If zr.Blink Then
                Using penOuter As New Pen(Color.Red, 6), penInner As New Pen(Color.Yellow, 3)
                    g.DrawRectangle(penOuter, rc.X, rc.Y, rc.Width, rc.Height)
                    g.DrawRectangle(penInner, rc.X, rc.Y, rc.Width, rc.Height)
                End Using
            Else
                Using pen As New Pen(cText, 1)
                    g.DrawRectangle(pen, rc.X, rc.Y, rc.Width, rc.Height)
                End Using
            End If
            ' Name and count at the top, so boxes drawn inside a bigger box do not hide its count.
            Using sf As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near,
                                                  .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.LineLimit},
                  brText As New SolidBrush(cText)
                Dim hName = Math.Min(rc.Height / 2, fontName.GetHeight(g) + 4)
                g.DrawString(zr.Name, fontName, brText, New RectangleF(rc.X, rc.Y + 2, rc.Width, hName), sf)
                g.DrawString(zr.count.ToString(), fontCount, brText, New RectangleF(rc.X, rc.Y + 2 + hName, rc.Width, rc.Height - hName - 2), sf)
            End Using
        End Sub

        Private Sub DrawPointName(g As Graphics, mpn As MapPointNames, z As Single, fontName As Font)
            Dim p = ToPicture(mpn.point, z)
            Dim r As Single = Math.Max(4, 6 * z)
            Dim cText = If(mpn.nameTextColor.A = 0, Color.Black, mpn.nameTextColor)
            Using brDot As New SolidBrush(If(mpn.Blink, Color.Red, cText))
                g.FillEllipse(brDot, p.X - r, p.Y - r, 2 * r, 2 * r)
            End Using
            If mpn.Blink Then
                Using pen As New Pen(Color.Yellow, 3)
                    g.DrawEllipse(pen, p.X - r - 3, p.Y - r - 3, 2 * r + 6, 2 * r + 6)
                End Using
            End If
            Dim sz = g.MeasureString(mpn.name, fontName)
            Dim rcLabel As New RectangleF(p.X + r + 3, p.Y - sz.Height / 2, sz.Width, sz.Height)
            Using brBg As New SolidBrush(If(mpn.Blink, Color.Yellow, mpn.nameBgColor)), brText As New SolidBrush(cText)
                g.FillRectangle(brBg, rcLabel)
                g.DrawString(mpn.name, fontName, brText, rcLabel.Location)
            End Using
        End Sub

        Private Function ToPicture(pt As PointF, z As Single) As PointF
            Return New PointF((pt.X + iOriginX) * z, (pt.Y + iOriginY) * z)
        End Function

        ''' <summary>
        ''' Sets the zoom that shows the whole map in the panel's client area (within the trackbar's
        ''' MinValue..MaxValue, at least 1) on the trackbar, and draws at it.
        ''' </summary>
        Public Sub MaximizeMapInPanel(trackBar As Object, pictureBox As PictureBox, panel As Control)
            Dim iPercent As Integer = m_iZoomPercent
            If panel IsNot Nothing AndAlso iWidth > 0 AndAlso iHeight > 0 Then
                Dim sz = panel.ClientSize
                Dim sc = TryCast(panel, ScrollableControl)
                If sc IsNot Nothing Then
                    ' Measure as if no scroll bars were shown, and scroll back to the top left.
                    If sc.VerticalScroll.Visible Then sz.Width += SystemInformation.VerticalScrollBarWidth
                    If sc.HorizontalScroll.Visible Then sz.Height += SystemInformation.HorizontalScrollBarHeight
                    sc.AutoScrollPosition = New Point(0, 0)
                End If
                Dim iMarginX = 2 * Math.Max(0, pictureBox.Left) + pictureBox.Margin.Horizontal
                Dim iMarginY = 2 * Math.Max(0, pictureBox.Top) + pictureBox.Margin.Vertical
                Dim dFit = Math.Min((sz.Width - iMarginX) * 100.0 / iWidth, (sz.Height - iMarginY) * 100.0 / iHeight)
                iPercent = CInt(Math.Floor(dFit))
            End If
            iPercent = Math.Min(Math.Max(iPercent, ReadInt(trackBar, "MinValue", 1)), ReadInt(trackBar, "MaxValue", 1000))
            iPercent = Math.Max(1, iPercent)
            If trackBar IsNot Nothing Then
                Try
                    trackBar.Value = iPercent  ' late bound; may raise ValueChanged, which redraws too
                Catch ex As Exception
                End Try
            End If
            ZoomImage(iPercent)
            UpdateMap(panel, pictureBox, iPercent, "")
        End Sub

        Private Shared Function ReadInt(o As Object, sProperty As String, iDefault As Integer) As Integer
            If o Is Nothing Then Return iDefault
            Try
                Return CInt(CallByName(o, sProperty, CallType.Get))
            Catch ex As Exception
                Return iDefault
            End Try
        End Function

        ''' <summary>The topmost box under a picture-box point at the current zoom, or Nothing.</summary>
        Public Function HitDetectZoneRects(pt As Point) As MapZoneRect
            Dim z As Single = m_iZoomPercent / 100.0F
            Dim ptMap As New PointF(pt.X / z - iOriginX, pt.Y / z - iOriginY)
            Return lstMapZoneRect.Where(Function(r) r.GetBounds().Contains(ptMap)).
                OrderByDescending(Function(r) r.iZOrder).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Map pixel for a GPS position, linear between the first two reference points (x from longitude,
        ''' y from latitude). With one reference point its pixel is returned; with none, (0, 0).
        ''' </summary>
        Public Function GetMapPointFromGPSLatLong(dLatitude As Double, dLongitude As Double) As PointF
            Dim lst = refPoints.OrderBy(Function(kv) kv.Key).Select(Function(kv) kv.Value).Take(2).ToList()
            If lst.Count = 0 Then Return New PointF(0, 0)
            If lst.Count = 1 Then Return lst(0).point
            Dim a = lst(0), b = lst(1)
            Dim x As Double = a.point.X, y As Double = a.point.Y
            If b.longitude <> a.longitude Then x += (dLongitude - a.longitude) * (b.point.X - a.point.X) / (b.longitude - a.longitude)
            If b.latitude <> a.latitude Then y += (dLatitude - a.latitude) * (b.point.Y - a.point.Y) / (b.latitude - a.latitude)
            Return New PointF(CSng(x), CSng(y))
        End Function
    End Class
End Namespace
