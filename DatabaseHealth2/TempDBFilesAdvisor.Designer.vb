<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TempDBFilesAdvisor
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
        Me.FilesListView = New DatabaseHealth2.EnhancedListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RecommendationTextBox = New System.Windows.Forms.TextBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilesListView
        '
        Me.FilesListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilesListView.Location = New System.Drawing.Point(12, 12)
        Me.FilesListView.Name = "FilesListView"
        Me.FilesListView.Size = New System.Drawing.Size(760, 220)
        Me.FilesListView.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 245)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Recommendation:"
        '
        'RecommendationTextBox
        '
        Me.RecommendationTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RecommendationTextBox.Location = New System.Drawing.Point(12, 268)
        Me.RecommendationTextBox.Multiline = True
        Me.RecommendationTextBox.Name = "RecommendationTextBox"
        Me.RecommendationTextBox.ReadOnly = True
        Me.RecommendationTextBox.Size = New System.Drawing.Size(760, 80)
        Me.RecommendationTextBox.TabIndex = 2
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(672, 360)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 30)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'TempDBFilesAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 402)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.RecommendationTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FilesListView)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TempDBFilesAdvisor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "TempDB Files Advisor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilesListView As DatabaseHealth2.EnhancedListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RecommendationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
