' Draws a ranked horizontal bar chart onto a bitmap that is shown in PictureBox1. Callers feed
' values through setChartPoint, which keeps them sorted from largest to smallest in three parallel
' arrays, and any change sets bDirty. The bitmap is rebuilt only on Paint or Resize while bDirty
' is set, then swapped into the picture box. Left clicks map the Y position back to a row and
' raise ChartClicked. Right clicks offer a menu that copies the rendered image.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class HorizontalBars
	Inherits UserControl

	Enum BarChartCodes
		CopyToClipboard = 1
	End Enum
	''' <summary>
	''' For a bar hit, X carries that bar's value, converted to Integer; a click outside any drawn
	''' row passes -1 with empty strings.
	''' </summary>
	Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String)

	''' <summary>
	''' Caps how many sorted entries are kept; the arrays hold indexes 0 to 100, so this must stay
	''' at 100 or below.
	''' </summary>
	Private maxPoints As Integer = 30
	Private chartPoints(100) As Double
	Private names(100) As String
	Private tooltips(100) As String
	Private numColumns As Integer = 0
	Private maxValue As Double = 0.0
	Private bDirty As Boolean = False
	''' <summary>
	''' Only this many rows are drawn and clickable, even when more entries are stored.
	''' </summary>
	Private numRowsToDisplay As Integer = 20
	Private title As String = ""
	Private copyMenu As ContextMenuStrip = Nothing

	Sub New()
		InitializeComponent()
	End Sub

	Public Sub setTitle(title As String)
		Me.title = title
		setDirtyFlag()
	End Sub

	Public Sub setMaxPoints(points As Integer)
		maxPoints = points
	End Sub

	Private Sub setDirtyFlag()
		bDirty = True
	End Sub

	''' <summary>
	''' Blanks the image straight away but does not set bDirty, so the white image stays until a
	''' later change or resize marks the chart dirty.
	''' </summary>
	Public Sub ClearPoints()
		For offset As Integer = 0 To numColumns
			chartPoints(offset) = 0
			names(offset) = ""
			tooltips(offset) = ""
		Next
		numColumns = 0

		'clear the last bitmap
		If PictureBox1.Width > 0 And PictureBox1.Height > 0 Then
			Dim bitmap As New Bitmap(PictureBox1.Width, PictureBox1.Height, Imaging.PixelFormat.Format32bppPArgb)
			bitmap.SetResolution(300, 300)
			Dim g As Graphics = Graphics.FromImage(bitmap)
			g.Clear(Color.White)
			g.Dispose()
			' The old image is disposed only after the new one is assigned, so the picture box
			' never holds a disposed image.
			Dim oldImage As Image = PictureBox1.Image
			PictureBox1.Image = bitmap
			If oldImage IsNot Nothing Then
				oldImage.Dispose()
			End If
		End If
	End Sub

	''' <summary>
	''' Inserts by carrying the new value down the list and swapping it with each smaller entry.
	''' Example: with [5, 3], inserting 4 swaps at index 1 and carries 3 into index 2, giving [5, 4,
	''' 3].
	''' </summary>
	Public Sub setChartPoint(value As Double, tooltip As String, Optional itemName As String = "")
		Try
			setDirtyFlag()

			'only show non-zero values.
			If (value > 0.0) Then

				'always put first item at the top of the list
				If (numColumns = 0) Then
					chartPoints(numColumns) = value
					tooltips(numColumns) = tooltip
					names(numColumns) = itemName

					'each additional item must be in larger-to-smaller order
				ElseIf (numColumns > 0) Then
					' The loop runs through index numColumns, the first unused slot, so the last
					' carried value lands there; equal values are not swapped, so a duplicate goes
					' after its match.
					For offset As Integer = 0 To numColumns

						'see if this new value is larger than existing one
						If (value > chartPoints(offset)) Then
							Dim saveValue As Double = chartPoints(offset)
							Dim saveTooltip As String = tooltips(offset)
							Dim saveItemName As String = names(offset)

							'old value is smaller, swap old and new and continue processing
							chartPoints(offset) = value
							tooltips(offset) = tooltip
							names(offset) = itemName

							value = saveValue
							tooltip = saveTooltip
							itemName = saveItemName
						End If
					Next
				End If

				numColumns += 1

				'see if we've exceeded max points.  discard zero value
				If (numColumns > maxPoints) Then
					numColumns = maxPoints
				End If
			End If
		Catch ex As Exception
			DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' Must use the same row height as drawBars, or clicks will map to the wrong bar. Example:
	''' height 400 with 5 entries gives rows of 80, so Y 170 maps to row 2; with 2 entries the
	''' height is capped at 100, so Y 250 gives row 2 and returns -1.
	''' </summary>
	Public Function getClickedObject(posX As Integer, posY As Integer) As Integer
		Dim lineNumber As Integer = -1
		If (posX >= 0 And posY >= 0 And numColumns > 0) Then
			Dim numRows As Integer = numRowsToDisplay
			If numRows > numColumns Then
				numRows = numColumns
			End If
			Dim barheight As Integer = CInt(PictureBox1.Height / numRows)
			If (barheight > 100) Then
				barheight = 100
			End If

			lineNumber = posY \ barheight
			If (lineNumber >= numRows) Then
				lineNumber = -1
			End If
		End If

		Return lineNumber
	End Function

	Private Sub PictureBox1_Click(sender As Object, e As MouseEventArgs) Handles PictureBox1.Click
		Try
			' Right clicks are left to PictureBox1_MouseClick, which shows the copy menu.
			If (e.Button <> MouseButtons.Right) Then
				Dim placeClicked As Integer = getClickedObject(e.X, e.Y)

				If (placeClicked > -1) Then
					RaiseEvent ChartClicked(sender, chartPoints(placeClicked), tooltips(placeClicked), names(placeClicked))
				Else
					RaiseEvent ChartClicked(sender, -1, "", "")
				End If
			End If
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Draws the title at the bottom right in half-transparent black, over any bars.
	''' </summary>
	Private Sub drawTitle(ByRef graphics As Graphics)
		Try
			Dim offsetY As Integer = 0
			Dim offsetX As Integer = 0
			Dim w As Integer = Width
			Dim h As Integer = Height
			Dim fontSize As Integer = 6
			Dim fnt As Font
			fnt = New Font("Tahoma", fontSize)
			Dim myBrush As New SolidBrush(Color.FromArgb(128, Color.Black))
			Dim rect As New RectangleF(offsetX, offsetY, w, h)
			Dim sf As New StringFormat
			sf.Alignment = StringAlignment.Far
			sf.LineAlignment = StringAlignment.Far
			graphics.DrawString(title, fnt, myBrush, rect, sf)
		Catch ex As Exception
			DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
		End Try
	End Sub

	Private Sub DrawHorizontalBars()
		' Clearing the flag first means repeated Paint events reuse the bitmap until something
		' changes.
		If (bDirty) Then
			bDirty = False

			If PictureBox1.Width > 0 And PictureBox1.Height > 0 Then
				Dim bitmap As New Bitmap(PictureBox1.Width, PictureBox1.Height, Imaging.PixelFormat.Format32bppPArgb)
				bitmap.SetResolution(300, 300)
				Dim g As Graphics = Graphics.FromImage(bitmap)
				' The background is cleared before the check for entries, so an empty chart still
				' shows its background and title.
				g.Clear(ColorHelper.getColors("overviewchartbackground"))
				g.InterpolationMode = InterpolationMode.HighQualityBicubic
				g.SmoothingMode = SmoothingMode.AntiAlias
				g.TextRenderingHint = TextRenderingHint.AntiAlias

				If (numColumns > 0) Then
					calculateMaxValue()
					drawBars(g)
				End If
				drawTitle(g)
				g.Dispose()

				Dim oldImage As Image = PictureBox1.Image
				PictureBox1.Image = bitmap
				If oldImage IsNot Nothing Then
					oldImage.Dispose()
				End If
			End If
		End If
	End Sub

	Private Sub DrawOneBar(ByRef graphics As Graphics, offset As Integer, barHeight As Integer, barWidth As Integer)
		Try
			Dim myPen As Pen = New Pen(Drawing.Color.Black, 1)
			Dim myBrush1 As New SolidBrush(ReportColors.getForOffset(offset))
			Dim rect1 As Rectangle = New Rectangle(1, barHeight * offset, barWidth, barHeight)
			' Shrinking by one pixel on each side leaves a gap between stacked bars.
			rect1.Inflate(-1, -1)
			graphics.FillRectangle(myBrush1, rect1)
			graphics.DrawRectangle(myPen, rect1)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Returns the drawn text width, or 0 when nothing fits. It tries font size 3, then size 2,
	''' then cuts the text down. Example: a 120-character tooltip is tried at 120, then 100, 90, 80,
	''' 70, 60, then 55.
	''' </summary>
	Private Function DrawToolTip(ByRef graphics As Graphics, offset As Integer, barHeight As Integer, barWidth As Integer) As Integer
		Dim TextWidth As Integer = 0

		Try
			Dim myBrush2 As New SolidBrush(Drawing.Color.Black)
			Dim rect2 As Rectangle = New Rectangle(1, barHeight * offset, barWidth, barHeight)
			Dim txtFmt As StringFormat = New StringFormat
			txtFmt.Alignment = StringAlignment.Far
			txtFmt.LineAlignment = StringAlignment.Center
			Dim fnt As Font = New Font("Arial", 3)
			Dim txtSize As SizeF = graphics.MeasureString(Me.tooltips(offset), fnt)

			'the tooltip text can be large or small - try to print it full size first
			If (txtSize.Width < barWidth - 3) Then
				txtFmt.Alignment = StringAlignment.Far
				graphics.DrawString(Me.tooltips(offset), fnt, myBrush2, rect2, txtFmt)
				TextWidth = txtSize.Width

			Else
				'if that didn't work, use smaller font and try again
				fnt = New Font("Arial", 2)
				txtSize = graphics.MeasureString(Me.tooltips(offset), fnt)
				If (txtSize.Width < barWidth - 3) Then
					txtFmt.Alignment = StringAlignment.Far
					graphics.DrawString(Me.tooltips(offset), fnt, myBrush2, rect2, txtFmt)
					TextWidth = txtSize.Width

				Else
					'keep reducing the size until it fits
					Dim textToDraw As String = Me.tooltips(offset)
					' Lengths above 300 start trimming from 300 characters.
					Dim numCharacters As Integer = Math.Min(textToDraw.Length, 300)
					While numCharacters > 1
						txtSize = graphics.MeasureString(textToDraw, fnt)
						If txtSize.Width < barWidth - 3 Then
							txtFmt.Alignment = StringAlignment.Far
							graphics.DrawString(textToDraw, fnt, myBrush2, rect2, txtFmt)
							TextWidth = txtSize.Width
							numCharacters = 0    'enough with this loop now, time to exit
						Else
							If numCharacters > 100 Then
								numCharacters -= 20
							ElseIf numCharacters > 60 Then
								numCharacters -= 10
							ElseIf numCharacters > 40 Then
								numCharacters -= 5
							Else
								numCharacters -= 1
							End If
							textToDraw = textToDraw.Substring(0, numCharacters)
						End If
					End While
				End If
			End If
		Catch ex As Exception
			DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
		End Try

		Return TextWidth
	End Function

	''' <summary>
	''' Returns 0 when the text does not fit, which tells the caller to try another place. With
	''' shrink False, only size 3 is tried.
	''' </summary>
	Private Function DrawName(ByRef graphics As Graphics, textToDraw As String, ByRef rect As Rectangle, shrink As Boolean) As Integer
		Dim TextWidth As Integer = 0
		Try
			Dim txtFmt As StringFormat = New StringFormat
			txtFmt.Alignment = StringAlignment.Near
			txtFmt.LineAlignment = StringAlignment.Center
			Dim fontBrush As New SolidBrush(Drawing.Color.Black)

			Dim fnt As Font = New Font("Arial", 3)
			Dim txtSize As SizeF = graphics.MeasureString(textToDraw, fnt)

			'the text can be large or small - try to print it full size first
			If (txtSize.Width < rect.Width - 2) Then
				graphics.DrawString(textToDraw, fnt, fontBrush, rect, txtFmt)
				TextWidth = txtSize.Width

			ElseIf (shrink) Then
				'if that didn't work, use smaller font and try again
				fnt = New Font("Arial", 2)
				txtSize = graphics.MeasureString(textToDraw, fnt)
				If (txtSize.Width < rect.Width - 2) Then
					graphics.DrawString(textToDraw, fnt, fontBrush, rect, txtFmt)
					TextWidth = txtSize.Width
				End If
			End If

		Catch ex As Exception
			DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
		End Try

		Return TextWidth
	End Function

	Private Sub drawOneBarWithText(ByRef graphics As Graphics, offset As Integer, multiplier As Double, barHeight As Integer)
		' A minimum width of 4 pixels keeps very small values visible and clickable.
		Dim BarWidth As Integer = CInt(Math.Max(multiplier * chartPoints(offset), 4))

		DrawOneBar(graphics, offset, barHeight, BarWidth)
		Dim TextWidth As Integer = DrawToolTip(graphics, offset, barHeight, BarWidth)
		' When the tooltip fits inside the bar, the name is placed in the space to its left.
		If (TextWidth > 0) Then
			Dim rect As Rectangle = New Rectangle(2, barHeight * offset, BarWidth - TextWidth - 2, barHeight)
			TextWidth = DrawName(graphics, names(offset), rect, True)
		End If

		' Reached when the tooltip did not fit or the name did not fit inside the bar. The name
		' then goes to the right of the bar, and as a last try into a very wide rectangle at full
		' size.
		If (TextWidth = 0) Then
			Dim rect As Rectangle = New Rectangle(BarWidth, barHeight * offset, PictureBox1.Width - BarWidth, barHeight)
			Dim NameLength As Integer = DrawName(graphics, names(offset), rect, True)
			If (NameLength = 0) Then
				rect = New Rectangle(BarWidth, barHeight * offset, 100000, barHeight)
				NameLength = DrawName(graphics, names(offset), rect, False)
			End If
		End If
	End Sub

	Private Sub drawBars(ByRef graphics As Graphics)
		calculateMaxValue()

		Dim numRows = numRowsToDisplay
		If (numRows > numColumns) Then
			numRows = numColumns
		End If

		' calculate the barheight and bar charts from the maximum value
		Dim barheight As Integer = CInt(PictureBox1.Height / numRows)
		If (barheight > 100) Then
			barheight = 100
		End If

		' Scales the largest value to the full width less 2 pixels. Example: width 302 and max 50
		' give 6 pixels per unit, so a value of 25 is 150 pixels wide. maxValue is positive here
		' because only positive values are stored and this runs only when entries exist.
		Dim multiplier As Double = (PictureBox1.Width - 2) * 1.0 / maxValue

		For offset As Integer = 0 To numRows - 1
			drawOneBarWithText(graphics, offset, multiplier, barheight)
		Next
	End Sub

	''' <summary>
	''' Scans only the stored entries, from 0 to numColumns - 1.
	''' </summary>
	Public Sub calculateMaxValue()
		maxValue = 0
		For offset As Integer = 0 To (numColumns - 1)
			maxValue = Math.Max(maxValue, chartPoints(offset))
		Next
	End Sub

	Private Sub HorizontalBars_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
		' Drawing errors are swallowed so a failed repaint does not break the host form.
		Try
			DrawHorizontalBars()
		Catch ex As Exception
		End Try
	End Sub

	Private Sub HorizontalBars_Resize(sender As Object, e As EventArgs) Handles Me.Resize
		' A new size always needs a new bitmap, so the flag is set before the picture box is
		' resized to fill the control.
		Me.setDirtyFlag()

		PictureBox1.Width = Me.Width
		PictureBox1.Height = Me.Height
		PictureBox1.Left = 0
		PictureBox1.Top = 0

		DrawHorizontalBars()
	End Sub

	Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
		If e.Button = Windows.Forms.MouseButtons.Right Then
			If (e.Button = MouseButtons.Right) Then
				' The menu is built once, on the first right click, and reused after that.
				If copyMenu Is Nothing Then
					copyMenu = getPopupContextMenuStrip()
				End If
				Dim popupMenu As ContextMenuStrip = copyMenu
				popupMenu.Show(Me, e.Location)
			End If
			' Also raises this control's own MouseClick event for any right click.
			MyBase.OnMouseClick(e)
		End If
	End Sub

	Public Function getPopupContextMenuStrip() As ContextMenuStrip
		Dim popupMenu As New ContextMenuStrip
		Dim copyItem = popupMenu.Items.Add("Copy Chart to Clipboard")
		AddHandler copyItem.Click, AddressOf CopyToClipboard
		copyItem.Tag = BarChartCodes.CopyToClipboard

		Return popupMenu
	End Function

	Private Sub CopyToClipboard(ByVal sender As Object, ByVal e As EventArgs)
		' Passing True keeps the image on the clipboard after the application exits.
		Clipboard.SetDataObject(PictureBox1.Image, True)
	End Sub
End Class
