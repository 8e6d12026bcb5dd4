Imports System.Drawing.Drawing2D

Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    ''' <summary>
    ''' Concentric rings, one per level of the backslash-separated paths given to AddPoint: "db" sits
    ''' on the inner ring and "db\[dbo].[table]" on the next, inside the angle of "db". Angles start
    ''' at the top and run clockwise, each proportional to the node's size: its own value, or the
    ''' sum of its children's sizes when that is larger.
    ''' </summary>
    Public Class SunburstChart
        Inherits Control

        Private Class Node
            Public name As String
            Public path As String
            Public value As Long
            Public tooltip As String = ""
            Public backColor As Color
            Public foreColor As Color
            Public children As New List(Of Node)

            Public Function size() As Long
                Return Math.Max(value, children.Sum(Function(c) c.size()))
            End Function

            Public Function depth() As Integer
                Return If(children.Count = 0, 0, 1 + children.Max(Function(c) c.depth()))
            End Function
        End Class

        Private root As New Node
        Private drawingDisabled As Boolean = False
        Private tip As New ToolTip()
        Private tipNode As Node = Nothing
        ' Geometry of the last layout, set by computeLayout().
        Private center As PointF
        Private hole As Single
        Private ring As Single
        Private degreesPerUnit As Double

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        ''' <summary>
        ''' Adds value to the node at path, creating it and any missing parents. A parent created here
        ''' takes this point's colours until a point for its own path arrives.
        ''' </summary>
        Public Sub AddPoint(ByVal value As Integer, ByVal path As String, ByVal tooltip As String, ByVal backColor As Color, ByVal foreColor As Color)
            Dim parts() As String = If(path, "").Split(New Char() {"\"c}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 0 Then Return
            Dim node As Node = root
            For Each part As String In parts
                Dim child As Node = node.children.Find(Function(c) c.name = part)
                If child Is Nothing Then
                    child = New Node With {.name = part, .path = If(node Is root, part, node.path & "\" & part), .backColor = backColor, .foreColor = foreColor}
                    node.children.Add(child)
                End If
                node = child
            Next
            node.value += Math.Max(0, value)
            node.tooltip = If(tooltip, "")
            node.backColor = backColor
            node.foreColor = foreColor
            If Not drawingDisabled Then Invalidate()
        End Sub

        ''' <summary>
        ''' While disabled, points are only stored and the chart paints its background. Enabling
        ''' redraws.
        ''' </summary>
        Public Sub SetDisableDrawing(ByVal disable As Boolean)
            drawingDisabled = disable
            If Not disable Then Invalidate()
        End Sub

        ''' <summary>
        ''' The empty centre takes a fifth of the radius; the rest is split evenly between the levels.
        ''' </summary>
        Private Sub computeLayout()
            Dim radius As Single = Math.Max(0.0F, Math.Min(Width, Height) / 2.0F - 8)
            center = New PointF(Width / 2.0F, Height / 2.0F)
            hole = radius * 0.2F
            ring = (radius - hole) / Math.Max(1, root.depth())
            Dim total As Long = root.size()
            degreesPerUnit = If(total > 0, 360.0 / total, 0)
        End Sub

        ''' <summary>
        ''' angle is in degrees clockwise from the top, 0 to 360.
        ''' </summary>
        Private Sub toPolar(ByVal x As Double, ByVal y As Double, ByRef distance As Double, ByRef angle As Double)
            Dim dx As Double = x - center.X, dy As Double = y - center.Y
            distance = Math.Sqrt(dx * dx + dy * dy)
            angle = (Math.Atan2(dy, dx) * 180 / Math.PI + 450) Mod 360
        End Sub

        Private Function getNodeAt(ByVal x As Integer, ByVal y As Integer) As Node
            computeLayout()
            Dim distance As Double, angle As Double
            toPolar(x, y, distance, angle)
            If degreesPerUnit <= 0 OrElse ring <= 0 OrElse distance < hole Then Return Nothing
            Dim level As Integer = CInt(Math.Floor((distance - hole) / ring)) + 1
            Dim node As Node = root
            Dim start As Double = 0
            For l As Integer = 1 To level
                Dim found As Node = Nothing
                For Each child As Node In node.children
                    Dim sweep As Double = child.size() * degreesPerUnit
                    If angle >= start AndAlso angle < start + sweep Then
                        found = child
                        Exit For
                    End If
                    start += sweep
                Next
                If found Is Nothing Then Return Nothing
                node = found
            Next
            Return node
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim background As Color = DatabaseHealth2.ColorHelper.getColors("pieChartBackground")
            e.Graphics.Clear(background)
            If drawingDisabled Then Return
            computeLayout()
            If degreesPerUnit <= 0 OrElse ring < 1 Then Return
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Using border As New Pen(background)
                drawChildren(e.Graphics, root, 1, 0, border)
            End Using
        End Sub

        ''' <summary>
        ''' start is in degrees clockwise from the top. GDI+ measures from the right, hence the -90.
        ''' </summary>
        Private Sub drawChildren(ByVal g As Graphics, ByVal parent As Node, ByVal level As Integer, ByVal start As Double, ByVal border As Pen)
            Dim inner As Single = hole + (level - 1) * ring
            For Each child As Node In parent.children
                Dim sweep As Double = child.size() * degreesPerUnit
                If sweep > 0 Then
                    Using segment As GraphicsPath = getSegment(inner, inner + ring, start - 90, sweep), fill As New SolidBrush(child.backColor)
                        g.FillPath(fill, segment)
                        g.DrawPath(border, segment)
                    End Using
                    drawLabel(g, child, inner, start, sweep)
                    drawChildren(g, child, level + 1, start, border)
                End If
                start += sweep
            Next
        End Sub

        Private Function getSegment(ByVal inner As Single, ByVal outer As Single, ByVal start As Double, ByVal sweep As Double) As GraphicsPath
            Dim segment As New GraphicsPath()
            Dim outerRect As New RectangleF(center.X - outer, center.Y - outer, 2 * outer, 2 * outer)
            Dim innerRect As New RectangleF(center.X - inner, center.Y - inner, 2 * inner, 2 * inner)
            If sweep >= 359.99 Then
                ' Two circles: the default alternate fill leaves the inner one empty.
                segment.AddEllipse(outerRect)
                segment.AddEllipse(innerRect)
            Else
                segment.AddArc(outerRect, CSng(start), CSng(sweep))
                segment.AddArc(innerRect, CSng(start + sweep), CSng(-sweep))
                segment.CloseFigure()
            End If
            Return segment
        End Function

        ''' <summary>
        ''' The last part of the path, centred in the segment, drawn only when all four corners of
        ''' the text fall inside the segment.
        ''' </summary>
        Private Sub drawLabel(ByVal g As Graphics, ByVal node As Node, ByVal inner As Single, ByVal start As Double, ByVal sweep As Double)
            Dim textSize As SizeF = g.MeasureString(node.name, Font)
            Dim middle As Double = (start - 90 + sweep / 2) * Math.PI / 180
            Dim box As New RectangleF(CSng(center.X + (inner + ring / 2) * Math.Cos(middle) - textSize.Width / 2), CSng(center.Y + (inner + ring / 2) * Math.Sin(middle) - textSize.Height / 2), textSize.Width, textSize.Height)
            For Each corner As PointF In {box.Location, New PointF(box.Right, box.Top), New PointF(box.Left, box.Bottom), New PointF(box.Right, box.Bottom)}
                Dim distance As Double, angle As Double
                toPolar(corner.X, corner.Y, distance, angle)
                If distance < inner OrElse distance > inner + ring OrElse (sweep < 360 AndAlso (angle - start + 360) Mod 360 > sweep) Then Return
            Next
            Using textBrush As New SolidBrush(node.foreColor)
                g.DrawString(node.name, Font, textBrush, box.Location)
            End Using
        End Sub

        ''' <summary>
        ''' The tip shows the node's path, then its tooltip on a second line.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim node As Node = getNodeAt(e.X, e.Y)
            If node Is tipNode Then Return
            tipNode = node
            If node Is Nothing Then
                tip.Hide(Me)
                tip.SetToolTip(Me, "")
            Else
                tip.SetToolTip(Me, If(node.tooltip.Length > 0, node.path & vbCrLf & node.tooltip, node.path))
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
