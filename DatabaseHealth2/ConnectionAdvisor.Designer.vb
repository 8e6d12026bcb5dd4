<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionAdvisor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectionAdvisor))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SpidLabel = New System.Windows.Forms.Label()
        Me.QueryText = New System.Windows.Forms.TextBox()
        Me.StartTimeLabel = New System.Windows.Forms.Label()
        Me.LastWaitLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.LastWaitLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.HostNameLabel = New System.Windows.Forms.Label()
        Me.LoginNameLabel = New System.Windows.Forms.Label()
        Me.BlockedByLabel = New System.Windows.Forms.Label()
        Me.IOReadsLabel = New System.Windows.Forms.Label()
        Me.IOWritesLabel = New System.Windows.Forms.Label()
        Me.ConnectionIOWritesLabel = New System.Windows.Forms.Label()
        Me.ConnectionIOReadsLabel = New System.Windows.Forms.Label()
        Me.LastQueryLabel = New System.Windows.Forms.Label()
        Me.KillSessionButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(687, 569)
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
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(881, 6)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 40)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 23
        Me.PictureBox1.TabStop = False
        '
        'Label99
        '
        Me.Label99.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label99.AutoSize = True
        Me.Label99.Location = New System.Drawing.Point(18, 570)
        Me.Label99.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(179, 20)
        Me.Label99.TabIndex = 22
        Me.Label99.Text = "More Information, visit:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(18, 592)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(361, 20)
        Me.LinkLabel1.TabIndex = 21
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://advisor-help.example/Connections-Advisor"
        '
        'SpidLabel
        '
        Me.SpidLabel.AutoSize = True
        Me.SpidLabel.Location = New System.Drawing.Point(18, 14)
        Me.SpidLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SpidLabel.Name = "SpidLabel"
        Me.SpidLabel.Size = New System.Drawing.Size(53, 20)
        Me.SpidLabel.TabIndex = 24
        Me.SpidLabel.Text = "SPID:"
        '
        'QueryText
        '
        Me.QueryText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QueryText.Location = New System.Drawing.Point(18, 178)
        Me.QueryText.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.QueryText.Multiline = True
        Me.QueryText.Name = "QueryText"
        Me.QueryText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.QueryText.Size = New System.Drawing.Size(886, 385)
        Me.QueryText.TabIndex = 25
        '
        'StartTimeLabel
        '
        Me.StartTimeLabel.AutoSize = True
        Me.StartTimeLabel.Location = New System.Drawing.Point(18, 41)
        Me.StartTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StartTimeLabel.Name = "StartTimeLabel"
        Me.StartTimeLabel.Size = New System.Drawing.Size(92, 20)
        Me.StartTimeLabel.TabIndex = 26
        Me.StartTimeLabel.Text = "Start Time:"
        '
        'LastWaitLinkLabel
        '
        Me.LastWaitLinkLabel.AutoSize = True
        Me.LastWaitLinkLabel.Location = New System.Drawing.Point(507, 69)
        Me.LastWaitLinkLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LastWaitLinkLabel.Name = "LastWaitLinkLabel"
        Me.LastWaitLinkLabel.Size = New System.Drawing.Size(127, 20)
        Me.LastWaitLinkLabel.TabIndex = 27
        Me.LastWaitLinkLabel.TabStop = True
        Me.LastWaitLinkLabel.Text = "Last Wait Type:"
        '
        'LastWaitLabel
        '
        Me.LastWaitLabel.AutoSize = True
        Me.LastWaitLabel.Location = New System.Drawing.Point(384, 69)
        Me.LastWaitLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LastWaitLabel.Name = "LastWaitLabel"
        Me.LastWaitLabel.Size = New System.Drawing.Size(127, 20)
        Me.LastWaitLabel.TabIndex = 28
        Me.LastWaitLabel.Text = "Last Wait Type:"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(18, 98)
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(62, 20)
        Me.StatusLabel.TabIndex = 29
        Me.StatusLabel.Text = "Status:"
        '
        'HostNameLabel
        '
        Me.HostNameLabel.AutoSize = True
        Me.HostNameLabel.Location = New System.Drawing.Point(384, 14)
        Me.HostNameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.HostNameLabel.Name = "HostNameLabel"
        Me.HostNameLabel.Size = New System.Drawing.Size(99, 20)
        Me.HostNameLabel.TabIndex = 30
        Me.HostNameLabel.Text = "Host Name:"
        '
        'LoginNameLabel
        '
        Me.LoginNameLabel.AutoSize = True
        Me.LoginNameLabel.Location = New System.Drawing.Point(384, 41)
        Me.LoginNameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LoginNameLabel.Name = "LoginNameLabel"
        Me.LoginNameLabel.Size = New System.Drawing.Size(104, 20)
        Me.LoginNameLabel.TabIndex = 31
        Me.LoginNameLabel.Text = "Login Name:"
        '
        'BlockedByLabel
        '
        Me.BlockedByLabel.AutoSize = True
        Me.BlockedByLabel.Location = New System.Drawing.Point(18, 69)
        Me.BlockedByLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.BlockedByLabel.Name = "BlockedByLabel"
        Me.BlockedByLabel.Size = New System.Drawing.Size(99, 20)
        Me.BlockedByLabel.TabIndex = 32
        Me.BlockedByLabel.Text = "Blocked By:"
        '
        'IOReadsLabel
        '
        Me.IOReadsLabel.AutoSize = True
        Me.IOReadsLabel.Location = New System.Drawing.Point(385, 126)
        Me.IOReadsLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.IOReadsLabel.Name = "IOReadsLabel"
        Me.IOReadsLabel.Size = New System.Drawing.Size(127, 20)
        Me.IOReadsLabel.TabIndex = 33
        Me.IOReadsLabel.Text = "Last I/O Reads:"
        '
        'IOWritesLabel
        '
        Me.IOWritesLabel.AutoSize = True
        Me.IOWritesLabel.Location = New System.Drawing.Point(663, 126)
        Me.IOWritesLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.IOWritesLabel.Name = "IOWritesLabel"
        Me.IOWritesLabel.Size = New System.Drawing.Size(128, 20)
        Me.IOWritesLabel.TabIndex = 34
        Me.IOWritesLabel.Text = "Last I/O Writes:"
        '
        'ConnectionIOWritesLabel
        '
        Me.ConnectionIOWritesLabel.AutoSize = True
        Me.ConnectionIOWritesLabel.Location = New System.Drawing.Point(663, 98)
        Me.ConnectionIOWritesLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ConnectionIOWritesLabel.Name = "ConnectionIOWritesLabel"
        Me.ConnectionIOWritesLabel.Size = New System.Drawing.Size(179, 20)
        Me.ConnectionIOWritesLabel.TabIndex = 36
        Me.ConnectionIOWritesLabel.Text = "Connection I/O Writes:"
        '
        'ConnectionIOReadsLabel
        '
        Me.ConnectionIOReadsLabel.AutoSize = True
        Me.ConnectionIOReadsLabel.Location = New System.Drawing.Point(384, 98)
        Me.ConnectionIOReadsLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ConnectionIOReadsLabel.Name = "ConnectionIOReadsLabel"
        Me.ConnectionIOReadsLabel.Size = New System.Drawing.Size(178, 20)
        Me.ConnectionIOReadsLabel.TabIndex = 35
        Me.ConnectionIOReadsLabel.Text = "Connection I/O Reads:"
        '
        'LastQueryLabel
        '
        Me.LastQueryLabel.AutoSize = True
        Me.LastQueryLabel.Location = New System.Drawing.Point(18, 151)
        Me.LastQueryLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LastQueryLabel.Name = "LastQueryLabel"
        Me.LastQueryLabel.Size = New System.Drawing.Size(97, 20)
        Me.LastQueryLabel.TabIndex = 37
        Me.LastQueryLabel.Text = "Last Query:"
        '
        'KillSessionButton
        '
        Me.KillSessionButton.Location = New System.Drawing.Point(225, 14)
        Me.KillSessionButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KillSessionButton.Name = "KillSessionButton"
        Me.KillSessionButton.Size = New System.Drawing.Size(137, 29)
        Me.KillSessionButton.TabIndex = 38
        Me.KillSessionButton.Text = "Kill Session"
        Me.KillSessionButton.UseVisualStyleBackColor = True
        '
        'ConnectionAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(924, 631)
        Me.Controls.Add(Me.KillSessionButton)
        Me.Controls.Add(Me.LastQueryLabel)
        Me.Controls.Add(Me.ConnectionIOWritesLabel)
        Me.Controls.Add(Me.ConnectionIOReadsLabel)
        Me.Controls.Add(Me.IOWritesLabel)
        Me.Controls.Add(Me.IOReadsLabel)
        Me.Controls.Add(Me.BlockedByLabel)
        Me.Controls.Add(Me.LoginNameLabel)
        Me.Controls.Add(Me.HostNameLabel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.LastWaitLabel)
        Me.Controls.Add(Me.LastWaitLinkLabel)
        Me.Controls.Add(Me.StartTimeLabel)
        Me.Controls.Add(Me.QueryText)
        Me.Controls.Add(Me.SpidLabel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label99)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConnectionAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connection Advisor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label99 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents SpidLabel As System.Windows.Forms.Label
    Friend WithEvents QueryText As System.Windows.Forms.TextBox
    Friend WithEvents StartTimeLabel As System.Windows.Forms.Label
    Friend WithEvents LastWaitLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents LastWaitLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents HostNameLabel As System.Windows.Forms.Label
    Friend WithEvents LoginNameLabel As System.Windows.Forms.Label
    Friend WithEvents BlockedByLabel As System.Windows.Forms.Label
    Friend WithEvents IOReadsLabel As System.Windows.Forms.Label
    Friend WithEvents IOWritesLabel As System.Windows.Forms.Label
    Friend WithEvents ConnectionIOWritesLabel As System.Windows.Forms.Label
    Friend WithEvents ConnectionIOReadsLabel As System.Windows.Forms.Label
    Friend WithEvents LastQueryLabel As System.Windows.Forms.Label
    Friend WithEvents KillSessionButton As System.Windows.Forms.Button

End Class
