<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FixOwnerDialog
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
        Me.OwnerExistsLabel = New System.Windows.Forms.Label()
        Me.AddLoginButton = New System.Windows.Forms.Button()
        Me.LoginDoesNotExistLabel = New System.Windows.Forms.Label()
        Me.DatabseGroupBox = New System.Windows.Forms.GroupBox()
        Me.SetOwnerButton = New System.Windows.Forms.Button()
        Me.DatabasesListBox = New System.Windows.Forms.ListBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.DatabseGroupBox.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(592, 453)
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
        Me.GroupBox1.Controls.Add(Me.OwnerExistsLabel)
        Me.GroupBox1.Controls.Add(Me.AddLoginButton)
        Me.GroupBox1.Controls.Add(Me.LoginDoesNotExistLabel)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(770, 99)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "DBOwner Login"
        '
        'OwnerExistsLabel
        '
        Me.OwnerExistsLabel.AutoSize = True
        Me.OwnerExistsLabel.Location = New System.Drawing.Point(41, 38)
        Me.OwnerExistsLabel.Name = "OwnerExistsLabel"
        Me.OwnerExistsLabel.Size = New System.Drawing.Size(162, 17)
        Me.OwnerExistsLabel.TabIndex = 5
        Me.OwnerExistsLabel.Text = "DBOwner already exists."
        '
        'AddLoginButton
        '
        Me.AddLoginButton.Location = New System.Drawing.Point(313, 26)
        Me.AddLoginButton.Name = "AddLoginButton"
        Me.AddLoginButton.Size = New System.Drawing.Size(395, 41)
        Me.AddLoginButton.TabIndex = 4
        Me.AddLoginButton.Text = "Add Login [DBOwner] with random complex password."
        Me.AddLoginButton.UseVisualStyleBackColor = True
        '
        'LoginDoesNotExistLabel
        '
        Me.LoginDoesNotExistLabel.AutoSize = True
        Me.LoginDoesNotExistLabel.Location = New System.Drawing.Point(22, 38)
        Me.LoginDoesNotExistLabel.Name = "LoginDoesNotExistLabel"
        Me.LoginDoesNotExistLabel.Size = New System.Drawing.Size(270, 17)
        Me.LoginDoesNotExistLabel.TabIndex = 3
        Me.LoginDoesNotExistLabel.Text = "Database login [DBOwner] does not exist."
        '
        'DatabseGroupBox
        '
        Me.DatabseGroupBox.Controls.Add(Me.SetOwnerButton)
        Me.DatabseGroupBox.Controls.Add(Me.DatabasesListBox)
        Me.DatabseGroupBox.Location = New System.Drawing.Point(12, 141)
        Me.DatabseGroupBox.Name = "DatabseGroupBox"
        Me.DatabseGroupBox.Size = New System.Drawing.Size(770, 290)
        Me.DatabseGroupBox.TabIndex = 4
        Me.DatabseGroupBox.TabStop = False
        Me.DatabseGroupBox.Text = "Databases with Sysadmin Owner"
        '
        'SetOwnerButton
        '
        Me.SetOwnerButton.Location = New System.Drawing.Point(366, 71)
        Me.SetOwnerButton.Name = "SetOwnerButton"
        Me.SetOwnerButton.Size = New System.Drawing.Size(342, 45)
        Me.SetOwnerButton.TabIndex = 1
        Me.SetOwnerButton.Text = "Set Owner as [DBOwner]."
        Me.SetOwnerButton.UseVisualStyleBackColor = True
        '
        'DatabasesListBox
        '
        Me.DatabasesListBox.FormattingEnabled = True
        Me.DatabasesListBox.ItemHeight = 16
        Me.DatabasesListBox.Location = New System.Drawing.Point(25, 33)
        Me.DatabasesListBox.Name = "DatabasesListBox"
        Me.DatabasesListBox.Size = New System.Drawing.Size(298, 228)
        Me.DatabasesListBox.TabIndex = 0
        '
        'FixOwnerDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(803, 504)
        Me.Controls.Add(Me.DatabseGroupBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FixOwnerDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fix Owner"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.DatabseGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents AddLoginButton As Button
    Friend WithEvents LoginDoesNotExistLabel As Label
    Friend WithEvents OwnerExistsLabel As Label
    Friend WithEvents DatabseGroupBox As GroupBox
    Friend WithEvents DatabasesListBox As ListBox
    Friend WithEvents SetOwnerButton As Button
End Class
