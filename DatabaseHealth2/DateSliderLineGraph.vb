''' <summary>
''' A user control that stacks the LineGraph1 graph above a strip (PictureBox1) in which two sliders
''' pick a zoom window, stored as percentages of the control's width. Points added through setPoint
''' mark the strip dirty, and Paint or Resize then renders the whole graph into a fresh bitmap for
''' the strip. Dragging a slider hides it, shows the thin ActiveSlider at the pointer and pushes the
''' new percentages to LineGraph1 on every move. On mouse up both sliders snap back to their stored
''' percentages and the zoom is applied once more. Resize splits the height between graph and strip
''' and places the sliders again.
''' </summary>
Public Class DateSliderLineGraph
    ''' <summary>
    ''' Set by setPoint and Resize and cleared by drawDateSlider, so repeated Paint events do not
    ''' rebuild the strip bitmap.
    ''' </summary>
    Dim bDirty As Boolean = False
    ''' <summary>
    ''' The two percentages start at the full range, 0 to 100.
    ''' </summary>
    Dim leftSliderPercentage As Double = 0
    Dim rightSliderPercentage As Double = 100

    Private Sub setDirtyFlag()
        bDirty = True
    End Sub

    Private Sub DateSliderLineGraph_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LeftSlider.Width = 10
        RightSlider.Width = 10
        ActiveSlider.Width = 5

        ' These handlers are attached at load time rather than through Handles clauses.
        AddHandler LeftSlider.MouseMove, AddressOf leftSizerPanel_MouseMove
        AddHandler LeftSlider.MouseUp, AddressOf leftSizerPanel_MouseUp
        AddHandler RightSlider.MouseMove, AddressOf rightSizerPanel_MouseMove
        AddHandler RightSlider.MouseUp, AddressOf rightSizerPanel_MouseUp

    End Sub

    ''' <summary>
    ''' Shared by both mouse-up handlers: it restores the hidden slider and places both sliders from
    ''' the stored percentages.
    ''' </summary>
    Private Sub sliderMouseUp()

        RightSlider.Visible = True
        ActiveSlider.Visible = False
        LeftSlider.Visible = True

        positionLeftSlider()
        positionRightSlider()

        LineGraph1.setZoomPercentages(leftSliderPercentage, rightSliderPercentage)
    End Sub

    Private Sub leftSizerPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        sliderMouseUp()
    End Sub
    Private Sub rightSizerPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        sliderMouseUp()
    End Sub

    Private Sub leftSizerPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If LeftSlider.Capture = True Then
            LeftSlider.Visible = False
            ' e.X is relative to the slider, so adding its Left gives a control x. For example, a
            ' width of 500, a slider at 100 and e.X of 5 give 21 percent.
            leftSliderPercentage = (e.X + LeftSlider.Left) * 100.0 / Me.Width * 1.0
            positionActiveSlider(leftSliderPercentage)
            LineGraph1.setZoomPercentages(leftSliderPercentage, rightSliderPercentage)
        End If
    End Sub
    Private Sub rightSizerPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If RightSlider.Capture = True Then
            RightSlider.Visible = False
            rightSliderPercentage = (e.X + RightSlider.Left) * 100.0 / Me.Width * 1.0
            positionActiveSlider(rightSliderPercentage)
            LineGraph1.setZoomPercentages(leftSliderPercentage, rightSliderPercentage)
        End If
    End Sub

    Public Sub setPoint(ByRef dateTime As Date, ByVal value As Double, ByVal tooltip As String, Optional ByVal itemName As String = "")
        LineGraph1.setPoint(dateTime, value, tooltip, itemName)
        setDirtyFlag()
    End Sub

    Public Sub sortPoints()
        LineGraph1.sortPoints()
    End Sub


    Public Sub condensePoints()
        LineGraph1.condensePoints()
    End Sub

    ''' <summary>
    ''' Height 150 gives 15, which is raised to 40. Any height of 200 or more keeps 100.
    ''' </summary>
    Private Function getSliderHeight() As Integer
        Dim iSizerHeight As Integer = 100

        If Me.Height < 200 Then
            iSizerHeight = CInt(Me.Height / 10)
        End If
        If iSizerHeight < 40 Then
            iSizerHeight = 40
        End If

        Return iSizerHeight
    End Function

    Private Sub drawDateSlider()
        If bDirty = True Then
            bDirty = False
            ' Drawing goes into a new bitmap and the old image is disposed only after the swap, so
            ' the PictureBox never holds a disposed image.
            Dim graphics_bitmap As New Bitmap(PictureBox1.Width, PictureBox1.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
            graphics_bitmap.SetResolution(300, 300)
            Dim e As Graphics = Graphics.FromImage(graphics_bitmap)


            e.Clear(Color.White)
            e.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            e.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            LineGraph1.drawLinesOnGraph(e, PictureBox1.Width, PictureBox1.Height, True)
            e.Dispose()
            Dim oldImage As Image = PictureBox1.Image
            PictureBox1.Image = graphics_bitmap
            If oldImage IsNot Nothing Then oldImage.Dispose()
        End If
    End Sub

    Private Sub DateSliderLineGraph_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        drawDateSlider()
    End Sub

    Private Sub DateSliderLineGraph_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Dim iDateSliderHeight As Integer = getSliderHeight()

        LineGraph1.Top = 0
        LineGraph1.Left = 0
        LineGraph1.Width = Me.Width
        LineGraph1.Height = Me.Height - iDateSliderHeight

        PictureBox1.Left = 0
        PictureBox1.Width = Me.Width
        PictureBox1.Top = (Me.Height - iDateSliderHeight)
        PictureBox1.Height = iDateSliderHeight

        positionLeftSlider()
        positionRightSlider()

        ' The strip bitmap matches the old PictureBox size, so it is forced to redraw at the new
        ' size.
        setDirtyFlag()
        drawDateSlider()
    End Sub

    Private Sub positionLeftSlider()
        LeftSlider.Top = PictureBox1.Top
        LeftSlider.Height = PictureBox1.Height

        LeftSlider.Left = CInt(Me.Width * (leftSliderPercentage / 100.0))
    End Sub

    Private Sub positionRightSlider()
        RightSlider.Top = PictureBox1.Top
        RightSlider.Height = PictureBox1.Height

        ' This aligns the slider's right edge with the percentage. For example, a width of 500 at
        ' 100 percent gives 490 for a 10-wide slider.
        RightSlider.Left = CInt((Me.Width * (rightSliderPercentage / 100.0)) - RightSlider.Width)
    End Sub

    Private Sub positionActiveSlider(ByVal percentage As Double)
        ActiveSlider.Visible = True

        ActiveSlider.Top = PictureBox1.Top
        ActiveSlider.Height = PictureBox1.Height

        ' This centres the marker on the percentage. At 50 percent of 400 it gives 197.5, which
        ' CInt rounds to 198.
        ActiveSlider.Left = CInt((Me.Width * (percentage / 100.0)) - (ActiveSlider.Width / 2))
    End Sub

End Class
