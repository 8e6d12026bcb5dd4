<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DBCC_CheckDB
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DBCC_CheckDB))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.DbccBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.dbNameLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.EnterpriseOptions = New System.Windows.Forms.GroupBox()
        Me.DataPurityCheckbox = New System.Windows.Forms.CheckBox()
        Me.PhysicalOnlyCheckBox = New System.Windows.Forms.CheckBox()
        Me.nowRunningLabel = New System.Windows.Forms.Label()
        Me.ElapsedTimeLabel = New System.Windows.Forms.Label()
        Me.ErrorsTextBox = New System.Windows.Forms.TextBox()
        Me.PercentCompleteLabel = New System.Windows.Forms.Label()
        Me.RemainingTimeLabel = New System.Windows.Forms.Label()
        Me.ObjectCheckLabel = New System.Windows.Forms.Label()
        Me.CommandLabel = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EnterpriseOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(723, 263)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(101, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'DbccBackgroundWorker
        '
        Me.DbccBackgroundWorker.WorkerReportsProgress = True
        Me.DbccBackgroundWorker.WorkerSupportsCancellation = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(613, 7)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(248, 36)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Start DBCC CheckDB Now"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 268)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(118, 17)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "More Information:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(11, 288)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(334, 17)
        Me.LinkLabel1.TabIndex = 23
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://checkdb-advisor.example/DBCC_CheckDB_Advisor"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(891, 9)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(35, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 25
        Me.PictureBox1.TabStop = False
        '
        'dbNameLabel
        '
        Me.dbNameLabel.AutoSize = True
        Me.dbNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dbNameLabel.Location = New System.Drawing.Point(123, 10)
        Me.dbNameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.dbNameLabel.Name = "dbNameLabel"
        Me.dbNameLabel.Size = New System.Drawing.Size(157, 25)
        Me.dbNameLabel.TabIndex = 27
        Me.dbNameLabel.Text = "databaseName"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 10)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(102, 25)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Database:"
        '
        'EnterpriseOptions
        '
        Me.EnterpriseOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnterpriseOptions.Controls.Add(Me.DataPurityCheckbox)
        Me.EnterpriseOptions.Controls.Add(Me.PhysicalOnlyCheckBox)
        Me.EnterpriseOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EnterpriseOptions.Location = New System.Drawing.Point(19, 44)
        Me.EnterpriseOptions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.EnterpriseOptions.Name = "EnterpriseOptions"
        Me.EnterpriseOptions.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.EnterpriseOptions.Size = New System.Drawing.Size(907, 58)
        Me.EnterpriseOptions.TabIndex = 28
        Me.EnterpriseOptions.TabStop = False
        Me.EnterpriseOptions.Text = "DBCC CheckDB Options"
        '
        'DataPurityCheckbox
        '
        Me.DataPurityCheckbox.AutoSize = True
        Me.DataPurityCheckbox.Checked = True
        Me.DataPurityCheckbox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DataPurityCheckbox.Location = New System.Drawing.Point(371, 25)
        Me.DataPurityCheckbox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.DataPurityCheckbox.Name = "DataPurityCheckbox"
        Me.DataPurityCheckbox.Size = New System.Drawing.Size(171, 29)
        Me.DataPurityCheckbox.TabIndex = 1
        Me.DataPurityCheckbox.Text = "DATA_PURITY"
        Me.DataPurityCheckbox.UseVisualStyleBackColor = True
        '
        'PhysicalOnlyCheckBox
        '
        Me.PhysicalOnlyCheckBox.AutoSize = True
        Me.PhysicalOnlyCheckBox.Location = New System.Drawing.Point(19, 25)
        Me.PhysicalOnlyCheckBox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.PhysicalOnlyCheckBox.Name = "PhysicalOnlyCheckBox"
        Me.PhysicalOnlyCheckBox.Size = New System.Drawing.Size(198, 29)
        Me.PhysicalOnlyCheckBox.TabIndex = 0
        Me.PhysicalOnlyCheckBox.Text = "PHYSICAL_ONLY"
        Me.PhysicalOnlyCheckBox.UseVisualStyleBackColor = True
        '
        'nowRunningLabel
        '
        Me.nowRunningLabel.AutoSize = True
        Me.nowRunningLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nowRunningLabel.Location = New System.Drawing.Point(13, 132)
        Me.nowRunningLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.nowRunningLabel.Name = "nowRunningLabel"
        Me.nowRunningLabel.Size = New System.Drawing.Size(128, 25)
        Me.nowRunningLabel.TabIndex = 29
        Me.nowRunningLabel.Text = "Now Running"
        Me.nowRunningLabel.Visible = False
        '
        'ElapsedTimeLabel
        '
        Me.ElapsedTimeLabel.AutoSize = True
        Me.ElapsedTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ElapsedTimeLabel.Location = New System.Drawing.Point(28, 164)
        Me.ElapsedTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ElapsedTimeLabel.Name = "ElapsedTimeLabel"
        Me.ElapsedTimeLabel.Size = New System.Drawing.Size(138, 25)
        Me.ElapsedTimeLabel.TabIndex = 30
        Me.ElapsedTimeLabel.Text = "Elapsed Time:"
        Me.ElapsedTimeLabel.Visible = False
        '
        'ErrorsTextBox
        '
        Me.ErrorsTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorsTextBox.Location = New System.Drawing.Point(15, 156)
        Me.ErrorsTextBox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.ErrorsTextBox.Multiline = True
        Me.ErrorsTextBox.Name = "ErrorsTextBox"
        Me.ErrorsTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ErrorsTextBox.Size = New System.Drawing.Size(907, 104)
        Me.ErrorsTextBox.TabIndex = 31
        Me.ErrorsTextBox.Visible = False
        '
        'PercentCompleteLabel
        '
        Me.PercentCompleteLabel.AutoSize = True
        Me.PercentCompleteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PercentCompleteLabel.Location = New System.Drawing.Point(28, 199)
        Me.PercentCompleteLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PercentCompleteLabel.Name = "PercentCompleteLabel"
        Me.PercentCompleteLabel.Size = New System.Drawing.Size(174, 25)
        Me.PercentCompleteLabel.TabIndex = 32
        Me.PercentCompleteLabel.Text = "Percent Complete:"
        Me.PercentCompleteLabel.Visible = False
        '
        'RemainingTimeLabel
        '
        Me.RemainingTimeLabel.AutoSize = True
        Me.RemainingTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemainingTimeLabel.Location = New System.Drawing.Point(355, 164)
        Me.RemainingTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RemainingTimeLabel.Name = "RemainingTimeLabel"
        Me.RemainingTimeLabel.Size = New System.Drawing.Size(159, 25)
        Me.RemainingTimeLabel.TabIndex = 33
        Me.RemainingTimeLabel.Text = "Remaining Time:"
        Me.RemainingTimeLabel.Visible = False
        '
        'ObjectCheckLabel
        '
        Me.ObjectCheckLabel.AutoSize = True
        Me.ObjectCheckLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ObjectCheckLabel.Location = New System.Drawing.Point(355, 199)
        Me.ObjectCheckLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ObjectCheckLabel.Name = "ObjectCheckLabel"
        Me.ObjectCheckLabel.Size = New System.Drawing.Size(75, 25)
        Me.ObjectCheckLabel.TabIndex = 34
        Me.ObjectCheckLabel.Text = "Object:"
        Me.ObjectCheckLabel.Visible = False
        '
        'CommandLabel
        '
        Me.CommandLabel.AutoSize = True
        Me.CommandLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandLabel.Location = New System.Drawing.Point(355, 236)
        Me.CommandLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.CommandLabel.Name = "CommandLabel"
        Me.CommandLabel.Size = New System.Drawing.Size(109, 25)
        Me.CommandLabel.TabIndex = 35
        Me.CommandLabel.Text = "Command:"
        Me.CommandLabel.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(15, 105)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(909, 23)
        Me.ProgressBar1.TabIndex = 36
        Me.ProgressBar1.Visible = False
        '
        'DBCC_CheckDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(933, 316)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.CommandLabel)
        Me.Controls.Add(Me.ObjectCheckLabel)
        Me.Controls.Add(Me.RemainingTimeLabel)
        Me.Controls.Add(Me.PercentCompleteLabel)
        Me.Controls.Add(Me.ElapsedTimeLabel)
        Me.Controls.Add(Me.nowRunningLabel)
        Me.Controls.Add(Me.EnterpriseOptions)
        Me.Controls.Add(Me.dbNameLabel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ErrorsTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.Name = "DBCC_CheckDB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DBCC_CheckDB"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EnterpriseOptions.ResumeLayout(False)
        Me.EnterpriseOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents DbccBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button1 As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents dbNameLabel As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents EnterpriseOptions As GroupBox
    Friend WithEvents nowRunningLabel As Label
    Friend WithEvents ElapsedTimeLabel As Label
    Friend WithEvents ErrorsTextBox As TextBox
    Friend WithEvents PercentCompleteLabel As Label
    Friend WithEvents RemainingTimeLabel As Label
    Friend WithEvents ObjectCheckLabel As Label
    Friend WithEvents PhysicalOnlyCheckBox As CheckBox
    Friend WithEvents CommandLabel As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents DataPurityCheckbox As CheckBox
End Class
