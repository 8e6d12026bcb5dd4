' Draws a stacked bar chart of up to 1001 columns, each with up to 21 segments, into an off-screen
' bitmap shown in PictureBox1, and reports which segment lies under the mouse. Callers fill it
' through setXAxisText and setChartPoint, which append columns and slide the oldest out when the
' arrays fill up. Each paint recomputes column width, spacer and vertical scale, then draws bars,
' y-axis gridlines, x-axis labels and title in that order. Tooltip, click and status-label
' hit-testing repeat the bar layout maths and share itemWidth, spacer and maxHeight with painting.
Imports System.Drawing.Imaging

Public Class StackedBarChart

    ''' <summary>
    ''' Raised for non-right clicks, carrying the click position and the tooltip of the segment hit
    ''' there, or "" if none.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    ''' <summary>
    ''' Target pixel height of one y-axis gridline row; the real row height is stretched so that
    ''' whole rows fill the plot.
    ''' </summary>
    Private rowHeight As Long = 20
    ''' <summary>
    ''' Pixel band at the bottom of PictureBox1 reserved for x-axis labels; getFullHeight subtracts
    ''' it.
    ''' </summary>
    Private xAxisHeight As Long = 18
    Private MAX_Y_POINTS As Long = 20
    Private title As String = ""
    ''' <summary>
    ''' Indexed by column and then segment, 1001 x 21; -1 marks an empty slot, which drawing,
    ''' scaling and hit-testing all skip.
    ''' </summary>
    Private chartPoints(1000, MAX_Y_POINTS) As Long
    Private tooltips(1000, MAX_Y_POINTS) As String
    Private xAxisText(1000) As String
    ''' <summary>
    ''' Count of used columns, and also the index the next appended column takes.
    ''' </summary>
    Private numColumns As Long = 0
    Private spacer As Long = 0
    ''' <summary>
    ''' Layout values recomputed on every paint and every hit-test, never set by callers.
    ''' </summary>
    Private itemWidth As Double = 0
    Private maxHeight As Double = 0
    Private redGreenMode As Boolean = False
    Private decoration As String = ""
    ''' <summary>
    ''' When above zero it replaces the tallest-tower scan, so the vertical scale stays the same
    ''' whatever the data.
    ''' </summary>
    Private fixedMaxHeight As Double = 0
    Private skipperAlwaysOne As Boolean = False
    Private popupMenu As ContextMenuStrip = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub setTitle(ByVal title As String)
        Me.title = title
    End Sub

    Private Sub StackedBarChart_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Me.BackColor = ColorHelper.getColors("horizontalpanelbackground")
    End Sub

    Public Sub setSkipperAlwaysOne()
        skipperAlwaysOne = True
    End Sub

    Public Sub setFixedMaxHeight(ByVal fixedMaxHeight As Double)
        Me.fixedMaxHeight = fixedMaxHeight
    End Sub

    Public Sub setDecoration(ByVal decoration As String)
        Me.decoration = decoration
    End Sub

    Public Sub SetRedGreenMode()
        redGreenMode = True
    End Sub

    ''' <summary>
    ''' Gives the label's space to the chart; getFullHeight grows with the new picture box height.
    ''' </summary>
    Public Sub hideStatusBar()
        Label1.Visible = False
        PictureBox1.Height = Me.Height
    End Sub

    ''' <summary>
    ''' Marks every slot empty when the control loads; chartPoints set before this runs would be
    ''' overwritten.
    ''' </summary>
    Private Sub SpeedChart_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            Dim x As Integer
            Dim y As Integer
            For x = 0 To chartPoints.GetUpperBound(0)
                For y = 0 To chartPoints.GetUpperBound(1)
                    chartPoints(x, y) = -1
                Next
            Next
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Drops column 0 and shifts every later column, tooltip and axis text one place left, freeing
    ''' the last used index.
    ''' </summary>
    Public Sub slideChartPointsToLeftToMakeRoomForMore()
        Dim L As Long
        Dim y As Long
        For L = 1 To numColumns
            For y = 0 To MAX_Y_POINTS
                chartPoints(L - 1, y) = chartPoints(L, y)
                tooltips(L - 1, y) = tooltips(L, y)
            Next
            xAxisText(L - 1) = xAxisText(L)
        Next
        numColumns -= 1
    End Sub


    ''' <summary>
    ''' x = -1 means "current column": y = 0 opens a new column at numColumns, and any other y
    ''' writes into the last opened one. For example, with 3 columns, (-1, 0) writes column 3 and
    ''' raises the count to 4, then (-1, 1) also lands in column 3. Segment 0 must therefore be set
    ''' first for each appended column.
    ''' </summary>
    Public Sub setChartPoint(ByVal x As Integer, ByVal y As Integer, ByVal value As Long, ByVal tooltip As String)
        ' Once 1000 columns are in use, the oldest is discarded before writing, so appending can
        ' continue indefinitely.
        If numColumns > 999 Then
            slideChartPointsToLeftToMakeRoomForMore()
        End If
        If x = -1 Then
            If y = 0 Then
                x = numColumns
            Else
                x = numColumns - 1
            End If
        End If
        chartPoints(x, y) = value
        tooltips(x, y) = tooltip
        If x + 1 > numColumns Then
            numColumns = x + 1
        End If
    End Sub

    ''' <summary>
    ''' With x = -1 the text goes to index numColumns, which is the column the next
    ''' setChartPoint(-1, 0, ...) will open, so the label has to be set before that call.
    ''' </summary>
    Public Sub setXAxisText(ByVal x As Long, ByVal axisText As String)
        If x = -1 Then
            x = numColumns
        End If
        xAxisText(x) = axisText
    End Sub

    ''' <summary>
    ''' Finds the tallest stacked total across all columns, counting only non-empty slots; a fixed
    ''' height short-circuits the scan.
    ''' </summary>
    Private Sub calculateMaxHeight()
        maxHeight = 0
        If fixedMaxHeight > 0 Then
            maxHeight = fixedMaxHeight
            Exit Sub
        End If
        Dim L1 As Integer
        Dim L2 As Integer
        For L1 = 0 To chartPoints.GetUpperBound(0)
            Dim totalTowerHeight As Long = 0
            For L2 = 0 To chartPoints.GetUpperBound(1)
                If chartPoints(L1, L2) > -1 Then
                    totalTowerHeight += chartPoints(L1, L2)
                End If
                If totalTowerHeight > maxHeight Then
                    maxHeight = totalTowerHeight
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gap between bars, chosen from the provisional bar width. For example, a width of 25 gives 3
    ''' and a width of 60 or more gives 15; below 10 the bars touch.
    ''' </summary>
    Private Sub calculateSpacerWidth()
        spacer = 15
        If itemWidth < 10 Then
            spacer = 0
        ElseIf itemWidth < 20 Then
            spacer = 2
        ElseIf itemWidth < 30 Then
            spacer = 3
        ElseIf itemWidth < 40 Then
            spacer = 4
        ElseIf itemWidth < 60 Then
            spacer = 10
        End If
    End Sub

    Private Function getFullWidth() As Integer
        Return PictureBox1.Width
    End Function

    ''' <summary>
    ''' Height available for bars above the x-axis band, clamped so a very small picture box yields
    ''' 0 instead of a negative value.
    ''' </summary>
    Private Function getFullHeight() As Long
        Dim fullHeight As Long = PictureBox1.Height - xAxisHeight
        If fullHeight < 0 Then
            fullHeight = 0
        End If
        Return fullHeight
    End Function

    ''' <summary>
    ''' Nothing is drawn until some data or a fixed height gives a positive scale.
    ''' </summary>
    Private Sub drawYAxis(ByRef graphics As Graphics)
        If maxHeight <= 0 Then
            Exit Sub
        Else
            ' Assigning the Double quotient to a Long rounds it. For example, 102 / 20 gives 5
            ' rows of 20.4 px; if the plot is under 10 px, the count rounds to 0 and the loop
            ' draws nothing.
            Dim numRows As Long = getFullHeight() / rowHeight
            Dim rowActualHeight As Double = getFullHeight() * 1 / numRows
            Dim itr As Double
            For itr = 0 To numRows - 1
                Dim totalTowerHeight As Double = maxHeight / numRows
                ' Each label is the value at the vertical middle of its row, where its gridline is
                ' drawn. With maxHeight 1000 and 5 rows the step is 200, so the top row reads 900
                ' and the bottom row 100.
                Dim drawString As String = DatabaseHealthComponents.NumberFormatter.NumberAsAbbreviated(CLng(maxHeight - (totalTowerHeight * (itr + 0.5))))
                DrawYAxisItem(graphics, drawString, 0, rowActualHeight * itr, Me.Width, rowActualHeight)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws a half-transparent gridline through the row's middle and left-aligns the label there,
    ''' with the decoration suffix appended.
    ''' </summary>
    Private Sub DrawYAxisItem(ByRef graphics As Graphics, ByVal drawString As String, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)

        ' The bitmap's 300 dpi resolution scales these point sizes up in pixels.
        Dim Font As New System.Drawing.Font("Arial", 4)
        Dim SolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim rec As New RectangleF(x, y, width, height)
        Dim linePen As Pen = New Pen(Color.FromArgb(128, Color.Black))
        graphics.DrawLine(linePen, x, y + (height / 2), x + width, y + (height / 2))
        Dim format As StringFormat = New StringFormat()
        format.Alignment = StringAlignment.Near
        format.LineAlignment = StringAlignment.Center

        graphics.DrawString(drawString & decoration, Font, SolidBrush, rec, format)
        Font.Dispose()
        SolidBrush.Dispose()
        linePen.Dispose()
        format.Dispose()
    End Sub

    ''' <summary>
    ''' Labels every skipper-th column and skips a label equal to the last one drawn, so runs of
    ''' identical text show once.
    ''' </summary>
    Private Sub drawXAxis(ByRef graphics As Graphics)

        Try
            ' Narrow bars label every second column; more than 30 columns label about 12 spots,
            ' e.g. 100 / 12 rounds to 8.
            Dim skipper As Long = 1
            If itemWidth < 40 Then
                skipper = 2
            End If
            If numColumns > 30 Then
                skipper = numColumns / 12
            End If
            If skipperAlwaysOne Then
                skipper = 1
            End If
            If numColumns > 0 Then
                Dim profileGridPen As Pen = New Pen(Color.Gray)

                graphics.DrawLine(profileGridPen, 0, getFullHeight(), getFullWidth(), getFullHeight())

                Dim previousContent As String = ""
                Dim L2 As Long
                For L2 = 0 To chartPoints.GetUpperBound(0) Step skipper
                    ' Unset entries beyond numColumns are Nothing, so only a change in text
                    ' triggers a draw.
                    If xAxisText(L2) <> previousContent Then
                        ' The label box extends 20 px beyond each side of the bar so longer text
                        ' stays centred on it; at the left edge it is clamped to 0.
                        DrawXAxisItem(graphics, xAxisText(L2), Math.Max(0, CLng(0 + (L2 * (itemWidth + spacer))) - 20), getFullHeight(), CLng(itemWidth) + 40, xAxisHeight)
                        previousContent = xAxisText(L2)
                    End If
                Next
                profileGridPen.Dispose()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Font size steps down with narrower bars and a shorter axis band. For example, a 15 px bar in
    ''' an 18 px band gets size 3.
    ''' </summary>
    Private Sub DrawXAxisItem(ByRef graphics As Graphics, ByVal drawString As String, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)

        Dim fontsize As Long = 2
        If itemWidth > 40 And height > 20 Then
            fontsize = 4
        ElseIf itemWidth > 10 And height > 14 Then
            fontsize = 3
        Else
            fontsize = 2
        End If
        Dim Font As New System.Drawing.Font("Arial", fontsize)
        Dim SolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim rec As New RectangleF(x, y, width, height)
        Dim format As StringFormat = New StringFormat()
        ' A box clamped to the left edge is left-aligned so its text is not cut off.
        If x = 0 Then
            format.Alignment = StringAlignment.Near
        Else
            format.Alignment = StringAlignment.Center
        End If
        format.LineAlignment = StringAlignment.Center

        graphics.DrawString(drawString, Font, SolidBrush, rec, format)
        Font.Dispose()
        SolidBrush.Dispose()
        format.Dispose()
    End Sub

    ''' <summary>
    ''' Stacks each column's segments upward in segment order; currentTowerHeight tracks the pixels
    ''' already used in that column.
    ''' </summary>
    Private Sub drawBars(ByRef graphics As Graphics)
        Try
            ' Pixels per data unit; the Math.Max guard avoids dividing by zero when everything is
            ' 0. For example, a 200 px plot with maxHeight 1000 gives 0.2, so a value of 350
            ' becomes 70 px.
            Dim scale As Double = getFullHeight() / Math.Max(maxHeight, 1)
            Dim totalTowerHeight As Long = 0
            Dim L1 As Integer
            For L1 = 0 To chartPoints.GetUpperBound(0)
                Dim currentTowerHeight As Long = 0
                Dim L2 As Integer
                For L2 = 0 To chartPoints.GetUpperBound(1)
                    If chartPoints(L1, L2) > -1 Then
                        ' Adding 0.5 before the Long conversion rounds the fractional width up at
                        ' .5, so neighbouring bars don't leave one-pixel gaps.
                        Dim width As Long = itemWidth + 0.5
                        Dim height As Long = chartPoints(L1, L2) * scale
                        Dim x As Long = 0 + (L1 * (itemWidth + spacer))
                        Dim y As Long = getFullHeight - height - currentTowerHeight
                        currentTowerHeight += height

                        Dim solidBrush As SolidBrush = Nothing
                        ' In red-green mode, segment 0 is coloured by comparing it with the
                        ' previous column's segment 0: higher gives positive, equal gives neutral,
                        ' lower gives negative. The first column is compared with 0.
                        If L2 = 0 And redGreenMode Then
                            If chartPoints(L1, L2) > totalTowerHeight Then
                                solidBrush = New SolidBrush(ColorHelper.getColors("chartpositive"))
                            ElseIf chartPoints(L1, L2) = totalTowerHeight Then
                                solidBrush = New SolidBrush(ColorHelper.getColors("chartneutral"))
                            Else
                                solidBrush = New SolidBrush(ColorHelper.getColors("chartnegative"))
                            End If
                            totalTowerHeight = chartPoints(L1, L2)
                        Else
                            ' Every other segment takes the report palette colour for its segment
                            ' index, so the same index has the same colour in every column.
                            solidBrush = New SolidBrush(ReportColors.getForOffset(L2))
                        End If
                        graphics.FillRectangle(solidBrush, x, y, width, height)
                        solidBrush.Dispose()
                    End If
                Next
            Next
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Right-aligns the title at the top, within two thirds of the control's height capped at 130
    ''' px.
    ''' </summary>
    Private Sub drawTitle(ByRef graphics As Graphics)
        Try
            Dim X As Integer = 0
            Dim Y As Integer = 0
            Dim width As Integer = Me.Width
            Dim height As Integer = Me.Height / 3 * 2
            If height > 130 Then
                height = 130
            End If
            Dim fontsize As Integer = 6
            Dim Font As New System.Drawing.Font("Tahoma", fontsize)
            Dim SolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(128, System.Drawing.Color.Black))
            Dim rec As New RectangleF(X, Y, width, height)
            Dim format As StringFormat = New StringFormat()
            format.Alignment = StringAlignment.Far
            format.LineAlignment = StringAlignment.Near
            graphics.DrawString(title, Font, SolidBrush, rec, format)
            Font.Dispose()
            SolidBrush.Dispose()
            format.Dispose()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Renders everything off-screen and then swaps the bitmap into PictureBox1, disposing the
    ''' previous image after the swap. Any failure is swallowed, so the old image stays shown.
    ''' </summary>
    Private Sub SpeedChart_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Dim bitmap As New Bitmap(PictureBox1.Width, PictureBox1.Height, PixelFormat.Format32bppPArgb)
            bitmap.SetResolution(300, 300)
            Dim chartGraphics As Graphics = Graphics.FromImage(bitmap)
            chartGraphics.Clear(ColorHelper.getColors("overviewchartbackground"))
            chartGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            ' At least 7 slots are assumed, so a chart with few columns never gets bars wider than
            ' a seventh of the width. The spacer is picked from this full slot width and then
            ' subtracted; for example, 700 px and 10 columns gives 70, so spacer 15 and bars 55.
            itemWidth = getFullWidth() / Math.Max(numColumns, 7)
            calculateSpacerWidth()
            itemWidth -= spacer
            calculateMaxHeight()
            ' Bars come first so the gridlines, labels and title are painted over them.
            drawBars(chartGraphics)
            drawYAxis(chartGraphics)
            drawXAxis(chartGraphics)
            drawTitle(chartGraphics)
            chartGraphics.Dispose()
            Dim oldImage As Image = PictureBox1.Image
            PictureBox1.Image = bitmap
            If oldImage IsNot Nothing Then
                oldImage.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Right clicks are left to the MouseClick handler, which opens the context menu.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.Click
        If e.Button <> MouseButtons.Right Then
            RaiseEvent ChartClicked(Me, e.X, e.Y, getCurrentTooltip(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the menu on each right click, disposing the previous one, then raises this
    ''' control's own MouseClick with picture-box coordinates.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.Button = MouseButtons.Right Then
                If popupMenu IsNot Nothing Then
                    popupMenu.Dispose()
                End If
                popupMenu = getPopupContextMenuStrip()
                popupMenu.Show(Me, e.Location)
            End If
            MyBase.OnMouseClick(e)
        End If
    End Sub


    ''' <summary>
    ''' A single item copies the rendered chart; the Tag value is not read anywhere in this class.
    ''' </summary>
    Public Function getPopupContextMenuStrip() As ContextMenuStrip
        Dim s As New ContextMenuStrip()
        Dim menuItem As ToolStripItem = s.Items.Add("Copy Chart to Clipboard")
        AddHandler menuItem.Click, AddressOf CopyToClipboard
        menuItem.Tag = 1

        Return s
    End Function

    ''' <summary>
    ''' Passing True keeps the image on the clipboard after the application exits.
    ''' </summary>
    Private Sub CopyToClipboard(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Clipboard.SetDataObject(PictureBox1.Image, True)
    End Sub

    ''' <summary>
    ''' Repeats the paint layout, using the control's own width, to find the column whose bar spans
    ''' posX. It then walks that column's segments bottom-up as drawBars does and returns the
    ''' tooltip of the segment containing posY, or "" if there is none.
    ''' </summary>
    Private Function getCurrentTooltip(ByVal posX As Integer, ByVal posY As Integer) As String
        If numColumns > 0 Then
            Dim scale As Double = 0
            ' This overwrites the shared itemWidth, spacer and maxHeight that painting also sets.
            itemWidth = Me.Width / Math.Max(numColumns, 7)
            calculateSpacerWidth()
            itemWidth -= spacer
            calculateMaxHeight()
            scale = getFullHeight() / Math.Max(maxHeight, 1)

            Dim width As Long = itemWidth
            Dim L1 As Integer
            For L1 = 0 To chartPoints.GetUpperBound(0)
                Dim x As Long = 0 + (L1 * (itemWidth + spacer))
                ' Both edges are inclusive, so a point on a shared boundary goes to the left
                ' column when it hits a segment there.
                If posX >= x And posX <= x + width Then

                    Dim currentTowerHeight As Long = 0
                    Dim L2 As Integer
                    For L2 = 0 To chartPoints.GetUpperBound(1)
                        If chartPoints(L1, L2) > -1 Then
                            Dim height As Long = chartPoints(L1, L2) * scale
                            Dim y As Long = getFullHeight - height - currentTowerHeight
                            currentTowerHeight += height
                            If posY >= y And posY <= y + height Then
                                Return tooltips(L1, L2)
                            End If
                        End If
                    Next
                End If
            Next
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Public, so a caller can update the status label with coordinates of its own as well as from
    ''' this control's mouse moves.
    ''' </summary>
    Public Sub HandleMouseMove(ByVal posX As Integer, ByVal posY As Integer)

        Dim toolTip As String = getCurrentTooltip(posX, posY)

        ' Text is assigned only when it changes; the colour is refreshed on every move.
        If toolTip <> Label1.Text Then
            Label1.Text = toolTip
        End If

        Label1.ForeColor = ColorHelper.getColors("mouseovertext")

    End Sub

    Private Sub PictureBox1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        HandleMouseMove(e.X, e.Y)
    End Sub

End Class
