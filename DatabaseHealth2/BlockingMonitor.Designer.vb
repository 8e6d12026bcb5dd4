<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BlockingMonitor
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
        Me.components = New System.ComponentModel.Container()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.ServerComboBox = New System.Windows.Forms.ComboBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.BlockingListView = New DatabaseHealth2.EnhancedListView()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BlockingBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Location = New System.Drawing.Point(12, 15)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Size = New System.Drawing.Size(50, 17)
        Me.ServerLabel.TabIndex = 0
        Me.ServerLabel.Text = "Server:"
        '
        'ServerComboBox
        '
        Me.ServerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ServerComboBox.FormattingEnabled = True
        Me.ServerComboBox.Location = New System.Drawing.Point(72, 12)
        Me.ServerComboBox.Name = "ServerComboBox"
        Me.ServerComboBox.Size = New System.Drawing.Size(300, 24)
        Me.ServerComboBox.TabIndex = 1
        '
        'StatusLabel
        '
        Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel.Location = New System.Drawing.Point(390, 15)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(480, 17)
        Me.StatusLabel.TabIndex = 2
        '
        'BlockingListView
        '
        Me.BlockingListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BlockingListView.FullRowSelect = True
        Me.BlockingListView.HideSelection = False
        Me.BlockingListView.Location = New System.Drawing.Point(12, 45)
        Me.BlockingListView.Name = "BlockingListView"
        Me.BlockingListView.Size = New System.Drawing.Size(858, 400)
        Me.BlockingListView.TabIndex = 3
        Me.BlockingListView.UseCompatibleStateImageBehavior = False
        Me.BlockingListView.View = System.Windows.Forms.View.Details
        '
        'RefreshTimer
        '
        '
        'BlockingBackgroundWorker
        '
        '
        'BlockingMonitor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(882, 457)
        Me.Controls.Add(Me.BlockingListView)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.ServerComboBox)
        Me.Controls.Add(Me.ServerLabel)
        Me.Name = "BlockingMonitor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Blocking Query Monitor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents ServerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents BlockingListView As DatabaseHealth2.EnhancedListView
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents BlockingBackgroundWorker As System.ComponentModel.BackgroundWorker

End Class
