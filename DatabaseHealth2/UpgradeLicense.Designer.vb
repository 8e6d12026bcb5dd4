<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpgradeLicense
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.EnterpriseLicenseMonthly = New System.Windows.Forms.Label()
        Me.StandardLicenseMonthly = New System.Windows.Forms.Label()
        Me.EnterpriseLicenseRadioButton = New System.Windows.Forms.RadioButton()
        Me.StandardLicenseRadioButton = New System.Windows.Forms.RadioButton()
        Me.FreeTrialRadioButton = New System.Windows.Forms.RadioButton()
        Me.InstanceCountGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.InstanceCountComboBox = New System.Windows.Forms.ComboBox()
        Me.CurrentLicenseLabel = New System.Windows.Forms.Label()
        Me.TimePeriodGroupBox = New System.Windows.Forms.GroupBox()
        Me.LicensedUntilComboBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PriceGroupBox = New System.Windows.Forms.GroupBox()
        Me.InstanceCountLabel = New System.Windows.Forms.Label()
        Me.InstanceCostLabel = New System.Windows.Forms.Label()
        Me.PayNow = New System.Windows.Forms.Button()
        Me.TotalCostLabel = New System.Windows.Forms.Label()
        Me.ExistingLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.InstanceCountGroupBox.SuspendLayout()
        Me.TimePeriodGroupBox.SuspendLayout()
        Me.PriceGroupBox.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(713, 525)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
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
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(89, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        Me.OK_Button.Visible = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(101, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.EnterpriseLicenseMonthly)
        Me.GroupBox1.Controls.Add(Me.StandardLicenseMonthly)
        Me.GroupBox1.Controls.Add(Me.EnterpriseLicenseRadioButton)
        Me.GroupBox1.Controls.Add(Me.StandardLicenseRadioButton)
        Me.GroupBox1.Controls.Add(Me.FreeTrialRadioButton)
        Me.GroupBox1.Location = New System.Drawing.Point(25, 58)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(496, 498)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "License Level"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(54, 372)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(235, 17)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Includes the blocking query monitor."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(54, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(359, 17)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Continue the free trial. You will be limited to 3 instances."
        '
        'EnterpriseLicenseMonthly
        '
        Me.EnterpriseLicenseMonthly.AutoSize = True
        Me.EnterpriseLicenseMonthly.Location = New System.Drawing.Point(51, 341)
        Me.EnterpriseLicenseMonthly.Name = "EnterpriseLicenseMonthly"
        Me.EnterpriseLicenseMonthly.Size = New System.Drawing.Size(51, 17)
        Me.EnterpriseLicenseMonthly.TabIndex = 8
        Me.EnterpriseLicenseMonthly.Text = "Label2"
        '
        'StandardLicenseMonthly
        '
        Me.StandardLicenseMonthly.AutoSize = True
        Me.StandardLicenseMonthly.Location = New System.Drawing.Point(51, 215)
        Me.StandardLicenseMonthly.Name = "StandardLicenseMonthly"
        Me.StandardLicenseMonthly.Size = New System.Drawing.Size(51, 17)
        Me.StandardLicenseMonthly.TabIndex = 7
        Me.StandardLicenseMonthly.Text = "Label2"
        '
        'EnterpriseLicenseRadioButton
        '
        Me.EnterpriseLicenseRadioButton.AutoSize = True
        Me.EnterpriseLicenseRadioButton.Location = New System.Drawing.Point(17, 308)
        Me.EnterpriseLicenseRadioButton.Name = "EnterpriseLicenseRadioButton"
        Me.EnterpriseLicenseRadioButton.Size = New System.Drawing.Size(147, 21)
        Me.EnterpriseLicenseRadioButton.TabIndex = 6
        Me.EnterpriseLicenseRadioButton.TabStop = True
        Me.EnterpriseLicenseRadioButton.Text = Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.EnterpriseLicenseRadioButton.UseVisualStyleBackColor = True
        '
        'StandardLicenseRadioButton
        '
        Me.StandardLicenseRadioButton.AutoSize = True
        Me.StandardLicenseRadioButton.Location = New System.Drawing.Point(17, 187)
        Me.StandardLicenseRadioButton.Name = "StandardLicenseRadioButton"
        Me.StandardLicenseRadioButton.Size = New System.Drawing.Size(140, 21)
        Me.StandardLicenseRadioButton.TabIndex = 5
        Me.StandardLicenseRadioButton.TabStop = True
        Me.StandardLicenseRadioButton.Text = "Standard License"
        Me.StandardLicenseRadioButton.UseVisualStyleBackColor = True
        '
        'FreeTrialRadioButton
        '
        Me.FreeTrialRadioButton.AutoSize = True
        Me.FreeTrialRadioButton.Location = New System.Drawing.Point(17, 56)
        Me.FreeTrialRadioButton.Name = "FreeTrialRadioButton"
        Me.FreeTrialRadioButton.Size = New System.Drawing.Size(90, 21)
        Me.FreeTrialRadioButton.TabIndex = 4
        Me.FreeTrialRadioButton.TabStop = True
        Me.FreeTrialRadioButton.Text = "Free Trial"
        Me.FreeTrialRadioButton.UseVisualStyleBackColor = True
        '
        'InstanceCountGroupBox
        '
        Me.InstanceCountGroupBox.Controls.Add(Me.Label1)
        Me.InstanceCountGroupBox.Controls.Add(Me.InstanceCountComboBox)
        Me.InstanceCountGroupBox.Location = New System.Drawing.Point(549, 58)
        Me.InstanceCountGroupBox.Name = "InstanceCountGroupBox"
        Me.InstanceCountGroupBox.Size = New System.Drawing.Size(354, 106)
        Me.InstanceCountGroupBox.TabIndex = 5
        Me.InstanceCountGroupBox.TabStop = False
        Me.InstanceCountGroupBox.Text = "Instance Count"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(170, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Number of SQL Instances"
        '
        'InstanceCountComboBox
        '
        Me.InstanceCountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InstanceCountComboBox.FormattingEnabled = True
        Me.InstanceCountComboBox.Location = New System.Drawing.Point(10, 56)
        Me.InstanceCountComboBox.Name = "InstanceCountComboBox"
        Me.InstanceCountComboBox.Size = New System.Drawing.Size(338, 24)
        Me.InstanceCountComboBox.TabIndex = 0
        '
        'CurrentLicenseLabel
        '
        Me.CurrentLicenseLabel.AutoSize = True
        Me.CurrentLicenseLabel.Location = New System.Drawing.Point(25, 13)
        Me.CurrentLicenseLabel.Name = "CurrentLicenseLabel"
        Me.CurrentLicenseLabel.Size = New System.Drawing.Size(133, 17)
        Me.CurrentLicenseLabel.TabIndex = 6
        Me.CurrentLicenseLabel.Text = "You are currently...."
        '
        'TimePeriodGroupBox
        '
        Me.TimePeriodGroupBox.Controls.Add(Me.LicensedUntilComboBox)
        Me.TimePeriodGroupBox.Controls.Add(Me.Label3)
        Me.TimePeriodGroupBox.Location = New System.Drawing.Point(549, 187)
        Me.TimePeriodGroupBox.Name = "TimePeriodGroupBox"
        Me.TimePeriodGroupBox.Size = New System.Drawing.Size(354, 125)
        Me.TimePeriodGroupBox.TabIndex = 7
        Me.TimePeriodGroupBox.TabStop = False
        Me.TimePeriodGroupBox.Text = "Time Period"
        '
        'LicensedUntilComboBox
        '
        Me.LicensedUntilComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LicensedUntilComboBox.FormattingEnabled = True
        Me.LicensedUntilComboBox.Location = New System.Drawing.Point(10, 58)
        Me.LicensedUntilComboBox.Name = "LicensedUntilComboBox"
        Me.LicensedUntilComboBox.Size = New System.Drawing.Size(338, 24)
        Me.LicensedUntilComboBox.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 17)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Licensed until"
        '
        'PriceGroupBox
        '
        Me.PriceGroupBox.Controls.Add(Me.ExistingLabel)
        Me.PriceGroupBox.Controls.Add(Me.InstanceCountLabel)
        Me.PriceGroupBox.Controls.Add(Me.InstanceCostLabel)
        Me.PriceGroupBox.Controls.Add(Me.PayNow)
        Me.PriceGroupBox.Controls.Add(Me.TotalCostLabel)
        Me.PriceGroupBox.Location = New System.Drawing.Point(549, 333)
        Me.PriceGroupBox.Name = "PriceGroupBox"
        Me.PriceGroupBox.Size = New System.Drawing.Size(354, 185)
        Me.PriceGroupBox.TabIndex = 8
        Me.PriceGroupBox.TabStop = False
        Me.PriceGroupBox.Text = "Price in US Dollars"
        '
        'InstanceCountLabel
        '
        Me.InstanceCountLabel.AutoSize = True
        Me.InstanceCountLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstanceCountLabel.Location = New System.Drawing.Point(26, 48)
        Me.InstanceCountLabel.Name = "InstanceCountLabel"
        Me.InstanceCountLabel.Size = New System.Drawing.Size(15, 18)
        Me.InstanceCountLabel.TabIndex = 3
        Me.InstanceCountLabel.Text = "x"
        '
        'InstanceCostLabel
        '
        Me.InstanceCostLabel.AutoSize = True
        Me.InstanceCostLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstanceCostLabel.Location = New System.Drawing.Point(26, 22)
        Me.InstanceCostLabel.Name = "InstanceCostLabel"
        Me.InstanceCostLabel.Size = New System.Drawing.Size(16, 18)
        Me.InstanceCostLabel.TabIndex = 2
        Me.InstanceCostLabel.Text = "$"
        '
        'PayNow
        '
        Me.PayNow.Location = New System.Drawing.Point(28, 133)
        Me.PayNow.Name = "PayNow"
        Me.PayNow.Size = New System.Drawing.Size(272, 42)
        Me.PayNow.TabIndex = 1
        Me.PayNow.Text = "Pay now via Stripe"
        Me.PayNow.UseVisualStyleBackColor = True
        '
        'TotalCostLabel
        '
        Me.TotalCostLabel.AutoSize = True
        Me.TotalCostLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TotalCostLabel.Location = New System.Drawing.Point(26, 104)
        Me.TotalCostLabel.Name = "TotalCostLabel"
        Me.TotalCostLabel.Size = New System.Drawing.Size(20, 24)
        Me.TotalCostLabel.TabIndex = 0
        Me.TotalCostLabel.Text = "$"
        '
        'ExistingLabel
        '
        Me.ExistingLabel.AutoSize = True
        Me.ExistingLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExistingLabel.Location = New System.Drawing.Point(27, 76)
        Me.ExistingLabel.Name = "ExistingLabel"
        Me.ExistingLabel.Size = New System.Drawing.Size(57, 18)
        Me.ExistingLabel.TabIndex = 4
        Me.ExistingLabel.Text = "existing"
        '
        'UpgradeLicense
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(924, 576)
        Me.Controls.Add(Me.PriceGroupBox)
        Me.Controls.Add(Me.TimePeriodGroupBox)
        Me.Controls.Add(Me.CurrentLicenseLabel)
        Me.Controls.Add(Me.InstanceCountGroupBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpgradeLicense"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Upgrade License"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.InstanceCountGroupBox.ResumeLayout(False)
        Me.InstanceCountGroupBox.PerformLayout()
        Me.TimePeriodGroupBox.ResumeLayout(False)
        Me.TimePeriodGroupBox.PerformLayout()
        Me.PriceGroupBox.ResumeLayout(False)
        Me.PriceGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents EnterpriseLicenseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents StandardLicenseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FreeTrialRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents InstanceCountGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CurrentLicenseLabel As System.Windows.Forms.Label
    Friend WithEvents InstanceCountComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimePeriodGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PriceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LicensedUntilComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TotalCostLabel As System.Windows.Forms.Label
    Friend WithEvents EnterpriseLicenseMonthly As System.Windows.Forms.Label
    Friend WithEvents StandardLicenseMonthly As System.Windows.Forms.Label
    Friend WithEvents PayNow As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents InstanceCostLabel As System.Windows.Forms.Label
    Friend WithEvents InstanceCountLabel As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ExistingLabel As System.Windows.Forms.Label
End Class
