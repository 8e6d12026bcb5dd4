<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateSliderLineGraph
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LeftSlider = New System.Windows.Forms.PictureBox()
        Me.RightSlider = New System.Windows.Forms.PictureBox()
        Me.ActiveSlider = New System.Windows.Forms.PictureBox()
        Me.LineGraph1 = New DatabaseHealth2.LineGraph()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeftSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RightSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActiveSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Gold
        Me.PictureBox1.Location = New System.Drawing.Point(3, 242)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(367, 48)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'LeftSlider
        '
        Me.LeftSlider.BackColor = System.Drawing.SystemColors.ControlDark
        Me.LeftSlider.Location = New System.Drawing.Point(25, 230)
        Me.LeftSlider.Name = "LeftSlider"
        Me.LeftSlider.Size = New System.Drawing.Size(12, 75)
        Me.LeftSlider.TabIndex = 2
        Me.LeftSlider.TabStop = False
        '
        'RightSlider
        '
        Me.RightSlider.BackColor = System.Drawing.SystemColors.ControlDark
        Me.RightSlider.Location = New System.Drawing.Point(321, 230)
        Me.RightSlider.Name = "RightSlider"
        Me.RightSlider.Size = New System.Drawing.Size(15, 75)
        Me.RightSlider.TabIndex = 3
        Me.RightSlider.TabStop = False
        '
        'ActiveSlider
        '
        Me.ActiveSlider.BackColor = System.Drawing.SystemColors.Highlight
        Me.ActiveSlider.Location = New System.Drawing.Point(168, 233)
        Me.ActiveSlider.Name = "ActiveSlider"
        Me.ActiveSlider.Size = New System.Drawing.Size(12, 75)
        Me.ActiveSlider.TabIndex = 4
        Me.ActiveSlider.TabStop = False
        Me.ActiveSlider.Visible = False
        '
        'LineGraph1
        '
        Me.LineGraph1.BackColor = System.Drawing.Color.LightCoral
        Me.LineGraph1.Location = New System.Drawing.Point(3, 0)
        Me.LineGraph1.Name = "LineGraph1"
        Me.LineGraph1.Size = New System.Drawing.Size(367, 195)
        Me.LineGraph1.TabIndex = 0
        '
        'DateSliderLineGraph
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSalmon
        Me.Controls.Add(Me.ActiveSlider)
        Me.Controls.Add(Me.RightSlider)
        Me.Controls.Add(Me.LeftSlider)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LineGraph1)
        Me.Name = "DateSliderLineGraph"
        Me.Size = New System.Drawing.Size(373, 308)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeftSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RightSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActiveSlider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LineGraph1 As LineGraph
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LeftSlider As PictureBox
    Friend WithEvents RightSlider As PictureBox
    Friend WithEvents ActiveSlider As PictureBox
End Class
