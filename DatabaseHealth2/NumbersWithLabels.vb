' Draws a row of labelled tiles, one for each of the first entries stored, into a bitmap shown by
' PictureBox1, and reports which tile was clicked. Callers add values with setChartPoint, which
' keeps up to maxPoints entries in three parallel arrays, largest first unless sortOnInsert is
' off, and only marks the control dirty. DrawNumbersWithLabels rebuilds the bitmap when that flag
' is set, on Paint, Resize or a selection change, drawing each tile's tooltip text, its name below
' it, and the title. Click handling repeats the tile-width arithmetic of drawBars to map an x
' position back to an array index, and a right-click menu copies the bitmap to the clipboard.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class NumbersWithLabels
    ''' <summary>
    ''' Raised for every non-right click; X carries the clicked entry's value converted to Integer,
    ''' not a pixel position, and a click outside any tile sends -1 with empty strings.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, X As Integer, tooltip As String, name As String)
    ''' <summary>
    ''' Upper limit for numColumns; the arrays keep one slot past it.
    ''' </summary>
    Dim maxPoints As Integer = 10
    ''' <summary>
    ''' Each array holds indices 0 to 10, eleven slots, and grows to 0 to maxPoints when setMaxPoints
    ''' goes above 10. The extra slot receives the entry pushed off the end during insertion.
    ''' </summary>
    Dim chartPoints(10) As Double
    Dim names(10) As String
    Dim tooltips(10) As String
    ''' <summary>
    ''' Count of filled slots, in use from index 0 to numColumns - 1 and never above maxPoints.
    ''' </summary>
    Dim numColumns As Integer = 0
    Dim maxValue As Double = 0.0
    ''' <summary>
    ''' Set by data and size changes and cleared by DrawNumbersWithLabels, which draws nothing while
    ''' it is False.
    ''' </summary>
    Dim bDirty As Boolean = False
    ''' <summary>
    ''' Most tiles drawn and hit-tested at once; nothing here changes it.
    ''' </summary>
    Dim numRowsToDisplay As Integer = 20
    Dim title As String = ""
    ''' <summary>
    ''' Tiles whose name equals this get the selected colour; because it starts empty, entries added
    ''' without a name match it until a name is set.
    ''' </summary>
    Dim selectedItemByName As String = ""
    Public Sub New()
        InitializeComponent()
    End Sub
    Dim sortOnInsert As Boolean = True
    Public Sub setSortOnInsert(ByVal setting As Boolean)
        sortOnInsert = setting
    End Sub
    Public Sub setTitle(ByVal title As String)
        Me.title = title
    End Sub
    ''' <summary>
    ''' Forces the dirty flag so the new highlight is drawn at once rather than on the next Paint.
    ''' </summary>
    Public Sub setSelectedItemByName(ByVal itemName As String)
        selectedItemByName = itemName
        bDirty = True
        DrawNumbersWithLabels()
    End Sub
    ''' <summary>
    ''' Arrays only ever grow; lowering the value leaves them as they are, and ClearPoints then
    ''' resets only slots 0 to the new maxPoints.
    ''' </summary>
    Public Sub setMaxPoints(ByVal points As Integer)
        maxPoints = points
        If points > chartPoints.GetUpperBound(0) Then
            ReDim Preserve chartPoints(points)
            ReDim Preserve names(points)
            ReDim Preserve tooltips(points)
        End If
    End Sub
    Private Sub setDirtyFlag()
        bDirty = True
    End Sub
    ''' <summary>
    ''' Every slot is reset to -1, so any real value, which must be above -1, beats an empty slot
    ''' during insertion; the visible image is blanked at once without waiting for a repaint.
    ''' </summary>
    Public Sub ClearPoints()
        For i As Integer = 0 To maxPoints
            chartPoints(i) = -1
            names(i) = ""
            tooltips(i) = ""
        Next
        numColumns = 0
        If PictureBox1.Width > 0 And PictureBox1.Height > 0 Then
            Dim myBitmap As New Bitmap(PictureBox1.Width, PictureBox1.Height, Imaging.PixelFormat.Format32bppPArgb)
            myBitmap.SetResolution(300, 300)
            Dim gfx As Graphics = Graphics.FromImage(myBitmap)
            gfx.Clear(ColorHelper.getColors("horizontalpanelbackground"))
            gfx.Dispose()
            Dim oldImage As Image = PictureBox1.Image
            PictureBox1.Image = myBitmap
            If oldImage IsNot Nothing Then oldImage.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Values of -1 or below are ignored. The loop also visits index numColumns, so the carried
    ''' entry lands in the first free slot, or in the spare slot maxPoints once the list is full.
    ''' Example, sorted: [5, 3] plus 4 swaps at index 1 giving [5, 4] carrying 3, which then
    ''' replaces the -1 at index 2. With sorting off every slot swaps, so the new entry goes to
    ''' index 0 and the rest shift right. Ties keep the older entry first because the comparison is
    ''' strict.
    ''' </summary>
    Public Sub setChartPoint(ByVal value As Double, ByVal tooltip As String, Optional itemName As String = "")
        Try
            If value > -1 Then
                If numColumns = 0 Then
                    chartPoints(numColumns) = value
                    tooltips(numColumns) = tooltip
                    names(numColumns) = itemName
                ElseIf numColumns > 0 Then
                    For i As Integer = 0 To numColumns
                        If value > chartPoints(i) Or sortOnInsert = False Then
                            Dim tempValue As Double = chartPoints(i)
                            Dim tempTooltip As String = tooltips(i)
                            Dim tempName As String = names(i)

                            chartPoints(i) = value
                            tooltips(i) = tooltip
                            names(i) = itemName

                            value = tempValue
                            tooltip = tempTooltip
                            itemName = tempName
                        End If
                    Next
                End If
                numColumns += 1
                If numColumns > maxPoints Then
                    numColumns = maxPoints
                End If
                ' Nothing is drawn here; the new entry appears on the next Paint, Resize or
                ' selection change.
                setDirtyFlag()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Must match drawBars: tile width is the box width divided by the smaller of numRowsToDisplay
    ''' and numColumns, rounded, capped at 300. Example: width 600 and 4 columns give 150, so x 320
    ''' is index 2; width 1000 and 2 columns give 300, so x 700 gives 2, which is not below 2 and
    ''' returns -1. posY is only checked for being non-negative.
    ''' </summary>
    Public Function getClickedObject(ByVal posX As Integer, ByVal posY As Integer) As Integer
        getClickedObject = -1
        If posX >= 0 And posY >= 0 And numColumns > 0 Then
            Dim numberOfBarsFor100Percent As Integer = numRowsToDisplay
            If numberOfBarsFor100Percent > numColumns Then
                numberOfBarsFor100Percent = numColumns
            End If
            Dim maxBarWidth As Integer = PictureBox1.Width / numberOfBarsFor100Percent
            If maxBarWidth > 300 Then
                maxBarWidth = 300
            End If
            Dim lineNumber As Integer = posX \ maxBarWidth
            If lineNumber < numberOfBarsFor100Percent Then
                getClickedObject = lineNumber
            End If
        End If
    End Function
    Private Sub PictureBox1_Click(sender As Object, e As MouseEventArgs) Handles PictureBox1.Click
        ' Right clicks are left to PictureBox1_MouseClick, which shows the menu.
        If e.Button <> MouseButtons.Right Then
            Dim lineNumber As Integer = getClickedObject(e.X, e.Y)
            If lineNumber > -1 Then
                RaiseEvent ChartClicked(sender, chartPoints(lineNumber), tooltips(lineNumber), names(lineNumber))
            Else
                RaiseEvent ChartClicked(sender, -1, "", "")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the title in the top-right corner in half-transparent black; the bounds cover the
    ''' whole control, so long titles wrap rather than clip.
    ''' </summary>
    Private Sub drawTitle(ByRef graphics As Graphics)
        Try
            Dim fromTop As Integer = 0
            Dim fromLeft As Integer = 0
            Dim gradientWidth As Integer = Me.Width
            Dim gradientHeight As Integer = Me.Height
            Dim fontSize As Integer = 6

            Dim myFont As New Font("Tahoma", fontSize)
            Dim myBrush As New SolidBrush(Color.FromArgb(128, Color.Black))
            Dim stringBounds As New RectangleF(fromLeft, fromTop, gradientWidth, gradientHeight)
            Dim sFormat As New StringFormat
            sFormat.Alignment = StringAlignment.Far
            sFormat.LineAlignment = StringAlignment.Near
            graphics.DrawString(title, myFont, myBrush, stringBounds, sFormat)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The flag is cleared before drawing, so an exception part way through does not trigger a
    ''' retry on every Paint. At 300 DPI, point-sized fonts come out several times larger in pixels,
    ''' which is why the tile text uses small point sizes. The old image is disposed only after the
    ''' new one is assigned, so the box never holds a disposed bitmap.
    ''' </summary>
    Private Sub DrawNumbersWithLabels()
        If bDirty Then
            bDirty = False
            If PictureBox1.Width > 0 And PictureBox1.Height > 0 Then
                Dim myBitmap As New Bitmap(PictureBox1.Width, PictureBox1.Height, Imaging.PixelFormat.Format32bppPArgb)
                myBitmap.SetResolution(300, 300)
                Dim gfx As Graphics = Graphics.FromImage(myBitmap)
                gfx.Clear(ColorHelper.getColors("horizontalpanelbackground"))
                gfx.InterpolationMode = InterpolationMode.HighQualityBicubic
                gfx.SmoothingMode = SmoothingMode.AntiAlias
                gfx.TextRenderingHint = TextRenderingHint.AntiAlias
                If numColumns > 0 Then
                    calculateMaxValue()
                    drawBars(gfx)
                End If
                drawTitle(gfx)
                gfx.Dispose()
                Dim oldImage As Image = PictureBox1.Image
                PictureBox1.Image = myBitmap
                If oldImage IsNot Nothing Then oldImage.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every tile fills the full height regardless of its value; Inflate leaves a one-pixel gap
    ''' between neighbours.
    ''' </summary>
    Private Sub DrawOneBar(ByRef graphics As Graphics, ByVal offset As Integer, ByVal barHeight As Integer, ByVal barWidth As Integer, ByVal name As String)
        Try
            Dim linePen As New Pen(Color.Black, 1)
            Dim barColor As SolidBrush
            If name = selectedItemByName Then
                barColor = New SolidBrush(ColorHelper.getColors("databaseloginsquaresselected"))
            Else
                barColor = New SolidBrush(ColorHelper.getColors("databaseloginsquares"))
            End If
            Dim r As New Rectangle(barWidth * offset, 1, barWidth, barHeight)
            r.Inflate(-1, -1)
            graphics.FillRectangle(barColor, r)
            graphics.DrawRectangle(linePen, r)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Tries 9pt, then 7pt, then cuts the 7pt text shorter until it fits within barWidth - 3, and
    ''' returns the width drawn or 0 if nothing fitted. The text starts 10 pixels lower when a title
    ''' exists, leaving room for it.
    ''' </summary>
    Private Function DrawToolTip(ByRef graphics As Graphics, ByVal offset As Integer, ByVal barHeight As Integer, ByVal barWidth As Integer) As Integer
        DrawToolTip = 0
        Try
            Dim textBrush As New SolidBrush(Color.Black)
            Dim startingY As Integer = 1
            If title.Length > 0 Then
                startingY = 10
            End If

            Dim r As New Rectangle(barWidth * offset, startingY, barWidth, barHeight - startingY)

            Dim drawFormat As New StringFormat
            drawFormat.Alignment = StringAlignment.Center
            drawFormat.LineAlignment = StringAlignment.Center
            Dim drawFont As New Font("Arial", 9)
            Dim textWidth As SizeF = graphics.MeasureString(tooltips(offset), drawFont)
            If textWidth.Width < barWidth - 3 Then
                drawFormat.Alignment = StringAlignment.Center
                graphics.DrawString(tooltips(offset), drawFont, textBrush, r, drawFormat)
                DrawToolTip = textWidth.Width
            Else
                drawFont = New Font("Arial", 7)
                textWidth = graphics.MeasureString(tooltips(offset), drawFont)
                If textWidth.Width < barWidth - 3 Then
                    drawFormat.Alignment = StringAlignment.Center
                    graphics.DrawString(tooltips(offset), drawFont, textBrush, r, drawFormat)
                    DrawToolTip = textWidth.Width
                Else
                    Dim textToDraw As String = tooltips(offset)
                    Dim length As Integer = Min(textToDraw.Length, 300)
                    ' The cut shrinks by 20 above 100 characters, then 10, 5 and finally 1, so
                    ' long text converges quickly. Example: 150 goes to 130, 110, 90, 80, 70, 60,
                    ' 55 and so on. The loop stops at one character without measuring it, so two
                    ' is the shortest text drawn.
                    While length > 1
                        textWidth = graphics.MeasureString(textToDraw, drawFont)
                        If textWidth.Width < barWidth - 3 Then
                            drawFormat.Alignment = StringAlignment.Center
                            graphics.DrawString(textToDraw, drawFont, textBrush, r, drawFormat)
                            DrawToolTip = textWidth.Width
                            length = 0
                        Else
                            If length > 100 Then
                                length -= 20
                            ElseIf length > 60 Then
                                length -= 10
                            ElseIf length > 40 Then
                                length -= 5
                            Else
                                length -= 1
                            End If
                            textToDraw = textToDraw.Substring(0, length)
                        End If
                    End While
                End If
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Bottom-centred in rect at 4pt; only when shrink is set does it retry at 3pt and 2pt. Returns
    ''' the width drawn, or 0 when nothing fitted.
    ''' </summary>
    Private Function DrawName(ByRef graphics As Graphics, ByVal textToDraw As String, ByRef rect As Rectangle, ByVal shrink As Boolean) As Integer
        DrawName = 0
        Try
            Dim drawFormat As New StringFormat
            drawFormat.Alignment = StringAlignment.Center
            drawFormat.LineAlignment = StringAlignment.Far
            Dim textBrush As New SolidBrush(Color.Black)
            Dim drawFont As New Font("Arial", 4)
            Dim width As SizeF = graphics.MeasureString(textToDraw, drawFont)
            If width.Width < rect.Width Then
                graphics.DrawString(textToDraw, drawFont, textBrush, rect, drawFormat)
                DrawName = width.Width
            ElseIf shrink Then
                drawFont = New Font("Arial", 3)
                width = graphics.MeasureString(textToDraw, drawFont)
                If width.Width < rect.Width Then
                    graphics.DrawString(textToDraw, drawFont, textBrush, rect, drawFormat)
                    DrawName = width.Width
                Else
                    drawFont = New Font("Arial", 2)
                    width = graphics.MeasureString(textToDraw, drawFont)
                    If width.Width < rect.Width Then
                        graphics.DrawString(textToDraw, drawFont, textBrush, rect, drawFormat)
                        DrawName = width.Width
                    End If
                End If
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Function
    Private Sub drawOneBarWithText(ByRef graphics As Graphics, ByVal offset As Integer, ByVal barWidth As Integer, ByVal barHeight As Integer, ByVal numToDisplay As Integer)
        DrawOneBar(graphics, offset, barHeight, barWidth, names(offset))
        Dim toolTipWidth As Integer = DrawToolTip(graphics, offset, barHeight, barWidth)
        ' A tile whose tooltip could not be fitted gets no name either.
        If toolTipWidth > 0 Then
            Dim r As New Rectangle(barWidth * offset, 1, barWidth, barHeight)
            DrawName(graphics, names(offset), r, True)
        End If
    End Sub
    ''' <summary>
    ''' Only the first min(numRowsToDisplay, numColumns) entries are drawn, left to right in array
    ''' order, so with sorting on the largest value is leftmost.
    ''' </summary>
    Private Sub drawBars(ByRef graphics As Graphics)
        calculateMaxValue()
        Dim numberOfBarsFor100Percent As Integer = numRowsToDisplay
        If numberOfBarsFor100Percent > numColumns Then
            numberOfBarsFor100Percent = numColumns
        End If
        Dim maxBarWidth As Integer = PictureBox1.Width / numberOfBarsFor100Percent
        If maxBarWidth > 300 Then
            maxBarWidth = 300
        End If
        Dim maxBarHeight As Integer = PictureBox1.Height - 1
        For i As Integer = 0 To numberOfBarsFor100Percent - 1
            drawOneBarWithText(graphics, i, maxBarWidth, maxBarHeight, numberOfBarsFor100Percent)
        Next
    End Sub
    ''' <summary>
    ''' Starts from 0, so the result is never negative, and only filled slots are read.
    ''' </summary>
    Public Sub calculateMaxValue()
        maxValue = 0.0
        For i As Integer = 0 To numColumns - 1
            maxValue = Max(maxValue, chartPoints(i))
        Next
    End Sub
    ''' <summary>
    ''' Exceptions are swallowed, so a failed draw leaves the previous image in place.
    ''' </summary>
    Private Sub NumbersWithLaels_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Try
            DrawNumbersWithLabels()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' PictureBox1 is kept at 0,0 filling the control, so its mouse coordinates equal the
    ''' control's, which PictureBox1_MouseClick relies on when showing the menu.
    ''' </summary>
    Private Sub NumbersWithLaels_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        setDirtyFlag()
        PictureBox1.Width = Me.Width
        PictureBox1.Height = Me.Height
        PictureBox1.Left = 0
        PictureBox1.Top = 0
        DrawNumbersWithLabels()
    End Sub
    Dim popupMenu As ContextMenuStrip
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        If e.Button = MouseButtons.Right Then
            If e.Button = MouseButtons.Right Then
                ' The menu is built on the first right-click and reused.
                If popupMenu Is Nothing Then
                    popupMenu = getPopupContextMenuStrip()
                End If
                With popupMenu
                    .Show(Me, e.Location)
                End With
            End If
            ' Passes the right click on as the control's own MouseClick event.
            MyBase.OnMouseClick(e)
        End If
    End Sub
    Public Function getPopupContextMenuStrip() As ContextMenuStrip
        getPopupContextMenuStrip = New ContextMenuStrip()
        ' Tag 1 marks the item; the click handler does not read it.
        Dim tsi As ToolStripItem = getPopupContextMenuStrip.Items.Add("Copy Chart to Clipboard")
        AddHandler tsi.Click, AddressOf CopyToClipboard
        tsi.Tag = 1
    End Function
    Private Sub CopyToClipboard(sender As Object, e As EventArgs)
        ' Passing True keeps the image on the clipboard after the application exits.
        Clipboard.SetDataObject(PictureBox1.Image, True)
    End Sub
    ''' <summary>
    ''' The menu is created lazily and owned here, so it is disposed together with the control.
    ''' </summary>
    Private Sub NumbersWithLabels_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If popupMenu IsNot Nothing Then
            popupMenu.Dispose()
        End If
    End Sub

End Class
