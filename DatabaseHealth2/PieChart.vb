' Draws a pie chart of up to sixteen positive values into an image shown in a picture box. A text
' box below the chart shows the tooltip of the slice under the mouse. Callers add values with
' setChartPoint, which keeps the parallel value, tooltip and name arrays sorted largest first and
' marks the chart dirty. Painting and resizing call drawPieBitmaps, which redraws only while the
' dirty flag is set. Each redraw renders the stacked layers and the labels, and gives each slice
' its own black-on-white bitmap that mouse moves and clicks sample to find the slice under the
' cursor.
Imports System.Windows.Forms


Public Class PieChart

    ''' <summary>
    ''' Raised by a click with any button but the right one on a slice, passing that slice's value,
    ''' tooltip and name.
    ''' </summary>
    Event ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)

    ''' <summary>
    ''' Cap on the number of slices. The arrays have 21 slots, so slot maxPoints is still valid when
    ''' setChartPoint pushes an item past the cap.
    ''' </summary>
    Dim maxPoints As Integer = 16
    ''' <summary>
    ''' Parallel arrays indexed by slice: slot i of chartPoints, names and tooltips describe the
    ''' same slice, and chartPoints slots never filled hold -1.0.
    ''' </summary>
    Dim chartPoints(20) As Double
    Dim names(20) As String
    Dim tooltips(20) As String
    ''' <summary>
    ''' Each entry is rebuilt when the top face is drawn, and getClickedObject reads it.
    ''' </summary>
    Dim bitmaps(20) As Bitmap    'for mapping mouse events to pie slices
    Dim numColumns As Integer = 0
    ''' <summary>
    ''' Sum of the drawn values. It is recomputed only in drawPieBitmaps, so it stays 0 until the
    ''' first render.
    ''' </summary>
    Dim totalPoints As Double = 0.0

    ''' <summary>
    ''' Index of the slice last hovered or clicked, or -1 for none. Drawing pulls this slice outward
    ''' and pushes its label further out.
    ''' </summary>
    Dim selectedSlice as integer = -1
    ''' <summary>
    ''' drawPieBitmaps does nothing while this is False, so every state change must set it before a
    ''' repaint.
    ''' </summary>
    Dim bDirty As Boolean = False

    Private Sub PieChart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = ColorHelper.getColors("pieChartBackground")
    End Sub

    ''' <summary>
    ''' Adds only the first numColumns values, so an item pushed into slot maxPoints past the cap is
    ''' not counted.
    ''' </summary>
    Sub calculateTotalPoints()
        totalPoints = 0.0
        For i = 0 To numColumns-1
            totalPoints += chartPoints(i)
        Next
    End Sub

    Private Sub setDirtyFlag()
            bDirty = True
    End Sub

    ''' <summary>
    ''' Values of zero or below are ignored. The new item is carried through the filled slots.
    ''' Wherever it is larger than the stored value, the two swap and the displaced item is carried
    ''' on, which keeps the arrays in descending order. For example, with [5, 3] and a value of 4,
    ''' slot 1 becomes 4 and the carried 3 lands in slot 2, because unfilled slots hold -1.
    ''' </summary>
    Public Sub setChartPoint(value As Double, tooltip As String, Optional ByVal itemName As String = "")
        Try
            If value > 0 Then
                'Write a simple sort into the the arrays for now
                'Implies quicksort if any more points are added
                If numColumns = 0 Then
                    chartPoints(numColumns) = value
                    tooltips(numColumns) = tooltip
                    names(numColumns) = itemName
                Else If numColumns > 0 Then
                    ' The loop runs one slot past the last filled one, so the smallest carried
                    ' item lands in the first free slot.
                    For i = 0 To numColumns
                        If value > chartPoints(i)
                            Dim oldvalue As Double = chartPoints(i)
                            Dim oldTooltip As String = tooltips(i)
                            Dim oldName As String=names(i)
                            chartPoints(i) = value
                            tooltips(i) = tooltip
                            names(i) = itemName
                            value = oldvalue
                            tooltip = oldTooltip
                            itemName = oldName
                        End if
                    Next
                End If
                numColumns += 1
                ' Once the chart is full the count stays at 16, and the smallest item is left in
                ' slot 16, outside the drawn range.
                If numColumns > maxPoints Then
                    numColumns = maxPoints
                End If
                setDirtyFlag()
            End If
        Catch ex as Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first slice whose hit-test bitmap has an opaque black pixel at the point. It
    ''' returns -1 when a coordinate is negative, when there are no slices, or when no bitmap has
    ''' black at that point.
    ''' </summary>
    Function getClickedObject(posX As Integer, posY As Integer) As Integer
        getClickedObject = -1'none
        Try
            If posX >= 0 And posY >=0 And numColumns > 0 Then
                For i = 0 To numColumns-1
                    If Not (bitmaps(i) Is Nothing) Then
                        If (posY < bitmaps(i).Height) And (posX < bitmaps(i).Width) Then
                            Dim p As Color = bitmaps(i).GetPixel(posX, posY)
                            Dim s As String = p.Name
                            ' "ff000000" is the ARGB name of opaque black, the fill colour used in
                            ' drawPieHittestBitmap. The white background does not match.
                            If s = "ff000000" Then
                                getClickedObject = i
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when no slice is under the point.
    ''' </summary>
    Function getCurrentTooltip(posX As Integer, posY As Integer) As String
        getCurrentTooltip = ""
        Try
            Dim index As Integer = getClickedObject(posX, posY )
            If index > -1 Then
                getCurrentTooltip = tooltips(index)
                ' Line breaks become single spaces so the tooltip fits the one-line text box; for
                ' example, "a", CR, LF, "b" becomes "a b". LTrim then drops leading spaces.
                getCurrentTooltip = getCurrentTooltip.Replace(Chr(13) & Chr(10), Chr(13))
                getCurrentTooltip = getCurrentTooltip.Replace(Chr(13), " ")
                getCurrentTooltip = LTrim(getCurrentTooltip)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Function

    Sub HandleMouseMove(posX As Integer, posY As Integer)
        Try
            Dim s= getCurrentTooltip(posX, posY)
            ' The text is assigned only when it changes, so an unchanged tooltip is not rewritten
            ' on every mouse move.
            If s <> TextBox1.Text Then
                TextBox1.Text = s
            End If
            'For a high point count, dont recalculate all handles each time
            'Alternative: draw triangles in the backbuffer with unique color
            If totalPoints > 1 Then
                ' totalPoints is set only by a render, so no hover redraw happens before the first
                ' one. The dirty flag is set before Refresh because drawPieBitmaps skips a clean
                ' chart.
                selectedSlice = getClickedObject(posX, posY)
                setDirtyFlag()
                Me.Refresh()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Handles every button except the right one, which PictureBox1_MouseClick takes. The event is
    ''' raised before the redraw, with the slice index already stored in selectedSlice.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As MouseEventArgs) Handles PictureBox1.Click
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then
            Try
                selectedSlice = getClickedObject(e.X, e.Y)
                if selectedSlice > -1 Then
                    'generate a click event
                    RaiseEvent ChartClicked(sender, chartPoints(selectedSlice), tooltips(selectedSlice), names(selectedSlice))
                End If
            Catch ex As Exception
                DebugMessages.Send("First half:" & Chr(13) & Chr(10) & ex.Message)
            End Try

            Try
                'For a high point count, dont recalculate all handles each time
                'Alternative: draw triangles in the backbuffer with unique color
                If totalPoints > 1 Then
                    setDirtyFlag()
                    Me.Refresh()
                End If
            Catch ex As Exception
                DebugMessages.Send("Second half:" & Chr(13) & Chr(10) & ex.Message)
            End Try

        End If
    End Sub
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If e.Button = MouseButtons.Right Then
                ' A new one-item menu is built on each right click.
                Dim contextMenu1 As ContextMenuStrip = getPopupContextMenuStrip
                contextMenu1.Show(Me, e.Location)
            End If
            MyBase.OnMouseClick((e))

        End If
    End Sub

    ''' <summary>
    ''' The single item's Click is wired to CopyToClipboard.
    ''' </summary>
    Function getPopupContextMenuStrip() As ContextMenuStrip
        getPopupContextMenuStrip = New ContextMenuStrip
        Dim ts As System.Windows.Forms.ToolStripItem = getPopupContextMenuStrip.Items.Add("Copy Chart to Clipboard")
        AddHandler ts.Click, AddressOf CopyToClipboard
        ts.Tag = 1
    End Function

    Private Sub CopyToClipboard(sender As Object, e As EventArgs)
        ' Copies the bitmap shown last, not a fresh render. With the copy flag, the data remains
        ' on the clipboard after the application exits.
        If PictureBox1.Image IsNot Nothing Then
            Clipboard.SetDataObject(PictureBox1.Image, True)
        End If

    End Sub

    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        HandleMouseMove(e.X, e.Y)
    End Sub

    Private Sub PieChart_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        drawPieBitmaps()
    End Sub

    ''' <summary>
    ''' Renders into a new 32bpp premultiplied ARGB bitmap the size of the picture box. The previous
    ''' image is disposed only after the new one is assigned, so the picture box never holds a
    ''' disposed image. The flag is cleared first, so a failed render is not retried until something
    ''' sets it again.
    ''' </summary>
    Private Sub drawPieBitmaps()
        Try
            If numColumns > 0 Then
                If bDirty Then
                    bDirty = False
                    If (PictureBox1.Width > 0) And (PictureBox1.Height > 0) Then
                        Dim Bitmap As Bitmap = New Bitmap(PictureBox1.Width, PictureBox1.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                        ' At 300 dpi, point-sized fonts scale up: the 3-point label font in
                        ' drawPieLabel comes out as 3 / 72 × 300 = 12.5 pixels.
                        Bitmap.SetResolution(300, 300)
                        Dim chartGraphics As Graphics = System.Drawing.Graphics.FromImage(Bitmap)
                        chartGraphics.Clear(ColorHelper.getColors("pieChartBackground"))
                        chartGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        chartGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        chartGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
                        ' Totals are recomputed first because drawPie and drawLabels divide each
                        ' value by totalPoints.
                        calculateTotalPoints()
                        drawPie(chartGraphics)
                        drawLabels(chartGraphics)
                        chartGraphics.Dispose()
                        Dim oldImage As Image = PictureBox1.Image
                        PictureBox1.Image = Bitmap
                        If oldImage IsNot Nothing Then
                            oldImage.Dispose()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Height available to the chart: the control's height minus the text box's height when the
    ''' text box is visible.
    ''' </summary>
    Private Function getFullHeight() As Integer
        getFullHeight = Me.Height
        Try
            If TextBox1.Visible Then
                getFullHeight -= TextBox1.Height
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the slice's bitmap with a new one at the picture box size, disposing the old one
    ''' first. The rect passed in already carries any pull-out offset, so the hit area matches the
    ''' drawn top face.
    ''' </summary>
    Private Sub drawPieHittestBitmap(ByRef rect As Rectangle, startAngle As Single, sweepAngle As Single, sliceIndex As Integer)
        ' draw the segment onto its own hit test bitmap:
        Try
            If bitmaps(sliceIndex) IsNot Nothing Then
                bitmaps(sliceIndex).Dispose()
            End If
            bitmaps(sliceIndex) = New Bitmap(PictureBox1.Width, PictureBox1.Height, System.Drawing.Imaging.PixelFormat.Format16bppRgb555)
            bitmaps(sliceIndex).SetResolution(300, 300)
            Dim mapGraphics As Graphics = System.Drawing.Graphics.FromImage(bitmaps(sliceIndex))
            mapGraphics.Clear(Color.White)
            mapGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            mapGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            mapGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            mapGraphics.FillPie(Brushes.Black, rect, startAngle, sweepAngle)
            mapGraphics.Dispose()
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the name in a 400 by 200 box, centred both ways on a point along the slice's middle
    ''' angle. That point is a third of the smaller chart dimension from the centre, or 10 pixels
    ''' further out for the selected slice.
    ''' </summary>
    Private Sub drawPieLabel(ByRef graphics As Graphics, ByRef rect As Rectangle, startAngle As Single, sweepAngle As Single, sliceIndex As Integer)
        Try
            If sweepAngle > 2 Then
                Dim font As Font = New Font("Arial", 3)
                Dim brush As SolidBrush = New SolidBrush(System.Drawing.Color.Black)
                ' 2. Calculate centre of pie slice and draw text
                ' Text drawn offset from centre of pie slice.
                Dim radius As Integer = System.Math.Min(rect.Height / 3, rect.Width / 3)
                if sliceIndex = selectedSlice Then
                    radius += 10
                End If
                ' CInt rounds the middle angle to a whole degree.
                Dim v As Vector = New Vector(rect.Width / 2, rect.Height / 2, radius, CInt(startAngle + sweepAngle / 2 ))
                Dim textOffset As New RectangleF(CSng(v.endX - 200), CSng(v.endY - 100), 400, 200)
                Dim drawFormat As New StringFormat()
                drawFormat.Alignment = StringAlignment.Center
                drawFormat.LineAlignment = StringAlignment.Center
                graphics.DrawString(names(sliceIndex), font, brush, textOffset, drawFormat)
                font.Dispose()
                brush.Dispose()
                drawFormat.Dispose()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Labels use the full rectangle without the 35-pixel inset, and only slices wider than 10
    ''' degrees get one; for example, 2 out of a total of 100 sweeps 7.2 degrees and gets no label.
    ''' </summary>
    Private Sub drawLabels(ByRef graphics As Graphics)
        Try
            Dim startAngle As Single = 0.0F
            Dim sweepAngle As Single = 0.0F
            ' Loop of data and draw labels.
            For i As Integer = 0 To numColumns-1 Step 1
                ' 1. Setup rect, called method needs changed value so rect can be updated:
                Dim rect As New Rectangle(0, 0, Me.Width, getFullHeight())
                ' Data to Angle - Work out the sweep angle:
                Dim dataAsPct As Double = chartPoints(i) / totalPoints
                sweepAngle = CSng((360.0F * dataAsPct))
                ' Draw the label of the pie segment.
                If sweepAngle > 10 Then
                    drawPieLabel(graphics, rect, startAngle, sweepAngle, i)
                End If
                ' Add start angle to sweep angle so know where next to start.
                startAngle += sweepAngle
            Next i
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a 3-D look by drawing the whole pie 21 times, shifting the rectangle's Y from +10
    ''' down to -10 so each layer covers the one below. It then draws the top face at -10 with black
    ''' outlines and builds the hit-test bitmaps.
    ''' </summary>
    Private Sub drawPie(ByRef graphics As Graphics)
        Try
            Dim heightAdjustment = 20
            Dim startAngle As Single = 0.0F
            Dim sweepAngle As Single = 0.0F
            ' startAngle is not reset between layers. Each layer adds a full 360 degrees, so every
            ' layer starts at an equivalent angle.
            For j = 0 To heightAdjustment
                ' Loop of data and draw chart.
                For i As Integer = 0 To numColumns-1 Step 1
                    ' 1. Setup rect, called method needs changed value so rect can be updated:
                    Dim rect As New Rectangle(0, 0, Me.Width, getFullHeight())
                    ' The 35-pixel margin on each side leaves room for the pull-out and the
                    ' layered rim.
                    rect.Inflate(-35, -35)
                    ' Data to Angle - Work out the sweep angle:
                    Dim dataAsPct As Double = chartPoints(i) / totalPoints
                    sweepAngle = CSng((360.0F * dataAsPct))
                    rect.Y += heightAdjustment / 2 - j
                    ' Draw the pie segment.
                    drawPieSliceInRect(graphics, rect, startAngle, sweepAngle, i)
                    ' Add start angle to sweep angle so know where next to start.
                    startAngle += sweepAngle
                Next i
            Next j
            ' Reset so the top face starts at 0 degrees, as the label pass does.
            startAngle = 0.0
            sweepAngle = 0.0
            For i As Integer = 0 To numColumns-1 Step 1
                ' 1. Setup rect, called method needs changed value so rect can be updated:
                Dim rect As New Rectangle(0, 0, Me.Width, getFullHeight())
                rect.Inflate(-35, -35)
                ' Data to Angle - Work out the sweep angle:
                Dim dataAsPct As Double = chartPoints(i) / totalPoints
                sweepAngle = CSng((360.0F * dataAsPct))
                rect.Y -= heightAdjustment/2
                ' Draw the pie segment.
                drawPieSliceInRect(graphics, rect, startAngle, sweepAngle, i)
                ' Draw the segment onto the graphics
                graphics.DrawPie(Pens.Black, rect, startAngle, sweepAngle)
                ' rect was passed ByRef to drawPieSliceInRect, so the outline and the hit bitmap
                ' use the same pulled-out position as the fill.
                drawPieHittestBitmap(rect, startAngle, sweepAngle, i)
                ' Add start angle to sweep angle so know where next to start.
                startAngle += sweepAngle
            Next i
        Catch ex As Exception
            DebugMessages.Send(ex.message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills one slice in the colour for its index. For the selected slice, the rect is passed
    ''' ByRef and moved 25 pixels along the middle angle, and the caller keeps that move; for
    ''' example, a start of 0 and a sweep of 90 give a 45-degree middle angle and an offset of (18,
    ''' 18). Screen Y grows downward and GDI+ angles run clockwise, so the shift points away from
    ''' the centre.
    ''' </summary>
    Private Sub drawPieSliceInRect(ByRef graphics As Graphics, ByRef rect As Rectangle, startAngle As Single, sweepAngle As Single, sliceNumber As Integer)
        Try
            Dim fillBrush As SolidBrush = New SolidBrush(ReportColors.getForOffset(sliceNumber))
            If sliceNumber = selectedSlice Then
                Dim v As New Vector(0, 0, 25, CInt(startAngle + sweepAngle / 2 ))
                rect.Offset(v.endX, v.endY)
            End If
            ' Draw the segment of pie.
            graphics.FillPie(fillBrush, rect, startAngle, sweepAngle)
            fillBrush.Dispose()
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the chart dirty, fits the picture box to the width and the chart height, and renders
    ''' at once instead of waiting for a paint.
    ''' </summary>
    Private Sub PieChart_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            setDirtyFlag()

            Me.BackColor = ColorHelper.getColors("pieChartBackground")
            PictureBox1.Width = Me.Width
            PictureBox1.Height = getFullHeight()
            PictureBox1.Left = 0
            PictureBox1.Top = 0
            drawPieBitmaps()
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    Public Sub set3d(b3d As Boolean)
        Me.b3D = b3d
    End Sub

    Private b3D as Boolean = true

     Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Try
            numColumns = 0
            ' Every slot starts at -1, so setChartPoint's comparison places any positive value
            ' ahead of unused slots.
            For i = 0 To chartPoints.GetUpperBound(0)
                chartPoints(i) = -1.0
            Next
            setDirtyFlag()
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

Module ReportColors
    ''' <summary>
    ''' Maps a slice index to a fill colour: indexes 0 to 16 give slice colours, 17 to 25 give named
    ''' colours, and anything else gives black.
    ''' </summary>
    Public Function getForOffset(offset as integer) As Color
        getForOffset = Color.Black
        Select Case offset
            Case 0
                getForOffset = Color.CornflowerBlue
            Case 1
                getForOffset = Color.FromArgb(66, 208, 255)
            Case 2
                getForOffset = Color.FromArgb(255, 107, 144)
            Case 3
                getForOffset = Color.FromArgb(255, 193, 5)
            Case 4
                getForOffset = Color.FromArgb(128, 223, 255)
            Case 5
                getForOffset = Color.FromArgb(255, 159, 128)
            Case 6
                getForOffset = Color.FromArgb(5, 255, 68)
            Case 7
                getForOffset = Color.FromArgb(255, 68, 5)
            Case 8
                getForOffset = Color.FromArgb(5, 255, 193)
            Case 9
                getForOffset = Color.FromArgb(193, 5, 255)
            Case 10
                getForOffset = Color.FromArgb(255, 5, 193)
            Case 11
                getForOffset = Color.FromArgb(107, 255, 218)
            Case 12
                getForOffset = Color.FromArgb(114, 107, 255)
            Case 13
                getForOffset = Color.FromArgb(255, 107, 144)
            Case 14
                getForOffset = Color.FromArgb(218, 255, 107)
            Case 15
                getForOffset = Color.FromArgb(240, 60, 0)
            Case 16
                getForOffset = Color.FromArgb(0, 180, 240)

            'Save the following for background colors and other purposes
            Case 17
                getForOffset = Color.Peru
            Case 18
                getForOffset = Color.Azure
            Case 19
                getForOffset = Color.Firebrick
            Case 20
                getForOffset = Color.Honeydew
            Case 21
                getForOffset = Color.Indigo
            Case 22
                getForOffset = Color.Khaki
            Case 23
                getForOffset = Color.MediumOrchid
            Case 24
                getForOffset = Color.Navy
            Case 25
                getForOffset = Color.OldLace
        End Select
    End Function

End Module
