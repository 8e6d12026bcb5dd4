<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoricWaitsByDayForInstance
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
        Me.StackedBarChart1 = New DatabaseHealth2.StackedBarChart()
        Me.ErrorBox1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'StackedBarChart1
        '
        Me.StackedBarChart1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.StackedBarChart1.BackColor = System.Drawing.Color.White
        Me.StackedBarChart1.Location = New System.Drawing.Point(0, 0)
        Me.StackedBarChart1.Margin = New System.Windows.Forms.Padding(0)
        Me.StackedBarChart1.Name = "StackedBarChart1"
        Me.StackedBarChart1.Size = New System.Drawing.Size(150, 150)
        Me.StackedBarChart1.TabIndex = 0
        '
        'ErrorBox1
        '
        Me.ErrorBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ErrorBox1.Enabled = False
        Me.ErrorBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ErrorBox1.Location = New System.Drawing.Point(13, 31)
        Me.ErrorBox1.Multiline = True
        Me.ErrorBox1.Name = "ErrorBox1"
        Me.ErrorBox1.Size = New System.Drawing.Size(121, 91)
        Me.ErrorBox1.TabIndex = 6
        Me.ErrorBox1.Text = "Error"
        Me.ErrorBox1.Visible = False
        '
        'HistoricWaitsByDayForInstance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ErrorBox1)
        Me.Controls.Add(Me.StackedBarChart1)
        Me.Name = "HistoricWaitsByDayForInstance"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StackedBarChart1 As StackedBarChart
    Friend WithEvents ErrorBox1 As System.Windows.Forms.TextBox
End Class
