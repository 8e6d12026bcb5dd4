Imports System.Drawing
Imports System.Drawing.Text

Public Class LineGraph
    '*********************************************************************************
    '* A summary of this class: It sets up a point as a value in time.  This
    '* values list contains dates that are not in chronological order, nor is the
    '* time between them the same.  
    '*
    '* Example of value list:
    '* Time         Count
    '* -------------------
    '* 12:00PM      5
    '* 12:02PM      9
    '* 12:03PM      14
    '* ...           
    '*
    '* The data is condensed and then drawn on a simple line graph.  The class
    '* allows zooming, which draws a scaled portion of the chart in the graph.  
    '*
    '* The class creates condensed arrays for the line graph, the point time
    '* rounded to the minute, to the hour and to the day.  The rounded values
    '* provide the ability to more efficiently draw the chart when the graph is
    '* narrower and less precise values can be used.  Less precise meaning that
    '* instead of the exact seconds that a value is set at the rounded time is
    '* used. 
    '*
    '* There is support for a tooltip and an item name that can be assigned to
    '* the point.  For instance as a planned future feature users could assign
    '* the name of an index on the same date/time as a count of total scans of
    '* that index and it would be graphed.
    '*
    '*********************************************************************************
#Region "variables"
    ' Each line graph point contains the value and the date/time that the value was
    ' recorded.
    Private points() As LineGraphPoint
    Private numPoints As Integer = 0
    ' The minutes array contains a single value for each rounded minute value in the
    ' points array.
    Private minutePoints() As LineGraphPoint
    Private numPointsMinute As Integer = 0
    ' The hour array contains a single value for each rounded hour value in the
    ' minutePoints array.
    Private hourPoints() As LineGraphPoint
    Private numPointsHour As Integer = 0
    Private dayPoints() As LineGraphPoint
    Private numPointsDay As Integer = 0
    Private viewPoints() As LineGraphPoint
    Private numPointsView As Integer = 0

    Private minValue As Integer
    Private maxValue As Integer

    ' A flag that indicates that the graph image needs to be updated.  It is set
    ' when a point is updated.  It is checked and set to false when the graph is
    ' about to be drawn.  This helps prevent redrawing the graph when it is not
    ' needed.
    Private bDirty As Boolean = False

    Private minZoom As Double = 0.0    ' Minimum percentage to zoom in, range 0.0 -> 100.0
    Private maxZoom As Double = 100.0    ' Maximum percentage to zoom in, range 0.0 -> 100.0

#End Region
#Region "public methods"
    ''' <summary>
    ''' Sets the dirty flag to true.  This flag is used to determine if the
    ''' graph needs to be repainted.
    ''' </summary>
    Private Sub setDirtyFlag()
        bDirty = True
    End Sub

    Private Sub LineGraph_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Do nothing here right now
    End Sub

    ''' <summary>
    ''' Sets range to a value that is not just scaled based on min and max point 
    ''' values.
    ''' </summary>
    ''' <param name="minValue"> The minimum value to represent on the Y axis </param>
    ''' <param name="maxValue"> The maximum value to represent on the Y axis </param>
    Public Sub setRange(ByVal minValue As Integer, ByVal maxValue As Integer)
        Me.minValue = minValue
        Me.maxValue = maxValue
    End Sub

    ''' <summary>
    ''' Used to set the zoom.  When you zoom the values outside the zoom area are no longer 
    ''' visible...and get cut off. The Y axis will return to values only representative of the zoom area.
    ''' </summary>
    ''' <param name="minZoom"> Minimum percentage to zoom in, range 0.0 -> 100.0 </param>
    ''' <param name="maxZoom"> Maximum percentage to zoom in, range 0.0 -> 100.0 </param>
    Public Sub setZoomPercentages(ByVal minZoom As Double, ByVal maxZoom As Double)
        Me.minZoom = minZoom
        Me.maxZoom = maxZoom

        ' The flag must be set here, or drawLineGraph skips the redraw.
        setDirtyFlag()
        ' The graph is redrawn at once, and the zoom window applies unless bFull is set.
        drawLineGraph()
    End Sub

    ''' <summary>
    ''''<para>
    ''' Function called to set a new point with a date/time and a value and
    ''' tooltip attached.  The point is added to the points array.
    ''' Example: Set a point at 1:00PM with a value of 5.  Use Tooltip to set the 
    ''' tooltip
    ''' of the point that pops up on the chart when you hover over the point.  
    ''' itemName is the name of the line graph point at 1:00PM, the value gets 
    ''' stacked with other itemName values that are set at 1:00PM.
    ''' </para>
    ''' </summary>    
    ''' <param name="dateTime"> The date/time that you want to set the point to</param>
    ''' <param name="value"> The Y axis value that you want to set </param>
    ''' <param name="tooltip"> The tooltip that you want to attach to the point </param>
    ''' <param name="itemName"> the text floating within the row of data point for the x axis 
    ''' value.  Also groups </param>
    ''' 
    Public Sub setPoint(ByRef dateTime As Date, ByVal value As Double, 
                        ByVal tooltip As String, Optional ByVal itemName As String = "")

        Try
            ' The first point sets both bounds, and later points only widen them.
            If numPoints = 0 Then
                minValue = value
                maxValue = value
            Else
                minValue = Math.Min(minValue, value)
                maxValue = Math.Max(maxValue, value)
            End If

            Dim newPoint As LineGraphPoint = New LineGraphPoint(dateTime, value, tooltip, itemName)
            ' Points are appended in call order, unsorted. Each call copies the array to grow it
            ' by one.
            ReDim Preserve points(0 To numPoints)

            points(numPoints) = newPoint
            numPoints += 1
            setDirtyFlag()

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a new minute point with a date/time and a value.  The point is
    ''' added to the minutePoints array.
    ''' </summary>
    ''' <param name="dateTime"> The date/time you want to set the point to </param>
    ''' <param name="value"> The Y axis value that you want to set </param>
    Private Sub setPointMinute(ByRef dateTime As Date, ByVal value As Double)
        Try
            Dim newPoint As LineGraphPoint = New LineGraphPoint(dateTime, value, "", "")
            ReDim Preserve minutePoints(0 To numPointsMinute)

            minutePoints(numPointsMinute) = newPoint
            numPointsMinute += 1
            setDirtyFlag()

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a new hour point with a date/time and a value.  The point is
    ''' added to the hourPoints array.
    ''' </summary>
    ''' <param name="dateTime"> The date/time you want to set the point to </param>
    ''' <param name="value"> The Y axis value that you want to set </param>
    Private Sub setPointHour(ByRef dateTime As Date, ByVal value As Double)
        Try
            Dim newPoint As LineGraphPoint = New LineGraphPoint(dateTime, value, "", "")
            ReDim Preserve hourPoints(0 To numPointsHour)

            hourPoints(numPointsHour) = newPoint
            numPointsHour += 1
            setDirtyFlag()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    Private Sub setPointDay(ByRef dateTime As Date, ByVal value As Double)
        Try
            Dim newPoint As LineGraphPoint = New LineGraphPoint(dateTime, value, "", "")
            ReDim Preserve dayPoints(0 To numPointsDay)

            dayPoints(numPointsDay) = newPoint
            numPointsDay += 1
            setDirtyFlag()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Sorts the points array by date/time.
    ''' </summary>
    Public Sub sortPoints()
        System.Array.Sort(points, New LineGraphPointComparer)
    End Sub

    ''' <summary>
    ''' Truncates the seconds from a date/time object to round to the nearest
    ''' minute.
    ''' </summary>
    ''' <param name="dateTime"> Date/time object that you want truncated </param>
    ''' <returns></returns>
    Public Function TruncateDateTimeToMinute(ByRef dateTime As Date) As Date
        ' Truncate DateTime to minute
        Dim truncatedTime As TimeSpan = TimeSpan.FromMinutes(Math.Floor(dateTime.TimeOfDay.TotalMinutes))
        ' Example: 13:47:22 is 827.37 minutes into the day, floored to 827, giving 13:47:00 on the
        ' same date.
        Return dateTime.Date.Add(truncatedTime)
    End Function

    ''' <summary>
    ''' Truncates the minutes and seconds from a date/time object to round to the
    ''' nearest hour.
    ''' </summary>
    ''' <param name="dateTime"> Date/time object that you want truncated </param>
    ''' <returns></returns>

    Public Function TruncateDateTimeToHour(ByRef dateTime As Date) As Date
        ' Truncate DateTime to hour
        Dim truncatedTime As TimeSpan = TimeSpan.FromMinutes(Math.Floor(dateTime.TimeOfDay.TotalMinutes / 60) * 60)
        ' Example: 827.37 / 60 = 13.79, floored to 13, times 60 gives 780 minutes, so 13:47:22
        ' becomes 13:00:00.
        Return dateTime.Date.Add(truncatedTime)
    End Function

    Public Function TruncateDateTimeToDay(ByRef dateTime As Date) As Date
        ' Truncate DateTime to day
        Return dateTime.Date
    End Function
    ''' <summary>
    ''' Condenses points into the minutes, then hour and then day arrays.  This is used
    ''' to reduce the number of points that need to be drawn on the graph.
    ''' </summary>
    Public Sub condensePoints()
        ' The order matters. Hours are built from minutePoints and days from hourPoints, so each
        ' step reads the output of the one before. Call sortPoints before this.
        condensePointsToMinutes()
        condensePointsToHours()
        condensePointsToDays()
    End Sub

    Public Function testPrintMinutes() As String
        Dim printMinutesString As String = ""

        ' This loops over minutePoints, so condensePoints must have run after the points were set.
        If numPoints > 0 Then
            For i As Integer = 0 To minutePoints.GetUpperBound(0)
                printMinutesString = printMinutesString & "TPM" & minutePoints(i).getDateTime().ToString() & "    " & minutePoints(i).getPointValue.ToString() & vbNewLine
            Next
        End If
        testPrintMinutes = printMinutesString

    End Function

#End Region
#Region "private methods"
    ''' <summary>
    ''' This will get the average value while rounding minutes to the nearest minute
    ''' </summary>
    Private Sub condensePointsToMinutes()

        ' Resetting the count, as the hours and days do, lets condensePoints rebuild the minutes.
        ReDim minutePoints(0)
        numPointsMinute = 0
        If numPoints > 0 Then
            Dim lastDateTime1 As Date
            Dim lastDateTime2 As Date
            Dim total As Long
            Dim totalPoints As Integer

            ' Grouping only compares neighbours, so the points must be sorted first. A minute that
            ' reappears later in an unsorted array becomes a second entry. Example: values 5 and 9
            ' at 12:00:10 and 12:00:40 give one 12:00 point of 7.
            lastDateTime1 = TruncateDateTimeToMinute(points(0).getDateTime())
            total = points(0).getPointValue()
            totalPoints = 1

            For i As Integer = 1 To points.GetUpperBound(0)
                lastDateTime2 = TruncateDateTimeToMinute(points(i).getDateTime())
                If lastDateTime1 <> lastDateTime2 Then
                    setPointMinute(lastDateTime1, total / totalPoints)
                    total = 0
                    totalPoints = 0
                    lastDateTime1 = lastDateTime2
                End If
                totalPoints = totalPoints + 1
                total = total + points(i).getPointValue()
            Next
            setPointMinute(lastDateTime1, total / totalPoints)
        End If
    End Sub

    Private Sub condensePointsToHours()
        ' Resetting the count lets setPointHour fill the empty slot first, so calling
        ' condensePoints again rebuilds the hours.
        ReDim hourPoints(0)
        numPointsHour = 0
        If numPoints > 0 Then
            Dim lastDateTime1 As Date
            Dim total As Long
            Dim totalPoints As Integer

            ' This reads minutePoints, so condensePointsToMinutes must have run first. An hourly
            ' value is the mean of the minute means, so a minute with many samples counts the same
            ' as a minute with one.
            lastDateTime1 = TruncateDateTimeToHour(minutePoints(0).getDateTime())
            total = minutePoints(0).getPointValue()
            totalPoints = 1

            For i As Integer = 1 To minutePoints.GetUpperBound(0)
                If lastDateTime1 <> TruncateDateTimeToHour(minutePoints(i).getDateTime()) Then
                    setPointHour(lastDateTime1, total / totalPoints)
                    total = 0
                    totalPoints = 0
                    lastDateTime1 = TruncateDateTimeToHour(minutePoints(i).getDateTime())
                End If
                totalPoints = totalPoints + 1
                total = total + minutePoints(i).getPointValue()
            Next
            setPointHour(lastDateTime1, total / totalPoints)
        End If
    End Sub
    Private Sub condensePointsToDays()
        ReDim dayPoints(0)
        numPointsDay = 0
        If numPoints > 0 Then
            Dim lastDateTime1 As Date
            Dim total As Long
            Dim totalPoints As Integer

            ' Likewise each day is the mean of its hourly means.
            lastDateTime1 = TruncateDateTimeToDay(hourPoints(0).getDateTime())
            total = hourPoints(0).getPointValue()
            totalPoints = 1

            For i As Integer = 1 To hourPoints.GetUpperBound(0)
                If lastDateTime1 <> TruncateDateTimeToDay(hourPoints(i).getDateTime()) Then
                    setPointDay(lastDateTime1, total / totalPoints)
                    total = 0
                    totalPoints = 0
                    lastDateTime1 = TruncateDateTimeToDay(hourPoints(i).getDateTime())
                End If
                totalPoints = totalPoints + 1
                total = total + hourPoints(i).getPointValue()
            Next
            setPointDay(lastDateTime1, total / totalPoints)
        End If
    End Sub

    Private Sub drawDebugText(ByVal message As String, ByRef graphics As Graphics)
        Dim font As New Font("Arial", 3)
        Dim sb As New SolidBrush(Color.Black)
        Dim drawRect As New RectangleF(0, 0, PictureBox1.Width, PictureBox1.Height)
        Dim pen As New Pen(Color.Black, 1)

        Dim StrFormat As New StringFormat
        StrFormat.Alignment = StringAlignment.Center
        StrFormat.LineAlignment = StringAlignment.Center

        graphics.DrawString(message, font, sb, drawRect, StrFormat)
    End Sub
    Private Sub drawLines(ByRef graphics As Graphics, ByRef drawPoints() As LineGraphPoint,
                           ByVal drawWidth As Integer, ByVal drawHeight As Integer,
                           ByVal scaleMessage As String, ByVal bFull As Boolean)
        If drawPoints IsNot Nothing Then

            Dim lastIndex As Integer = drawPoints.GetUpperBound(0)

            If lastIndex > 0 Then
                ' The Y scale comes only from the points in view. The bottom edge is 0 and the top
                ' is the largest value inside the zoom window.
                Dim maxValue As Integer = -1000000
                Dim xDifference, yChangeRate As Double
                Dim lastX As Integer = 0
                Dim lastY As Integer = 0
                Dim notStarted As Boolean = True
                'This variable makes sure the line starts drawing on the chart when zoomed in 
                Dim newStartPoint As Integer = 0

                For i As Integer = 0 To lastIndex

                    ' This is the position of point i, from 0 at the left to 1 at the right,
                    ' compared against the zoom percentages divided by 100.
                    Dim valuePercentage As Double = i * 1.0 / (lastIndex * 1.0)

                    'Skip point if it isn't going to be drawn based on the zoom factor
                    'it starts at 0% on the left and ends at 100% on the right
                    If (bFull OrElse
                        (valuePercentage >= minZoom / 100 AndAlso
                         valuePercentage <= maxZoom / 100)) Then
                        maxValue = Math.Max(maxValue, drawPoints(i).getPointValue())
                    End If

                Next i

                'If you zoom in it makes the line look longer
                xDifference = (drawWidth * 1.0 / (lastIndex * 1.0)) / ((maxZoom - minZoom) / 100)
                ' With only zeros in view the largest is 0; they are drawn on the bottom edge.
                yChangeRate = drawHeight * 1.0 / (If(maxValue = 0, 1, maxValue) * 1.0)

                For i As Integer = 0 To lastIndex
                    Dim valuePercentage As Double = i * 1.0 / (lastIndex * 1.0)

                    If (bFull OrElse
                        (valuePercentage >= minZoom / 100 AndAlso
                         valuePercentage <= maxZoom / 100)) Then
                        If notStarted Then
                            notStarted = False
                            ' The first visible index becomes x = 0, so a zoomed window starts at
                            ' the left edge instead of off the chart.
                            newStartPoint = i
                            lastX = (i - newStartPoint) * 1.0 * xDifference
                            lastY = drawHeight - (drawPoints(i).getPointValue() * yChangeRate)
                        Else
                            ' Doubles assigned to Integer are rounded to the nearest whole pixel,
                            ' not truncated.
                            Dim x As Integer = (i - newStartPoint) * 1.0 * xDifference
                            Dim y As Integer = drawHeight - (drawPoints(i).getPointValue() * yChangeRate)

                            graphics.DrawLine(Pens.Black, lastX, lastY, x, y)
                            lastX = x
                            lastY = y
                        End If
                    End If
                Next i

                drawDebugText(scaleMessage, graphics)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a line chart with the most precise data based on width.
    ''' </summary>
    ''' <param name="graphics">Reference to the graphics to paint on</param>
    ''' <param name="viewWidth">The max width of the point array to draw</param>
    ''' <param name="viewHeight">The max height of the point array to draw</param>
    Public Sub drawLinesOnGraph(ByRef graphics As Graphics, ByVal viewWidth As Integer, ByVal viewHeight As Integer,
                                ByVal bFull As Boolean)
        Dim zoomInPercentage As Double = (maxZoom - minZoom) / 100.0

        ' This picks the finest level whose visible share fits the width. With 1500 raw points and
        ' zoom 10 to 20, 1500 * 0.1 = 150 is under a 200 pixel width, so the raw points are drawn.
        ' The day level is used whatever its count.
        If numPoints * zoomInPercentage < viewWidth Then
            drawLines(graphics, points, viewWidth, viewHeight, "all", bFull)
        ElseIf numPointsMinute * zoomInPercentage < viewWidth Then
            drawLines(graphics, minutePoints, viewWidth, viewHeight, "minute", bFull)
        ElseIf numPointsHour * zoomInPercentage < viewWidth Then
            drawLines(graphics, hourPoints, viewWidth, viewHeight, "hour", bFull)
        Else
            drawLines(graphics, dayPoints, viewWidth, viewHeight, "day", bFull)
        End If

    End Sub

    ''' <summary>
    ''' Draws the line graph if new data was added and saves as an image in memory.  This is 
    ''' so that repeated calls to this function do not redraw the graph unnecessarily.
    ''' </summary>
    Private Sub drawLineGraph(Optional ByVal bFull As Boolean = False)
        ' If there are no points to draw, we can't draw.
        If numPoints > 0 AndAlso bDirty Then
            ' The flag is cleared before drawing, so if drawing fails part-way nothing is redrawn
            ' until something sets the flag again.
            bDirty = False
            Dim img As New Bitmap(PictureBox1.Width, PictureBox1.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
            ' At 300 dpi the 3 point debug font is drawn about 3 * 300 / 72 = 12.5 pixels tall.
            ' Line coordinates stay in pixels.
            img.SetResolution(300, 300)
            Dim graphics As System.Drawing.Graphics = Drawing.Graphics.FromImage(img)
            graphics.Clear(Color.White)
            graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            Dim parentWidth = PictureBox1.Width
            drawLinesOnGraph(graphics, parentWidth, PictureBox1.Height, bFull)
            graphics.Dispose()

            ' The finished bitmap is kept as the image, so later paints reuse it until the flag is
            ' set again.
            Dim oldImage As Image = PictureBox1.Image
            PictureBox1.Image = img
            If oldImage IsNot Nothing Then oldImage.Dispose()
        End If
    End Sub

    Private Sub LineGraph_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Try
            ' Any drawing exception is dropped here, and the previous image stays on screen.
            drawLineGraph()
        Catch ex As Exception
            'Ignore error
        End Try
    End Sub

    ''' <summary>
    ''' Sets the text message at the bottom of the LineGraph control.
    ''' </summary>
    ''' <param name="message"> The message you want to set </param>
    Public Sub setStatusBarText(ByVal message As String)
        TextBox1.Text = message
        Exit Sub
    End Sub

    Private Function getFullHeight() As Integer
        getFullHeight = Me.Height
        If TextBox1.Visible Then
            getFullHeight -= TextBox1.Height
        End If
    End Function

    Private Sub LineGraph_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' A new size needs a new bitmap. The flag must be set before drawLineGraph, or it returns
        ' without drawing.
        setDirtyFlag()
        PictureBox1.Width = Me.Width
        ' The picture stops above the status line when that line is visible, so it does not cover
        ' it.
        PictureBox1.Height = getFullHeight()
        PictureBox1.Left = 0
        PictureBox1.Top = 0

        drawLineGraph()
    End Sub

#End Region
#Region "menu, popup menu specialized setup, buttons and clipboard"
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        'Handles showing the popup menu for right mouse click on photo
        If e.Button = MouseButtons.Right Then
            If e.Button = MouseButtons.Right Then
                ' The picture box sits at 0,0 inside this control, so its click location is also
                ' the right position relative to Me.
                getPopupContextMenuStrip.Show(Me, e.Location)
            End If
            MyBase.OnMouseClick(e)
        End If
    End Sub

    ''' <summary>
    ''' Get the context menu
    ''' </summary>
    ''' <returns>The context menu</returns>
    Public Function getPopupContextMenuStrip() As ContextMenuStrip
        ' A new menu is built on every right-click.
        Dim m_ContextMenu As New ContextMenuStrip
        Dim ctxItem As ToolStripItem

        Dim popupMenuActionCopyToClipboard = 1

        ' Set Copy to Clipboard
        ctxItem = m_ContextMenu.Items.Add("Copy Chart to Clipboard")
        AddHandler ctxItem.Click, AddressOf Me.CopyToClipboard
        ' Tag 1 marks the copy action.
        ctxItem.Tag = popupMenuActionCopyToClipboard


        Return m_ContextMenu
    End Function

    ''' <summary>
    ''' Copies the image shown to the clipboard
    ''' </summary>
    ''' <param name="sender">sender object</param>
    ''' <param name="e">The event arguments</param>
    ''' <remarks></remarks>
    Private Sub CopyToClipboard(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This copies the last rendered bitmap, not a fresh drawing.
        Clipboard.SetDataObject(PictureBox1.Image, True)
    End Sub
#End Region
End Class

Public Class LineGraphPoint
    Private dateTime As Date
    Private value As Long
    Private tooltip As String
    Private itemName As String
    Public Sub New(ByRef dateTime As Date, value As Double,
                   tooltip As String, Optional ByVal itemName As String = "")
        Me.dateTime = dateTime
        ' The value is kept as a Long, so a Double is rounded to the nearest whole number, with
        ' ties going to the even one. An average of 6.5 becomes 6 and 7.5 becomes 8.
        Me.value = value
        Me.tooltip = tooltip
        Me.itemName = itemName
    End Sub
    Public Function getDateTime() As Date
        getDateTime = dateTime
    End Function

    Public Function getPointValue() As Long
        getPointValue = value

    End Function
End Class

Friend Class LineGraphPointComparer
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                 Implements IComparer.Compare
        Dim point1 As LineGraphPoint = CType(x, LineGraphPoint)
        Dim point2 As LineGraphPoint = CType(y, LineGraphPoint)

        ' Points are ordered by time only. Array.Sort is not stable, so points with the same time
        ' may end up in any order.
        Return Date.Compare(point1.getDateTime(), point2.getDateTime())

    End Function 'IComparer.Compare
End Class
