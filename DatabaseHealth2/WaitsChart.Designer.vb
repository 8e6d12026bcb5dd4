<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WaitsChart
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MaxRestoreButton = New System.Windows.Forms.Button()
        Me.StackedBar = New DatabaseHealth2.StackedBarChart()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Waits Chart"
        '
        'MaxRestoreButton
        '
        Me.MaxRestoreButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxRestoreButton.Location = New System.Drawing.Point(133, -1)
        Me.MaxRestoreButton.Margin = New System.Windows.Forms.Padding(1)
        Me.MaxRestoreButton.Name = "MaxRestoreButton"
        Me.MaxRestoreButton.Size = New System.Drawing.Size(18, 18)
        Me.MaxRestoreButton.TabIndex = 2
        Me.MaxRestoreButton.Text = "+"
        Me.MaxRestoreButton.UseVisualStyleBackColor = True
        '
        'StackedBar
        '
        Me.StackedBar.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StackedBar.BackColor = System.Drawing.Color.RosyBrown
        Me.StackedBar.Location = New System.Drawing.Point(5, 20)
        Me.StackedBar.Name = "StackedBar"
        Me.StackedBar.Size = New System.Drawing.Size(140, 126)
        Me.StackedBar.TabIndex = 1
        '
        'WaitsChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Controls.Add(Me.MaxRestoreButton)
        Me.Controls.Add(Me.StackedBar)
        Me.Controls.Add(Me.Label1)
        Me.Name = "WaitsChart"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StackedBar As DatabaseHealth2.StackedBarChart
    Friend WithEvents MaxRestoreButton As System.Windows.Forms.Button

End Class
