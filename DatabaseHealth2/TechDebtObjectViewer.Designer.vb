<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TechDebtObjectViewer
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
        Me.ObjectNameLabel = New System.Windows.Forms.Label()
        Me.ObjectTypeLabel = New System.Windows.Forms.Label()
        Me.DatesLabel = New System.Windows.Forms.Label()
        Me.TotalScoreLabel = New System.Windows.Forms.Label()
        Me.DebtListView = New System.Windows.Forms.ListView()
        Me.ScoreColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.MessageColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.LinkColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.DefinitionTextBox = New System.Windows.Forms.TextBox()
        Me.Close_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ObjectNameLabel
        '
        Me.ObjectNameLabel.AutoSize = True
        Me.ObjectNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.ObjectNameLabel.Location = New System.Drawing.Point(12, 9)
        Me.ObjectNameLabel.Name = "ObjectNameLabel"
        Me.ObjectNameLabel.Size = New System.Drawing.Size(0, 20)
        Me.ObjectNameLabel.TabIndex = 0
        '
        'ObjectTypeLabel
        '
        Me.ObjectTypeLabel.AutoSize = True
        Me.ObjectTypeLabel.Location = New System.Drawing.Point(13, 36)
        Me.ObjectTypeLabel.Name = "ObjectTypeLabel"
        Me.ObjectTypeLabel.Size = New System.Drawing.Size(0, 13)
        Me.ObjectTypeLabel.TabIndex = 1
        '
        'DatesLabel
        '
        Me.DatesLabel.AutoSize = True
        Me.DatesLabel.Location = New System.Drawing.Point(13, 55)
        Me.DatesLabel.Name = "DatesLabel"
        Me.DatesLabel.Size = New System.Drawing.Size(0, 13)
        Me.DatesLabel.TabIndex = 2
        '
        'TotalScoreLabel
        '
        Me.TotalScoreLabel.AutoSize = True
        Me.TotalScoreLabel.Location = New System.Drawing.Point(13, 78)
        Me.TotalScoreLabel.Name = "TotalScoreLabel"
        Me.TotalScoreLabel.Size = New System.Drawing.Size(0, 13)
        Me.TotalScoreLabel.TabIndex = 3
        '
        'DebtListView
        '
        Me.DebtListView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DebtListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ScoreColumnHeader, Me.MessageColumnHeader, Me.LinkColumnHeader})
        Me.DebtListView.FullRowSelect = True
        Me.DebtListView.Location = New System.Drawing.Point(12, 100)
        Me.DebtListView.Name = "DebtListView"
        Me.DebtListView.Size = New System.Drawing.Size(760, 150)
        Me.DebtListView.TabIndex = 4
        Me.DebtListView.UseCompatibleStateImageBehavior = False
        Me.DebtListView.View = System.Windows.Forms.View.Details
        '
        'ScoreColumnHeader
        '
        Me.ScoreColumnHeader.Text = "Score"
        '
        'MessageColumnHeader
        '
        Me.MessageColumnHeader.Text = "Debt"
        Me.MessageColumnHeader.Width = 400
        '
        'LinkColumnHeader
        '
        Me.LinkColumnHeader.Text = "Link"
        Me.LinkColumnHeader.Width = 280
        '
        'DefinitionTextBox
        '
        Me.DefinitionTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DefinitionTextBox.Font = New System.Drawing.Font("Courier New", 9.75!)
        Me.DefinitionTextBox.Location = New System.Drawing.Point(12, 258)
        Me.DefinitionTextBox.Multiline = True
        Me.DefinitionTextBox.Name = "DefinitionTextBox"
        Me.DefinitionTextBox.ReadOnly = True
        Me.DefinitionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.DefinitionTextBox.Size = New System.Drawing.Size(760, 212)
        Me.DefinitionTextBox.TabIndex = 5
        Me.DefinitionTextBox.WordWrap = False
        '
        'Close_Button
        '
        Me.Close_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Close_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close_Button.Location = New System.Drawing.Point(672, 480)
        Me.Close_Button.Name = "Close_Button"
        Me.Close_Button.Size = New System.Drawing.Size(100, 28)
        Me.Close_Button.TabIndex = 6
        Me.Close_Button.Text = "Close"
        '
        'TechDebtObjectViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Close_Button
        Me.ClientSize = New System.Drawing.Size(784, 521)
        Me.Controls.Add(Me.Close_Button)
        Me.Controls.Add(Me.DefinitionTextBox)
        Me.Controls.Add(Me.DebtListView)
        Me.Controls.Add(Me.TotalScoreLabel)
        Me.Controls.Add(Me.DatesLabel)
        Me.Controls.Add(Me.ObjectTypeLabel)
        Me.Controls.Add(Me.ObjectNameLabel)
        Me.MinimizeBox = False
        Me.Name = "TechDebtObjectViewer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Technical Debt"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ObjectNameLabel As Label
    Friend WithEvents ObjectTypeLabel As Label
    Friend WithEvents DatesLabel As Label
    Friend WithEvents TotalScoreLabel As Label
    Friend WithEvents DebtListView As ListView
    Friend WithEvents ScoreColumnHeader As ColumnHeader
    Friend WithEvents MessageColumnHeader As ColumnHeader
    Friend WithEvents LinkColumnHeader As ColumnHeader
    Friend WithEvents DefinitionTextBox As TextBox
    Friend WithEvents Close_Button As Button
End Class
