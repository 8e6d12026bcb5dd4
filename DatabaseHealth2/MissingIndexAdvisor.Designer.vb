<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MissingIndexAdvisor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MissingIndexAdvisor))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableNameTextBox = New System.Windows.Forms.TextBox()
        Me.EqualityTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.InequalityTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.IncludedTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SuggestedIndexTextBox = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.IncludedColumnsCheckBox = New System.Windows.Forms.CheckBox()
        Me.inequalityCheckBox = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(601, 622)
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
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(776, 2)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(35, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 25
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 620)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 17)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "More Information:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(16, 642)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(313, 17)
        Me.LinkLabel1.TabIndex = 23
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://docs.example/Missing-Index-Advisor"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 16)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 17)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Table Name:"
        '
        'TableNameTextBox
        '
        Me.TableNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableNameTextBox.Location = New System.Drawing.Point(20, 37)
        Me.TableNameTextBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableNameTextBox.Name = "TableNameTextBox"
        Me.TableNameTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TableNameTextBox.Size = New System.Drawing.Size(770, 22)
        Me.TableNameTextBox.TabIndex = 27
        '
        'EqualityTextBox
        '
        Me.EqualityTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EqualityTextBox.Location = New System.Drawing.Point(19, 87)
        Me.EqualityTextBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.EqualityTextBox.Multiline = True
        Me.EqualityTextBox.Name = "EqualityTextBox"
        Me.EqualityTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.EqualityTextBox.Size = New System.Drawing.Size(770, 50)
        Me.EqualityTextBox.TabIndex = 29
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 66)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 17)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Equality Columns:"
        '
        'InequalityTextBox
        '
        Me.InequalityTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InequalityTextBox.Location = New System.Drawing.Point(20, 162)
        Me.InequalityTextBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.InequalityTextBox.Multiline = True
        Me.InequalityTextBox.Name = "InequalityTextBox"
        Me.InequalityTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.InequalityTextBox.Size = New System.Drawing.Size(770, 50)
        Me.InequalityTextBox.TabIndex = 31
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 142)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(130, 17)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Inequality Columns:"
        '
        'IncludedTextBox
        '
        Me.IncludedTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IncludedTextBox.Location = New System.Drawing.Point(18, 238)
        Me.IncludedTextBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.IncludedTextBox.Multiline = True
        Me.IncludedTextBox.Name = "IncludedTextBox"
        Me.IncludedTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.IncludedTextBox.Size = New System.Drawing.Size(770, 50)
        Me.IncludedTextBox.TabIndex = 33
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 217)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(123, 17)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "Included Columns:"
        '
        'SuggestedIndexTextBox
        '
        Me.SuggestedIndexTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SuggestedIndexTextBox.Location = New System.Drawing.Point(24, 340)
        Me.SuggestedIndexTextBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.SuggestedIndexTextBox.Multiline = True
        Me.SuggestedIndexTextBox.Name = "SuggestedIndexTextBox"
        Me.SuggestedIndexTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.SuggestedIndexTextBox.Size = New System.Drawing.Size(763, 266)
        Me.SuggestedIndexTextBox.TabIndex = 35
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.IncludedColumnsCheckBox)
        Me.GroupBox1.Controls.Add(Me.inequalityCheckBox)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 295)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(780, 318)
        Me.GroupBox1.TabIndex = 36
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Suggested Index:"
        '
        'IncludedColumnsCheckBox
        '
        Me.IncludedColumnsCheckBox.AutoSize = True
        Me.IncludedColumnsCheckBox.Checked = True
        Me.IncludedColumnsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IncludedColumnsCheckBox.Location = New System.Drawing.Point(375, 16)
        Me.IncludedColumnsCheckBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.IncludedColumnsCheckBox.Name = "IncludedColumnsCheckBox"
        Me.IncludedColumnsCheckBox.Size = New System.Drawing.Size(221, 21)
        Me.IncludedColumnsCheckBox.TabIndex = 1
        Me.IncludedColumnsCheckBox.Text = "Add Included columns to Index"
        Me.IncludedColumnsCheckBox.UseVisualStyleBackColor = True
        '
        'inequalityCheckBox
        '
        Me.inequalityCheckBox.AutoSize = True
        Me.inequalityCheckBox.Checked = True
        Me.inequalityCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.inequalityCheckBox.Location = New System.Drawing.Point(9, 16)
        Me.inequalityCheckBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.inequalityCheckBox.Name = "inequalityCheckBox"
        Me.inequalityCheckBox.Size = New System.Drawing.Size(229, 21)
        Me.inequalityCheckBox.TabIndex = 0
        Me.inequalityCheckBox.Text = "Add Inequality Columns in Index"
        Me.inequalityCheckBox.UseVisualStyleBackColor = True
        '
        'MissingIndexAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(812, 672)
        Me.Controls.Add(Me.SuggestedIndexTextBox)
        Me.Controls.Add(Me.IncludedTextBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.InequalityTextBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.EqualityTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TableNameTextBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(527, 605)
        Me.Name = "MissingIndexAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Missing Index Advisor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EqualityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents InequalityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents IncludedTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents SuggestedIndexTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents IncludedColumnsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents inequalityCheckBox As System.Windows.Forms.CheckBox

End Class
