<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestHistoricMonitoringDB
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TestHistoricMonitoringDB))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.BeingMontitoredLabel = New System.Windows.Forms.Label()
        Me.DatabaseStoringMonitoringLabel = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TestingOutputTextBox = New System.Windows.Forms.TextBox()
        Me.TestAgainButton = New System.Windows.Forms.Button()
        Me.ExpressLinkLabel = New System.Windows.Forms.LinkLabel()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(844, 373)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(219, 45)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(4, 5)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 35)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(114, 5)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 35)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'BeingMontitoredLabel
        '
        Me.BeingMontitoredLabel.AutoSize = True
        Me.BeingMontitoredLabel.Location = New System.Drawing.Point(20, 28)
        Me.BeingMontitoredLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.BeingMontitoredLabel.Name = "BeingMontitoredLabel"
        Me.BeingMontitoredLabel.Size = New System.Drawing.Size(203, 20)
        Me.BeingMontitoredLabel.TabIndex = 1
        Me.BeingMontitoredLabel.Text = "Database Being Monitored:"
        '
        'DatabaseStoringMonitoringLabel
        '
        Me.DatabaseStoringMonitoringLabel.AutoSize = True
        Me.DatabaseStoringMonitoringLabel.Location = New System.Drawing.Point(597, 28)
        Me.DatabaseStoringMonitoringLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.DatabaseStoringMonitoringLabel.Name = "DatabaseStoringMonitoringLabel"
        Me.DatabaseStoringMonitoringLabel.Size = New System.Drawing.Size(255, 20)
        Me.DatabaseStoringMonitoringLabel.TabIndex = 2
        Me.DatabaseStoringMonitoringLabel.Text = "Database Storing Monitoring Data:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 68)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(164, 20)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Testing Configuration:"
        '
        'Timer1
        '
        '
        'TestingOutputTextBox
        '
        Me.TestingOutputTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestingOutputTextBox.Location = New System.Drawing.Point(24, 106)
        Me.TestingOutputTextBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TestingOutputTextBox.Multiline = True
        Me.TestingOutputTextBox.Name = "TestingOutputTextBox"
        Me.TestingOutputTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TestingOutputTextBox.Size = New System.Drawing.Size(1032, 250)
        Me.TestingOutputTextBox.TabIndex = 4
        '
        'TestAgainButton
        '
        Me.TestAgainButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TestAgainButton.Location = New System.Drawing.Point(24, 378)
        Me.TestAgainButton.Name = "TestAgainButton"
        Me.TestAgainButton.Size = New System.Drawing.Size(117, 35)
        Me.TestAgainButton.TabIndex = 5
        Me.TestAgainButton.Text = "Test Again"
        Me.TestAgainButton.UseVisualStyleBackColor = True
        '
        'ExpressLinkLabel
        '
        Me.ExpressLinkLabel.AutoSize = True
        Me.ExpressLinkLabel.Location = New System.Drawing.Point(176, 385)
        Me.ExpressLinkLabel.Name = "ExpressLinkLabel"
        Me.ExpressLinkLabel.Size = New System.Drawing.Size(532, 20)
        Me.ExpressLinkLabel.TabIndex = 6
        Me.ExpressLinkLabel.TabStop = True
        Me.ExpressLinkLabel.Text = "Click here for details on how to run the Historic Monitoring on SQL Express"
        Me.ExpressLinkLabel.Visible = False
        '
        'TestHistoricMonitoringDB
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(1080, 436)
        Me.Controls.Add(Me.ExpressLinkLabel)
        Me.Controls.Add(Me.TestAgainButton)
        Me.Controls.Add(Me.TestingOutputTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DatabaseStoringMonitoringLabel)
        Me.Controls.Add(Me.BeingMontitoredLabel)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(590, 434)
        Me.Name = "TestHistoricMonitoringDB"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Test Historic Monitoring DB Connection"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents BeingMontitoredLabel As System.Windows.Forms.Label
    Friend WithEvents DatabaseStoringMonitoringLabel As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TestingOutputTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TestAgainButton As System.Windows.Forms.Button
    Friend WithEvents ExpressLinkLabel As System.Windows.Forms.LinkLabel
End Class
