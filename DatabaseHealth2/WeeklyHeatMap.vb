''' <summary>
''' A grid of days (columns, in the order they first arrive) by hours (rows, likewise), each cell
''' coloured by its value from 0 (white) to 100 (red), with the value shown as a percentage unless
''' hidden. A click on a cell raises ChartClicked with that cell's tooltip.
''' </summary>
Public Class WeeklyHeatMap
    Inherits Control

    ''' <summary>
    ''' X and Y are the click's pixel position in the control; tooltip is the clicked cell's tooltip
    ''' text.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    Private Const LABEL_WIDTH As Integer = 70
    Private Const HEADER_HEIGHT As Integer = 20

    ''' <summary>
    ''' Column and row order come from these lists. A day or hour is added only once, on its first
    ''' point.
    ''' </summary>
    Private m_days As New List(Of String)
    Private m_hours As New List(Of String)
    ''' <summary>
    ''' The three dictionaries share keys of day, a tab and hour. Every key holds a tab, so it is
    ''' never "".
    ''' </summary>
    Private m_values As New Dictionary(Of String, Integer)
    Private m_tooltips As New Dictionary(Of String, String)
    Private m_additionalInfo As New Dictionary(Of String, String)
    Private m_hidePercentNumber As Boolean = False
    Private m_toolTip As New ToolTip
    ''' <summary>
    ''' The last text given to m_toolTip, so the tooltip is reset only when the cell's text changes.
    ''' </summary>
    Private m_lastTooltip As String = ""

    Public Sub New()
        MyBase.New()
        ' Double buffering stops the full repaint on each Invalidate from flickering.
        Me.DoubleBuffered = True
        Me.BackColor = Color.White
        Me.Dock = DockStyle.None
    End Sub

    Public Sub setHidePercentNumber(ByVal hide As Boolean)
        m_hidePercentNumber = hide
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' A second point for the same day and hour replaces the first. additionalInfo, when given, is
    ''' written in the cell where the hidden percentage would be.
    ''' </summary>
    Public Sub setChartPoint(ByVal day As String, ByVal hour As String, ByVal value As Integer, ByVal tooltip As String, ByVal additionalInfo As String)
        If Not m_days.Contains(day) Then m_days.Add(day)
        If Not m_hours.Contains(hour) Then m_hours.Add(hour)
        ' A tab separates the parts, so "1"+"12" and "11"+"2" give different keys.
        Dim key As String = day & vbTab & hour
        m_values(key) = value
        m_tooltips(key) = tooltip
        m_additionalInfo(key) = additionalInfo
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Example: a width of 770 with 7 days gives (770 - 70) / 7 = 100 pixels a column. Math.Max
    ''' keeps it at least 1, so cellAt never divides by zero.
    ''' </summary>
    Private Function cellWidth() As Single
        If m_days.Count = 0 Then Return 0
        Return Math.Max(1, (Me.ClientSize.Width - LABEL_WIDTH) / m_days.Count)
    End Function

    Private Function cellHeight() As Single
        If m_hours.Count = 0 Then Return 0
        Return Math.Max(1, (Me.ClientSize.Height - HEADER_HEIGHT) / m_hours.Count)
    End Function

    ''' <summary>
    ''' The key of the cell under a point, or "" outside the grid.
    ''' </summary>
    Private Function cellAt(ByVal x As Integer, ByVal y As Integer) As String
        If m_days.Count = 0 OrElse m_hours.Count = 0 Then Return ""
        If x < LABEL_WIDTH OrElse y < HEADER_HEIGHT Then Return ""
        ' Example with 100-pixel columns: x = 275 gives Floor(205 / 100) = 2, the third day.
        ' Neither col nor row can be negative after the checks above.
        Dim col As Integer = CInt(Math.Floor((x - LABEL_WIDTH) / cellWidth()))
        Dim row As Integer = CInt(Math.Floor((y - HEADER_HEIGHT) / cellHeight()))
        ' A point to the right of or below the last cell falls past the lists and counts as
        ' outside.
        If col >= m_days.Count OrElse row >= m_hours.Count Then Return ""
        Return m_days(col) & vbTab & m_hours(row)
    End Function

    ''' <summary>
    ''' Values are clamped to 0..100. For 50, CInt(127.5) rounds to the even 128, so other = 127 and
    ''' the colour is (255,127,127); 100 gives pure red.
    ''' </summary>
    Private Shared Function colorFor(ByVal value As Integer) As Color
        Dim v As Integer = Math.Max(0, Math.Min(100, value))
        Dim other As Integer = 255 - CInt(v * 2.55)
        Return Color.FromArgb(255, other, other)
    End Function

    ''' <summary>
    ''' Day labels go across the header band, hour labels down the left strip. A cell with no value
    ''' gets only its grid outline.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Try
            Dim g As Graphics = e.Graphics
            Dim w As Single = cellWidth()
            Dim h As Single = cellHeight()
            Using f As New Font("Arial", 7), gridPen As New Pen(Color.LightGray)
                For c As Integer = 0 To m_days.Count - 1
                    g.DrawString(m_days(c), f, Brushes.Black, LABEL_WIDTH + c * w + 2, 3)
                Next
                For r As Integer = 0 To m_hours.Count - 1
                    g.DrawString(m_hours(r), f, Brushes.Black, 2, HEADER_HEIGHT + r * h + 1)
                    For c As Integer = 0 To m_days.Count - 1
                        Dim rect As New RectangleF(LABEL_WIDTH + c * w, HEADER_HEIGHT + r * h, w, h)
                        Dim key As String = m_days(c) & vbTab & m_hours(r)
                        If m_values.ContainsKey(key) Then
                            Using b As New SolidBrush(colorFor(m_values(key)))
                                g.FillRectangle(b, rect)
                            End Using
                            If Not m_hidePercentNumber Then
                                ' When both are blank, a filled cell shows only its colour.
                                g.DrawString(m_values(key).ToString() & "%", f, Brushes.Black, rect.X + 2, rect.Y + 1)
                            ElseIf m_additionalInfo(key).Length > 0 Then
                                g.DrawString(m_additionalInfo(key), f, Brushes.Black, rect.X + 2, rect.Y + 1)
                            End If
                        End If
                        g.DrawRectangle(gridPen, rect.X, rect.Y, rect.Width, rect.Height)
                    Next
                Next
            End Using
        Catch ex As Exception
            ' Errors while painting are passed to DebugMessages instead of leaving OnPaint.
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Cell sizes depend on ClientSize, so every resize redraws the grid.
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim key As String = cellAt(e.X, e.Y)
        ' Points outside the grid give key "", which is never in m_tooltips, so the tooltip text
        ' becomes empty.
        Dim text As String = If(m_tooltips.ContainsKey(key), m_tooltips(key), "")
        If text <> m_lastTooltip Then
            m_lastTooltip = text
            m_toolTip.SetToolTip(Me, text)
        End If
    End Sub

    ''' <summary>
    ''' A click outside any filled cell raises nothing.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If e.Button <> MouseButtons.Left Then Return
        Dim key As String = cellAt(e.X, e.Y)
        ' This check also covers cells inside the grid that never got a point.
        If m_tooltips.ContainsKey(key) Then
            RaiseEvent ChartClicked(Me, e.X, e.Y, m_tooltips(key))
        End If
    End Sub

End Class
