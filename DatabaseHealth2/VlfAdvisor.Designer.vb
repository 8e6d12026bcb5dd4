<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VlfAdvisor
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
        Me.AdviceLabel = New System.Windows.Forms.Label()
        Me.VlfListView = New DatabaseHealth2.EnhancedListView()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AdviceLabel
        '
        Me.AdviceLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdviceLabel.Location = New System.Drawing.Point(12, 9)
        Me.AdviceLabel.Name = "AdviceLabel"
        Me.AdviceLabel.Size = New System.Drawing.Size(558, 51)
        Me.AdviceLabel.TabIndex = 0
        Me.AdviceLabel.Text = "A log with more than 250 virtual log files (VLFs) slows start-up, restores and log backups. " & _
            "Shrink the log file, then grow it back to its size in a few large steps and set a larger fixed growth."
        '
        'VlfListView
        '
        Me.VlfListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VlfListView.FullRowSelect = True
        Me.VlfListView.HideSelection = False
        Me.VlfListView.Location = New System.Drawing.Point(12, 63)
        Me.VlfListView.Name = "VlfListView"
        Me.VlfListView.Size = New System.Drawing.Size(558, 300)
        Me.VlfListView.TabIndex = 1
        Me.VlfListView.UseCompatibleStateImageBehavior = False
        Me.VlfListView.View = System.Windows.Forms.View.Details
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(495, 373)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 28)
        Me.OK_Button.TabIndex = 2
        Me.OK_Button.Text = "OK"
        '
        'VlfAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 411)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.VlfListView)
        Me.Controls.Add(Me.AdviceLabel)
        Me.MinimizeBox = False
        Me.Name = "VlfAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "VLF Advisor"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AdviceLabel As System.Windows.Forms.Label
    Friend WithEvents VlfListView As DatabaseHealth2.EnhancedListView
    Friend WithEvents OK_Button As System.Windows.Forms.Button

End Class
