<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class genericShowQuery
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
        Me.QueryTextBox = New System.Windows.Forms.TextBox()
        Me.ResultGrid = New System.Windows.Forms.DataGridView()
        Me.ResultLabel = New System.Windows.Forms.Label()
        Me.Run_Button = New System.Windows.Forms.Button()
        Me.Copy_Button = New System.Windows.Forms.Button()
        Me.Close_Button = New System.Windows.Forms.Button()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'QueryTextBox
        '
        Me.QueryTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QueryTextBox.Font = New System.Drawing.Font("Courier New", 9.75!)
        Me.QueryTextBox.Location = New System.Drawing.Point(12, 12)
        Me.QueryTextBox.Multiline = True
        Me.QueryTextBox.Name = "QueryTextBox"
        Me.QueryTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.QueryTextBox.Size = New System.Drawing.Size(760, 300)
        Me.QueryTextBox.TabIndex = 0
        Me.QueryTextBox.WordWrap = False
        '
        'ResultGrid
        '
        Me.ResultGrid.AllowUserToAddRows = False
        Me.ResultGrid.AllowUserToDeleteRows = False
        Me.ResultGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultGrid.Location = New System.Drawing.Point(12, 318)
        Me.ResultGrid.Name = "ResultGrid"
        Me.ResultGrid.ReadOnly = True
        Me.ResultGrid.Size = New System.Drawing.Size(760, 150)
        Me.ResultGrid.TabIndex = 1
        '
        'ResultLabel
        '
        Me.ResultLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultLabel.Location = New System.Drawing.Point(12, 478)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(430, 40)
        Me.ResultLabel.TabIndex = 2
        '
        'Run_Button
        '
        Me.Run_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Run_Button.Location = New System.Drawing.Point(452, 480)
        Me.Run_Button.Name = "Run_Button"
        Me.Run_Button.Size = New System.Drawing.Size(100, 28)
        Me.Run_Button.TabIndex = 3
        Me.Run_Button.Text = "Run"
        '
        'Copy_Button
        '
        Me.Copy_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Copy_Button.Location = New System.Drawing.Point(562, 480)
        Me.Copy_Button.Name = "Copy_Button"
        Me.Copy_Button.Size = New System.Drawing.Size(100, 28)
        Me.Copy_Button.TabIndex = 4
        Me.Copy_Button.Text = "Copy"
        '
        'Close_Button
        '
        Me.Close_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Close_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close_Button.Location = New System.Drawing.Point(672, 480)
        Me.Close_Button.Name = "Close_Button"
        Me.Close_Button.Size = New System.Drawing.Size(100, 28)
        Me.Close_Button.TabIndex = 5
        Me.Close_Button.Text = "Close"
        '
        'genericShowQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Close_Button
        Me.ClientSize = New System.Drawing.Size(784, 521)
        Me.Controls.Add(Me.Close_Button)
        Me.Controls.Add(Me.Copy_Button)
        Me.Controls.Add(Me.Run_Button)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.ResultGrid)
        Me.Controls.Add(Me.QueryTextBox)
        Me.MinimizeBox = False
        Me.Name = "genericShowQuery"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Query"
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents QueryTextBox As TextBox
    Friend WithEvents ResultGrid As DataGridView
    Friend WithEvents ResultLabel As Label
    Friend WithEvents Run_Button As Button
    Friend WithEvents Copy_Button As Button
    Friend WithEvents Close_Button As Button
End Class
