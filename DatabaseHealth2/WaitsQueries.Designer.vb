<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WaitsQueries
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
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Text = "Waits Queries"
        '
        'MaxRestoreButton
        '
        Me.MaxRestoreButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxRestoreButton.Location = New System.Drawing.Point(132, 0)
        Me.MaxRestoreButton.Margin = New System.Windows.Forms.Padding(1)
        Me.MaxRestoreButton.Name = "MaxRestoreButton"
        Me.MaxRestoreButton.Size = New System.Drawing.Size(18, 18)
        Me.MaxRestoreButton.TabIndex = 6
        Me.MaxRestoreButton.Text = "+"
        Me.MaxRestoreButton.UseVisualStyleBackColor = True
        '
        'WaitsQueries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkBlue
        Me.Controls.Add(Me.MaxRestoreButton)
        Me.Controls.Add(Me.Label1)
        Me.Name = "WaitsQueries"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MaxRestoreButton As System.Windows.Forms.Button

End Class
