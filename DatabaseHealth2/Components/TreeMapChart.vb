Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    ''' <summary>
    ''' Passed as the EventArgs of TreeMapChart.ChartClicked. textClicked is the label of the clicked
    ''' rectangle.
    ''' </summary>
    Public Class TremapEventArgs
        Inherits EventArgs
        Public textClicked As String
    End Class

    ''' <summary>
    ''' A squarified tree map: each point is a rectangle whose area is proportional to its value,
    ''' the largest at the top left, with its label written inside when there is room.
    ''' </summary>
    Public Class TreeMapChart
        Inherits Control

        Private values As New List(Of Integer)
        Private labels As New List(Of String)
        Private tooltips As New List(Of String)
        Private palette As Integer = 0
        ''' <summary>
        ''' -1 until SetColorMode is called, meaning the colours follow ColorHelper.
        ''' </summary>
        Private colorMode As Integer = -1
        Private tip As New ToolTip()
        Private tipIndex As Integer = -1

        ''' <summary>
        ''' e is always a TremapEventArgs. Raised only when a rectangle was clicked.
        ''' </summary>
        Public Event ChartClicked(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        ''' <summary>
        ''' A value of 0 or less gets no rectangle.
        ''' </summary>
        Public Sub AddPoint(ByVal value As Integer, ByVal label As String, ByVal tooltip As String)
            values.Add(Math.Max(0, value))
            labels.Add(If(label, ""))
            tooltips.Add(If(tooltip, ""))
            Invalidate()
        End Sub

        ''' <summary>
        ''' value picks the palette: 0 gives each rectangle its own chart colour in the order added,
        ''' 1 shades one blue from pale for the smallest to strong for the largest. colorMode is 0 for
        ''' light and 1 for dark, as in MainForm.m_colorMode.
        ''' </summary>
        Public Sub SetColorMode(ByVal value As Integer, ByVal colorMode As Integer)
            palette = value
            Me.colorMode = colorMode
            Invalidate()
        End Sub

        Private Function getBackground() As Color
            If colorMode < 0 Then Return DatabaseHealth2.ColorHelper.getColors("pieChartBackground")
            Return If(colorMode = 1, Color.FromArgb(64, 64, 64), Color.White)
        End Function

        Private Function getFill(ByVal index As Integer, ByVal background As Color) As Color
            Dim dark As Boolean = background.GetBrightness() < 0.5
            If palette = 1 Then
                Dim share As Double = Math.Sqrt(values(index) / Math.Max(1.0, values.Max()))
                Return blend(If(dark, Color.FromArgb(40, 55, 70), Color.AliceBlue), Color.SteelBlue, share)
            End If
            Dim c As Color = DatabaseHealth2.ColorHelper.getPaletteForCharts(index Mod 21)
            Return If(dark, blend(c, background, 0.3), c)
        End Function

        Private Shared Function blend(ByVal a As Color, ByVal b As Color, ByVal share As Double) As Color
            Return Color.FromArgb(CInt(a.R + (CInt(b.R) - a.R) * share), CInt(a.G + (CInt(b.G) - a.G) * share), CInt(a.B + (CInt(b.B) - a.B) * share))
        End Function

        ''' <summary>
        ''' One rectangle per point, in the order added. Largest first, points fill a strip along the
        ''' shorter side of the space left, and a point joins the strip while that does not make the
        ''' strip's worst aspect ratio worse.
        ''' </summary>
        Private Function getRectangles() As RectangleF()
            Dim rects(values.Count - 1) As RectangleF
            Dim total As Double = values.Sum(Function(v) CDbl(v))
            If total <= 0 OrElse Width <= 0 OrElse Height <= 0 Then Return rects
            Dim order As List(Of Integer) = Enumerable.Range(0, values.Count).Where(Function(i) values(i) > 0).OrderByDescending(Function(i) values(i)).ToList()
            Dim space As New RectangleF(0, 0, Width, Height)
            Dim scale As Double = Width * CDbl(Height) / total
            Dim strip As New List(Of Integer)
            Dim k As Integer = 0
            While k < order.Count AndAlso space.Width >= 0.5 AndAlso space.Height >= 0.5
                Dim side As Double = Math.Min(space.Width, space.Height)
                Dim longer As New List(Of Integer)(strip)
                longer.Add(order(k))
                If strip.Count = 0 OrElse worst(longer, side, scale) <= worst(strip, side, scale) Then
                    strip = longer
                    k += 1
                Else
                    space = placeStrip(strip, space, scale, rects)
                    strip = New List(Of Integer)
                End If
            End While
            If strip.Count > 0 Then placeStrip(strip, space, scale, rects)
            Return rects
        End Function

        Private Function worst(ByVal strip As List(Of Integer), ByVal side As Double, ByVal scale As Double) As Double
            Dim area As Double = strip.Sum(Function(i) values(i) * scale)
            Dim largest As Double = values(strip(0)) * scale
            Dim smallest As Double = values(strip(strip.Count - 1)) * scale
            Return Math.Max(side * side * largest / (area * area), area * area / (side * side * smallest))
        End Function

        ''' <summary>
        ''' Lays the strip down the left of a wide space or across the top of a tall one, and
        ''' returns the space left.
        ''' </summary>
        Private Function placeStrip(ByVal strip As List(Of Integer), ByVal space As RectangleF, ByVal scale As Double, ByVal rects() As RectangleF) As RectangleF
            Dim area As Double = strip.Sum(Function(i) values(i) * scale)
            Dim across As Boolean = space.Width < space.Height
            Dim thickness As Single = CSng(area / If(across, space.Width, space.Height))
            Dim pos As Single = If(across, space.X, space.Y)
            For Each i As Integer In strip
                Dim length As Single = CSng(values(i) * scale / thickness)
                rects(i) = If(across, New RectangleF(pos, space.Y, length, thickness), New RectangleF(space.X, pos, thickness, length))
                pos += length
            Next
            If across Then Return New RectangleF(space.X, space.Y + thickness, space.Width, space.Height - thickness)
            Return New RectangleF(space.X + thickness, space.Y, space.Width - thickness, space.Height)
        End Function

        Private Function getIndexAt(ByVal x As Integer, ByVal y As Integer) As Integer
            Dim rects() As RectangleF = getRectangles()
            For i As Integer = 0 To rects.Length - 1
                If rects(i).Contains(x, y) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim background As Color = getBackground()
            g.Clear(background)
            Dim rects() As RectangleF = getRectangles()
            Using border As New Pen(background), fmt As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                For i As Integer = 0 To rects.Length - 1
                    Dim r As RectangleF = rects(i)
                    If r.Width < 1 OrElse r.Height < 1 Then Continue For
                    Dim fill As Color = getFill(i, background)
                    Using b As New SolidBrush(fill)
                        g.FillRectangle(b, r)
                    End Using
                    g.DrawRectangle(border, r.X, r.Y, r.Width, r.Height)
                    If r.Width > 24 AndAlso r.Height > Font.Height + 2 Then
                        Dim light As Boolean = fill.R * 0.299 + fill.G * 0.587 + fill.B * 0.114 > 140
                        Using textBrush As New SolidBrush(If(light, Color.Black, Color.White))
                            g.DrawString(labels(i), Font, textBrush, RectangleF.Inflate(r, -3, -2), fmt)
                        End Using
                    End If
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The tip shows the label, then the tooltip on a second line when it differs.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim index As Integer = getIndexAt(e.X, e.Y)
            If index = tipIndex Then Return
            tipIndex = index
            Dim text As String = ""
            If index < 0 Then
                tip.Hide(Me)
            Else
                text = labels(index)
                If tooltips(index).Length > 0 AndAlso tooltips(index) <> text Then text &= vbCrLf & tooltips(index)
            End If
            tip.SetToolTip(Me, text)
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim index As Integer = getIndexAt(e.X, e.Y)
            If index >= 0 Then RaiseEvent ChartClicked(Me, New TremapEventArgs With {.textClicked = labels(index)})
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
