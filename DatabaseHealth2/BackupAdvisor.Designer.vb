<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BackupAdvisor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BackupTypeLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RecommendationTextBox = New System.Windows.Forms.TextBox()
        Me.VerifyButton = New System.Windows.Forms.Button()
        Me.ResultLabel = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "File:"
        '
        'FileNameLabel
        '
        Me.FileNameLabel.AutoSize = True
        Me.FileNameLabel.Location = New System.Drawing.Point(110, 15)
        Me.FileNameLabel.Name = "FileNameLabel"
        Me.FileNameLabel.Size = New System.Drawing.Size(70, 17)
        Me.FileNameLabel.TabIndex = 1
        Me.FileNameLabel.Text = "fileName"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Backup Type:"
        '
        'BackupTypeLabel
        '
        Me.BackupTypeLabel.AutoSize = True
        Me.BackupTypeLabel.Location = New System.Drawing.Point(110, 42)
        Me.BackupTypeLabel.Name = "BackupTypeLabel"
        Me.BackupTypeLabel.Size = New System.Drawing.Size(80, 17)
        Me.BackupTypeLabel.TabIndex = 3
        Me.BackupTypeLabel.Text = "backupType"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 17)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Recommendation:"
        '
        'RecommendationTextBox
        '
        Me.RecommendationTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RecommendationTextBox.Location = New System.Drawing.Point(15, 98)
        Me.RecommendationTextBox.Multiline = True
        Me.RecommendationTextBox.Name = "RecommendationTextBox"
        Me.RecommendationTextBox.ReadOnly = True
        Me.RecommendationTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.RecommendationTextBox.Size = New System.Drawing.Size(660, 190)
        Me.RecommendationTextBox.TabIndex = 5
        '
        'VerifyButton
        '
        Me.VerifyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.VerifyButton.Location = New System.Drawing.Point(15, 300)
        Me.VerifyButton.Name = "VerifyButton"
        Me.VerifyButton.Size = New System.Drawing.Size(150, 30)
        Me.VerifyButton.TabIndex = 6
        Me.VerifyButton.Text = "Verify Backup"
        Me.VerifyButton.UseVisualStyleBackColor = True
        '
        'ResultLabel
        '
        Me.ResultLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultLabel.Location = New System.Drawing.Point(175, 306)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(500, 17)
        Me.ResultLabel.TabIndex = 7
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(575, 345)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 30)
        Me.OK_Button.TabIndex = 8
        Me.OK_Button.Text = "OK"
        '
        'BackupAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(690, 390)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.VerifyButton)
        Me.Controls.Add(Me.RecommendationTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BackupTypeLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.FileNameLabel)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BackupAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Backup Advisor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BackupTypeLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RecommendationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents VerifyButton As System.Windows.Forms.Button
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
