<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigureHistoricDatabase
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MonitoredLabel = New System.Windows.Forms.Label()
        Me.HistoryServerLabel = New System.Windows.Forms.Label()
        Me.SetUpButton = New System.Windows.Forms.Button()
        Me.OutputTextBox = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(461, 394)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(4, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(89, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(101, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 12)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(637, 60)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Historic monitoring keeps the waits, CPU and other measures of your instances in a database called DBHealthHistory. Choose the server that holds it (it is created if missing), then the credentials it uses to reach the instance to monitor."
        '
        'MonitoredLabel
        '
        Me.MonitoredLabel.Location = New System.Drawing.Point(16, 80)
        Me.MonitoredLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MonitoredLabel.Name = "MonitoredLabel"
        Me.MonitoredLabel.Size = New System.Drawing.Size(637, 22)
        Me.MonitoredLabel.TabIndex = 3
        Me.MonitoredLabel.Text = "Instance to monitor:"
        '
        'HistoryServerLabel
        '
        Me.HistoryServerLabel.Location = New System.Drawing.Point(16, 106)
        Me.HistoryServerLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.HistoryServerLabel.Name = "HistoryServerLabel"
        Me.HistoryServerLabel.Size = New System.Drawing.Size(637, 22)
        Me.HistoryServerLabel.TabIndex = 4
        Me.HistoryServerLabel.Text = "Database storing monitoring data:"
        '
        'SetUpButton
        '
        Me.SetUpButton.Location = New System.Drawing.Point(16, 136)
        Me.SetUpButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.SetUpButton.Name = "SetUpButton"
        Me.SetUpButton.Size = New System.Drawing.Size(200, 28)
        Me.SetUpButton.TabIndex = 5
        Me.SetUpButton.Text = "Set Up Monitoring..."
        '
        'OutputTextBox
        '
        Me.OutputTextBox.Location = New System.Drawing.Point(16, 174)
        Me.OutputTextBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.OutputTextBox.Multiline = True
        Me.OutputTextBox.Name = "OutputTextBox"
        Me.OutputTextBox.ReadOnly = True
        Me.OutputTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.OutputTextBox.Size = New System.Drawing.Size(637, 210)
        Me.OutputTextBox.TabIndex = 6
        '
        'ConfigureHistoricDatabase
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(672, 444)
        Me.Controls.Add(Me.OutputTextBox)
        Me.Controls.Add(Me.SetUpButton)
        Me.Controls.Add(Me.HistoryServerLabel)
        Me.Controls.Add(Me.MonitoredLabel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigureHistoricDatabase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Historic Monitoring"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MonitoredLabel As System.Windows.Forms.Label
    Friend WithEvents HistoryServerLabel As System.Windows.Forms.Label
    Friend WithEvents SetUpButton As System.Windows.Forms.Button
    Friend WithEvents OutputTextBox As System.Windows.Forms.TextBox

End Class
