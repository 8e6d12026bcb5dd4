<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoricQueryWaitsAdvisor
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
        Me.DatabaseLabel = New System.Windows.Forms.Label()
        Me.QueryTextBox = New System.Windows.Forms.TextBox()
        Me.WaitsListView = New System.Windows.Forms.ListView()
        Me.WaitTypeColumn = New System.Windows.Forms.ColumnHeader()
        Me.WaitTimeColumn = New System.Windows.Forms.ColumnHeader()
        Me.WaitCountColumn = New System.Windows.Forms.ColumnHeader()
        Me.TotalLabel = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DatabaseLabel
        '
        Me.DatabaseLabel.AutoSize = True
        Me.DatabaseLabel.Location = New System.Drawing.Point(12, 9)
        Me.DatabaseLabel.Name = "DatabaseLabel"
        Me.DatabaseLabel.Size = New System.Drawing.Size(56, 13)
        Me.DatabaseLabel.TabIndex = 0
        Me.DatabaseLabel.Text = "Database:"
        '
        'QueryTextBox
        '
        Me.QueryTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QueryTextBox.Font = New System.Drawing.Font("Courier New", 9.75!)
        Me.QueryTextBox.Location = New System.Drawing.Point(12, 30)
        Me.QueryTextBox.Multiline = True
        Me.QueryTextBox.Name = "QueryTextBox"
        Me.QueryTextBox.ReadOnly = True
        Me.QueryTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.QueryTextBox.Size = New System.Drawing.Size(660, 160)
        Me.QueryTextBox.TabIndex = 1
        '
        'WaitsListView
        '
        Me.WaitsListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WaitsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.WaitTypeColumn, Me.WaitTimeColumn, Me.WaitCountColumn})
        Me.WaitsListView.FullRowSelect = True
        Me.WaitsListView.Location = New System.Drawing.Point(12, 200)
        Me.WaitsListView.Name = "WaitsListView"
        Me.WaitsListView.Size = New System.Drawing.Size(660, 180)
        Me.WaitsListView.TabIndex = 2
        Me.WaitsListView.UseCompatibleStateImageBehavior = False
        Me.WaitsListView.View = System.Windows.Forms.View.Details
        '
        'WaitTypeColumn
        '
        Me.WaitTypeColumn.Text = "Wait Type"
        Me.WaitTypeColumn.Width = 250
        '
        'WaitTimeColumn
        '
        Me.WaitTimeColumn.Text = "Wait Time (ms)"
        Me.WaitTimeColumn.Width = 150
        '
        'WaitCountColumn
        '
        Me.WaitCountColumn.Text = "Times Seen"
        Me.WaitCountColumn.Width = 100
        '
        'TotalLabel
        '
        Me.TotalLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TotalLabel.Location = New System.Drawing.Point(12, 390)
        Me.TotalLabel.Name = "TotalLabel"
        Me.TotalLabel.Size = New System.Drawing.Size(540, 30)
        Me.TotalLabel.TabIndex = 3
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(572, 390)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 28)
        Me.OK_Button.TabIndex = 4
        Me.OK_Button.Text = "OK"
        '
        'HistoricQueryWaitsAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 431)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.TotalLabel)
        Me.Controls.Add(Me.WaitsListView)
        Me.Controls.Add(Me.QueryTextBox)
        Me.Controls.Add(Me.DatabaseLabel)
        Me.MinimizeBox = False
        Me.Name = "HistoricQueryWaitsAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Historic Query Waits"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DatabaseLabel As Label
    Friend WithEvents QueryTextBox As TextBox
    Friend WithEvents WaitsListView As ListView
    Friend WithEvents WaitTypeColumn As ColumnHeader
    Friend WithEvents WaitTimeColumn As ColumnHeader
    Friend WithEvents WaitCountColumn As ColumnHeader
    Friend WithEvents TotalLabel As Label
    Friend WithEvents OK_Button As Button
End Class
