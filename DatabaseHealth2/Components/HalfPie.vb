Imports System.Drawing.Drawing2D

Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    ''' <summary>
    ''' indexClicked is the zero-based index of the clicked point in the order the points were
    ''' added, or -1 when the click hit neither a slice nor a legend entry. name is that point's
    ''' label, or "" for -1.
    ''' </summary>
    Public Class HalfPieEventArgs
        Inherits EventArgs
        Public indexClicked As Integer
        Public name As String
    End Class

    ''' <summary>
    ''' The points as slices of the upper half of a pie, in the order added from left to right, each
    ''' sweeping 180 degrees times its share of the total. A legend of labels runs down the right.
    ''' </summary>
    Public Class HalfPie
        Inherits Control

        Private Const EDGE As Integer = 8
        Private Const SWATCH As Integer = 10

        Private values As New List(Of Long)
        Private labels As New List(Of String)
        Private tooltips As New List(Of String)
        Private backColors As New List(Of Color)
        Private foreColors As New List(Of Color)
        Private tip As New ToolTip()
        Private tipIndex As Integer = -1

        Public Event ChartClicked(ByVal sender As Object, ByVal ea As HalfPieEventArgs)

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        ''' <summary>
        ''' A negative value counts as 0, which keeps the point in the legend without a slice.
        ''' </summary>
        Public Sub AddPoint(ByVal value As Long, ByVal label As String, ByVal tooltip As String, ByVal backColor As Color, ByVal foreColor As Color)
            values.Add(Math.Max(0L, value))
            labels.Add(If(label, ""))
            tooltips.Add(If(tooltip, ""))
            backColors.Add(backColor)
            foreColors.Add(foreColor)
            Invalidate()
        End Sub

        Public Function getPointCount() As Integer
            Return values.Count
        End Function

        Private Function getTotal() As Double
            Return values.Sum(Function(v) CDbl(v))
        End Function

        ''' <summary>
        ''' No legend below 250 px wide; otherwise a third of the width, at most 300 px.
        ''' </summary>
        Private Function getLegendWidth() As Integer
            Return If(Width < 250, 0, Math.Min(300, Width \ 3))
        End Function

        Private Function getLegendLines() As Integer
            If getLegendWidth() = 0 Then Return 0
            Return Math.Min(values.Count, Math.Max(0, (Height - 2 * EDGE) \ (Font.Height + 2)))
        End Function

        Private Function getLegendRect(ByVal index As Integer) As Rectangle
            Return New Rectangle(Width - getLegendWidth(), EDGE + index * (Font.Height + 2), getLegendWidth() - EDGE, Font.Height + 2)
        End Function

        ''' <summary>
        ''' The centre is the middle of the flat edge, so the half pie is centred in the area left of
        ''' the legend.
        ''' </summary>
        Private Sub getPieGeometry(ByRef center As PointF, ByRef radius As Single)
            Dim areaWidth As Integer = Width - getLegendWidth()
            radius = Math.Max(0.0F, Math.Min((areaWidth - 2 * EDGE) / 2.0F, Height - 2 * EDGE))
            center = New PointF(areaWidth / 2.0F, (Height + radius) / 2.0F)
        End Sub

        Private Function getIndexAt(ByVal x As Integer, ByVal y As Integer) As Integer
            For i As Integer = 0 To getLegendLines() - 1
                If getLegendRect(i).Contains(x, y) Then Return i
            Next
            Dim center As PointF, radius As Single
            getPieGeometry(center, radius)
            Dim dx As Double = x - center.X, dy As Double = y - center.Y
            Dim total As Double = getTotal()
            If total <= 0 OrElse dy > 0 OrElse dx * dx + dy * dy > radius * radius Then Return -1
            ' 0 at the left end of the flat edge, 90 at the top and 180 at the right end.
            Dim angle As Double = Math.Abs(Math.Atan2(-dy, -dx) * 180 / Math.PI)
            Dim start As Double = 0
            For i As Integer = 0 To values.Count - 1
                Dim sweep As Double = 180 * values(i) / total
                If sweep > 0 AndAlso angle >= start AndAlso angle <= start + sweep Then Return i
                start += sweep
            Next
            Return -1
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim background As Color = DatabaseHealth2.ColorHelper.getColors("pieChartBackground")
            g.Clear(background)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim center As PointF, radius As Single
            getPieGeometry(center, radius)
            Dim total As Double = getTotal()
            If radius > 1 AndAlso total > 0 Then
                Dim start As Double = 180
                Using border As New Pen(background)
                    For i As Integer = 0 To values.Count - 1
                        Dim sweep As Double = 180 * values(i) / total
                        If sweep > 0 Then
                            Using fill As New SolidBrush(backColors(i))
                                g.FillPie(fill, center.X - radius, center.Y - radius, 2 * radius, 2 * radius, CSng(start), CSng(sweep))
                            End Using
                            g.DrawPie(border, center.X - radius, center.Y - radius, 2 * radius, 2 * radius, CSng(start), CSng(sweep))
                            drawSliceLabel(g, i, center, radius, start, sweep)
                        End If
                        start += sweep
                    Next
                End Using
            End If
            Using textBrush As New SolidBrush(DatabaseHealth2.ColorHelper.getColors("controlForeColor")), fmt As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
                For i As Integer = 0 To getLegendLines() - 1
                    Dim r As Rectangle = getLegendRect(i)
                    Using fill As New SolidBrush(backColors(i))
                        g.FillRectangle(fill, r.X, r.Y + (r.Height - SWATCH) \ 2, SWATCH, SWATCH)
                    End Using
                    g.DrawString(labels(i), Font, textBrush, New RectangleF(r.X + SWATCH + 4, r.Y, r.Width - SWATCH - 4, r.Height), fmt)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The label is centred at 60% of the radius along the middle of the slice, and drawn only
        ''' when it is narrower than both the arc there and 60% of the radius.
        ''' </summary>
        Private Sub drawSliceLabel(ByVal g As Graphics, ByVal index As Integer, ByVal center As PointF, ByVal radius As Single, ByVal start As Double, ByVal sweep As Double)
            Dim arc As Double = 0.6 * radius * sweep * Math.PI / 180
            Dim textSize As SizeF = g.MeasureString(labels(index), Font)
            If arc < Font.Height * 1.5 OrElse textSize.Width > Math.Min(arc, radius * 0.6) Then Return
            Dim mid As Double = (start + sweep / 2) * Math.PI / 180
            Dim x As Double = center.X + 0.6 * radius * Math.Cos(mid) - textSize.Width / 2
            Dim y As Double = center.Y + 0.6 * radius * Math.Sin(mid) - textSize.Height / 2
            Using textBrush As New SolidBrush(foreColors(index))
                g.DrawString(labels(index), Font, textBrush, CSng(x), CSng(y))
            End Using
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim index As Integer = getIndexAt(e.X, e.Y)
            If index = tipIndex Then Return
            tipIndex = index
            If index < 0 Then tip.Hide(Me)
            tip.SetToolTip(Me, If(index < 0, "", tooltips(index)))
        End Sub

        ''' <summary>
        ''' Every left click raises ChartClicked, with index -1 and name "" when nothing was hit.
        ''' </summary>
        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim index As Integer = getIndexAt(e.X, e.Y)
            RaiseEvent ChartClicked(Me, New HalfPieEventArgs With {.indexClicked = index, .name = If(index < 0, "", labels(index))})
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
