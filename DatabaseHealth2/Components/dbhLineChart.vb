Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    ''' <summary>
    ''' A rolling line chart of the latest integer samples, newest on the right. Once more than the
    ''' allowed number of points arrive, the oldest ones scroll off the left edge.
    ''' </summary>
    Public Class dbhLineChart
        Inherits Control

        ''' <summary>
        ''' Samples in arrival order, oldest at index 0, so trimming from the front drops the oldest
        ''' first.
        ''' </summary>
        Private points As New List(Of Integer)
        Private maxAllowedPoints As Integer = 60
        Private title As String = ""

        Public Sub New()
            Me.DoubleBuffered = True
            Me.ResizeRedraw = True
        End Sub

        Public Sub AddPoint(ByVal value As Integer)
            points.Add(value)
            While points.Count > maxAllowedPoints
                points.RemoveAt(0)
            End While
            Invalidate()
        End Sub

        Public Sub setTitle(ByVal titleIn As String)
            title = titleIn
            Invalidate()
        End Sub

        Public Sub clearPoints()
            points.Clear()
            Invalidate()
        End Sub

        Public Function getCurrentPointCount() As Integer
            Return points.Count
        End Function

        Public Function getCurrentAllowedPoint() As Integer
            Return maxAllowedPoints
        End Function

        Public Sub setMaxAllowedPoints(ByVal maxPoints As Integer)
            ' The floor of 2 keeps maxAllowedPoints - 1 at 1 or more, which OnPaint divides by;
            ' lowering the limit trims the stored points at once.
            maxAllowedPoints = Math.Max(2, maxPoints)
            While points.Count > maxAllowedPoints
                points.RemoveAt(0)
            End While
            Invalidate()
        End Sub

        ''' <summary>
        ''' The vertical scale runs from 0 to the largest point shown, which is printed at the top.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' A title takes a 16-pixel band at the top and pushes the plot below it.
            Dim top As Integer = If(title.Length > 0, 16, 2)
            Dim plotHeight As Integer = Math.Max(1, Height - top - 2)
            If title.Length > 0 Then
                g.DrawString(title, Font, Brushes.Black, 2, 1)
            End If
            If points.Count = 0 Then Return

            ' Clamping to 1 keeps the division below from failing when every sample is 0.
            Dim maxValue As Integer = Math.Max(1, points.Max())
            ' Spacing comes from the allowed count, not the current one, so a partly filled chart
            ' sits against the right edge. With Width 122 and 60 allowed, stepX is 118 / 59 = 2;
            ' with 10 points, firstX is 120 - 18 = 102.
            Dim stepX As Single = CSng(Width - 4) / Math.Max(1, maxAllowedPoints - 1)
            Dim firstX As Single = Width - 2 - stepX * (points.Count - 1)
            Dim drawPoints(points.Count - 1) As PointF
            For i As Integer = 0 To points.Count - 1
                ' maxValue lands at top and 0 at top + plotHeight.
                drawPoints(i) = New PointF(firstX + stepX * i, top + plotHeight - CSng(points(i)) * plotHeight / maxValue)
            Next
            ' A single sample draws no line, because DrawLines needs at least two points.
            If drawPoints.Length > 1 Then
                g.DrawLines(Pens.DarkBlue, drawPoints)
            End If
            Dim maxText As String = maxValue.ToString()
            g.DrawString(maxText, Font, Brushes.DimGray, Width - g.MeasureString(maxText, Font).Width - 2, top)
        End Sub

    End Class

End Namespace
