Partial Class MainForm
	Inherits System.Windows.Forms.Form

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.Tree = New System.Windows.Forms.TreeView()
        Me.DebugButton = New System.Windows.Forms.Button()
        Me.DebugTextBox = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GenericPageTitle = New System.Windows.Forms.Label()
        Me.GenericProgressBar = New System.Windows.Forms.ProgressBar()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.FilterComboBox = New System.Windows.Forms.ComboBox()
        Me.SizerPanel = New System.Windows.Forms.Panel()
        Me.HelpText = New System.Windows.Forms.TextBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.StartupBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.MoreInfoPictureBox = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplicationSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnterLicenseKeyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpgradeLicenseMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisplayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DarkModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BlockingQueryMonitorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SQLPerformanceMonitorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendFeedbackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DatabaseHealthMonitorSurveyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenASupportRequestOrSubmitABugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SocialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TwitterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DatabaseHealthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SolveDexLorvezaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FacebookToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LinkedInToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UsersGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineTrainingCourseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BuyLicenseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadLatestVersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DatabaseHealthcomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LicenseAgreementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommandLineParametersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SizerPanel.SuspendLayout()
        CType(Me.MoreInfoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tree
        '
        Me.Tree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Tree.Indent = 12
        Me.Tree.Location = New System.Drawing.Point(2, 38)
        Me.Tree.Name = "Tree"
        Me.Tree.Size = New System.Drawing.Size(174, 675)
        Me.Tree.TabIndex = 0
        Me.Tree.Visible = False
        '
        'DebugButton
        '
        Me.DebugButton.Location = New System.Drawing.Point(338, 0)
        Me.DebugButton.Name = "DebugButton"
        Me.DebugButton.Size = New System.Drawing.Size(59, 18)
        Me.DebugButton.TabIndex = 13
        Me.DebugButton.Text = "Debug"
        Me.DebugButton.UseVisualStyleBackColor = True
        Me.DebugButton.Visible = False
        '
        'DebugTextBox
        '
        Me.DebugTextBox.Location = New System.Drawing.Point(164, 48)
        Me.DebugTextBox.Multiline = True
        Me.DebugTextBox.Name = "DebugTextBox"
        Me.DebugTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DebugTextBox.Size = New System.Drawing.Size(65, 22)
        Me.DebugTextBox.TabIndex = 14
        Me.DebugTextBox.Visible = False
        '
        'GenericPageTitle
        '
        Me.GenericPageTitle.AutoSize = True
        Me.GenericPageTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GenericPageTitle.Location = New System.Drawing.Point(191, 23)
        Me.GenericPageTitle.Name = "GenericPageTitle"
        Me.GenericPageTitle.Size = New System.Drawing.Size(215, 24)
        Me.GenericPageTitle.TabIndex = 16
        Me.GenericPageTitle.Text = "Database Health Monitor"
        Me.GenericPageTitle.Visible = False
        '
        'GenericProgressBar
        '
        Me.GenericProgressBar.Location = New System.Drawing.Point(338, 16)
        Me.GenericProgressBar.Name = "GenericProgressBar"
        Me.GenericProgressBar.Size = New System.Drawing.Size(229, 23)
        Me.GenericProgressBar.TabIndex = 17
        Me.GenericProgressBar.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(1349, 20)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(26, 26)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 18
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'FilterComboBox
        '
        Me.FilterComboBox.FormattingEnabled = True
        Me.FilterComboBox.Location = New System.Drawing.Point(600, 3)
        Me.FilterComboBox.Name = "FilterComboBox"
        Me.FilterComboBox.Size = New System.Drawing.Size(119, 21)
        Me.FilterComboBox.TabIndex = 19
        Me.FilterComboBox.Visible = False
        '
        'SizerPanel
        '
        Me.SizerPanel.BackColor = System.Drawing.Color.Transparent
        Me.SizerPanel.Controls.Add(Me.HelpText)
        Me.SizerPanel.Cursor = System.Windows.Forms.Cursors.SizeWE
        Me.SizerPanel.Location = New System.Drawing.Point(2, 29)
        Me.SizerPanel.Name = "SizerPanel"
        Me.SizerPanel.Size = New System.Drawing.Size(147, 510)
        Me.SizerPanel.TabIndex = 21
        '
        'HelpText
        '
        Me.HelpText.BackColor = System.Drawing.SystemColors.ControlLight
        Me.HelpText.Enabled = False
        Me.HelpText.Location = New System.Drawing.Point(2, 551)
        Me.HelpText.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.HelpText.Multiline = True
        Me.HelpText.Name = "HelpText"
        Me.HelpText.ReadOnly = True
        Me.HelpText.Size = New System.Drawing.Size(172, 88)
        Me.HelpText.TabIndex = 24
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'StartupBackgroundWorker
        '
        Me.StartupBackgroundWorker.WorkerReportsProgress = True
        Me.StartupBackgroundWorker.WorkerSupportsCancellation = True
        '
        'MoreInfoPictureBox
        '
        Me.MoreInfoPictureBox.BackColor = System.Drawing.Color.SpringGreen
        Me.MoreInfoPictureBox.Location = New System.Drawing.Point(187, 74)
        Me.MoreInfoPictureBox.Name = "MoreInfoPictureBox"
        Me.MoreInfoPictureBox.Size = New System.Drawing.Size(132, 121)
        Me.MoreInfoPictureBox.TabIndex = 24
        Me.MoreInfoPictureBox.TabStop = False
        Me.MoreInfoPictureBox.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DatabaseToolStripMenuItem, Me.SettingsToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.SendFeedbackToolStripMenuItem, Me.SocialToolStripMenuItem, Me.HelpToolStripMenuItem, Me.RefreshToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(4, 1, 0, 1)
        Me.MenuStrip1.Size = New System.Drawing.Size(1504, 24)
        Me.MenuStrip1.TabIndex = 25
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DatabaseToolStripMenuItem
        '
        Me.DatabaseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem})
        Me.DatabaseToolStripMenuItem.Name = "DatabaseToolStripMenuItem"
        Me.DatabaseToolStripMenuItem.Size = New System.Drawing.Size(67, 22)
        Me.DatabaseToolStripMenuItem.Text = "&Database"
        '
        'ConnectToolStripMenuItem
        '
        Me.ConnectToolStripMenuItem.Name = "ConnectToolStripMenuItem"
        Me.ConnectToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.ConnectToolStripMenuItem.Text = "&Connect"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApplicationSettingsToolStripMenuItem, Me.EnterLicenseKeyToolStripMenuItem, Me.UpgradeLicenseMenuItem, Me.DisplayToolStripMenuItem})
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(61, 22)
        Me.SettingsToolStripMenuItem.Text = "&Settings"
        '
        'ApplicationSettingsToolStripMenuItem
        '
        Me.ApplicationSettingsToolStripMenuItem.Name = "ApplicationSettingsToolStripMenuItem"
        Me.ApplicationSettingsToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ApplicationSettingsToolStripMenuItem.Text = "&Application Settings"
        '
        'EnterLicenseKeyToolStripMenuItem
        '
        Me.EnterLicenseKeyToolStripMenuItem.Name = "EnterLicenseKeyToolStripMenuItem"
        Me.EnterLicenseKeyToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.EnterLicenseKeyToolStripMenuItem.Text = "&Enter License Key"
        '
        'UpgradeLicenseMenuItem
        '
        Me.UpgradeLicenseMenuItem.Name = "UpgradeLicenseMenuItem"
        Me.UpgradeLicenseMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.UpgradeLicenseMenuItem.Text = "&Upgrade License"
        Me.UpgradeLicenseMenuItem.Visible = False
        '
        'DisplayToolStripMenuItem
        '
        Me.DisplayToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DarkModeToolStripMenuItem})
        Me.DisplayToolStripMenuItem.Name = "DisplayToolStripMenuItem"
        Me.DisplayToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.DisplayToolStripMenuItem.Text = "&Display"
        '
        'DarkModeToolStripMenuItem
        '
        Me.DarkModeToolStripMenuItem.CheckOnClick = True
        Me.DarkModeToolStripMenuItem.Name = "DarkModeToolStripMenuItem"
        Me.DarkModeToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.DarkModeToolStripMenuItem.Text = "&Dark Mode"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BlockingQueryMonitorToolStripMenuItem, Me.SQLPerformanceMonitorToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(46, 22)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'BlockingQueryMonitorToolStripMenuItem
        '
        Me.BlockingQueryMonitorToolStripMenuItem.Name = "BlockingQueryMonitorToolStripMenuItem"
        Me.BlockingQueryMonitorToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.BlockingQueryMonitorToolStripMenuItem.Text = "&Blocking Query Monitor"
        '
        'SQLPerformanceMonitorToolStripMenuItem
        '
        Me.SQLPerformanceMonitorToolStripMenuItem.Name = "SQLPerformanceMonitorToolStripMenuItem"
        Me.SQLPerformanceMonitorToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.SQLPerformanceMonitorToolStripMenuItem.Text = "&SQL Performance Monitor"
        '
        'SendFeedbackToolStripMenuItem
        '
        Me.SendFeedbackToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DatabaseHealthMonitorSurveyToolStripMenuItem, Me.OpenASupportRequestOrSubmitABugToolStripMenuItem})
        Me.SendFeedbackToolStripMenuItem.Name = "SendFeedbackToolStripMenuItem"
        Me.SendFeedbackToolStripMenuItem.Size = New System.Drawing.Size(98, 22)
        Me.SendFeedbackToolStripMenuItem.Text = "Send &Feedback"
        '
        'DatabaseHealthMonitorSurveyToolStripMenuItem
        '
        Me.DatabaseHealthMonitorSurveyToolStripMenuItem.Name = "DatabaseHealthMonitorSurveyToolStripMenuItem"
        Me.DatabaseHealthMonitorSurveyToolStripMenuItem.Size = New System.Drawing.Size(290, 22)
        Me.DatabaseHealthMonitorSurveyToolStripMenuItem.Text = "&Database Health Monitor Survey"
        '
        'OpenASupportRequestOrSubmitABugToolStripMenuItem
        '
        Me.OpenASupportRequestOrSubmitABugToolStripMenuItem.Name = "OpenASupportRequestOrSubmitABugToolStripMenuItem"
        Me.OpenASupportRequestOrSubmitABugToolStripMenuItem.Size = New System.Drawing.Size(290, 22)
        Me.OpenASupportRequestOrSubmitABugToolStripMenuItem.Text = "Open a Support Request or Submit a Bug"
        '
        'SocialToolStripMenuItem
        '
        Me.SocialToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TwitterToolStripMenuItem, Me.FacebookToolStripMenuItem, Me.LinkedInToolStripMenuItem, Me.UsersGroupToolStripMenuItem})
        Me.SocialToolStripMenuItem.Name = "SocialToolStripMenuItem"
        Me.SocialToolStripMenuItem.Size = New System.Drawing.Size(50, 22)
        Me.SocialToolStripMenuItem.Text = "S&ocial"
        '
        'TwitterToolStripMenuItem
        '
        Me.TwitterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DatabaseHealthToolStripMenuItem, Me.SolveDexLorvezaToolStripMenuItem})
        Me.TwitterToolStripMenuItem.Name = "TwitterToolStripMenuItem"
        Me.TwitterToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.TwitterToolStripMenuItem.Text = "Twitter"
        '
        'DatabaseHealthToolStripMenuItem
        '
        Me.DatabaseHealthToolStripMenuItem.Name = "DatabaseHealthToolStripMenuItem"
        Me.DatabaseHealthToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.DatabaseHealthToolStripMenuItem.Text = "@&DatabaseHealth"
        '
        'SolveDexLorvezaToolStripMenuItem
        '
        Me.SolveDexLorvezaToolStripMenuItem.Name = "SolveDexLorvezaToolStripMenuItem"
        Me.SolveDexLorvezaToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.SolveDexLorvezaToolStripMenuItem.Text = "@SolveDex (Lorveza)"
        '
        'FacebookToolStripMenuItem
        '
        Me.FacebookToolStripMenuItem.Name = "FacebookToolStripMenuItem"
        Me.FacebookToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.FacebookToolStripMenuItem.Text = "&Facebook"
        '
        'LinkedInToolStripMenuItem
        '
        Me.LinkedInToolStripMenuItem.Name = "LinkedInToolStripMenuItem"
        Me.LinkedInToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.LinkedInToolStripMenuItem.Text = "&LinkedIn"
        '
        'UsersGroupToolStripMenuItem
        '
        Me.UsersGroupToolStripMenuItem.Name = "UsersGroupToolStripMenuItem"
        Me.UsersGroupToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.UsersGroupToolStripMenuItem.Text = "&Users Group"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlineTrainingCourseToolStripMenuItem, Me.BuyLicenseToolStripMenuItem, Me.DownloadLatestVersionToolStripMenuItem, Me.DatabaseHealthcomToolStripMenuItem, Me.LicenseAgreementToolStripMenuItem, Me.CommandLineParametersToolStripMenuItem, Me.AboutToolStripMenuItem, Me.TestToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 22)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'OnlineTrainingCourseToolStripMenuItem
        '
        Me.OnlineTrainingCourseToolStripMenuItem.Name = "OnlineTrainingCourseToolStripMenuItem"
        Me.OnlineTrainingCourseToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.OnlineTrainingCourseToolStripMenuItem.Text = "&Online Training Course"
        '
        'BuyLicenseToolStripMenuItem
        '
        Me.BuyLicenseToolStripMenuItem.Name = "BuyLicenseToolStripMenuItem"
        Me.BuyLicenseToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.BuyLicenseToolStripMenuItem.Text = "&Buy License"
        '
        'DownloadLatestVersionToolStripMenuItem
        '
        Me.DownloadLatestVersionToolStripMenuItem.Name = "DownloadLatestVersionToolStripMenuItem"
        Me.DownloadLatestVersionToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.DownloadLatestVersionToolStripMenuItem.Text = "Update To &Latest Version"
        '
        'DatabaseHealthcomToolStripMenuItem
        '
        Me.DatabaseHealthcomToolStripMenuItem.Name = "DatabaseHealthcomToolStripMenuItem"
        Me.DatabaseHealthcomToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.DatabaseHealthcomToolStripMenuItem.Text = "&ProductWebsite.example"
        '
        'LicenseAgreementToolStripMenuItem
        '
        Me.LicenseAgreementToolStripMenuItem.Name = "LicenseAgreementToolStripMenuItem"
        Me.LicenseAgreementToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.LicenseAgreementToolStripMenuItem.Text = "&License Agreement"
        '
        'CommandLineParametersToolStripMenuItem
        '
        Me.CommandLineParametersToolStripMenuItem.Name = "CommandLineParametersToolStripMenuItem"
        Me.CommandLineParametersToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.CommandLineParametersToolStripMenuItem.Text = "&Command Line Parameters"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'TestToolStripMenuItem
        '
        Me.TestToolStripMenuItem.Name = "TestToolStripMenuItem"
        Me.TestToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.TestToolStripMenuItem.Text = "&Test"
        Me.TestToolStripMenuItem.Visible = False
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(58, 22)
        Me.RefreshToolStripMenuItem.Text = "Refresh"
        '
        'BackButton
        '
        Me.BackButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.BackButton.Location = New System.Drawing.Point(902, 48)
        Me.BackButton.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.Size = New System.Drawing.Size(50, 21)
        Me.BackButton.TabIndex = 26
        Me.BackButton.Text = "Back"
        Me.BackButton.UseVisualStyleBackColor = False
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 600000
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.ClientSize = New System.Drawing.Size(1504, 715)
        Me.Controls.Add(Me.BackButton)
        Me.Controls.Add(Me.MoreInfoPictureBox)
        Me.Controls.Add(Me.FilterComboBox)
        Me.Controls.Add(Me.GenericProgressBar)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GenericPageTitle)
        Me.Controls.Add(Me.DebugTextBox)
        Me.Controls.Add(Me.DebugButton)
        Me.Controls.Add(Me.Tree)
        Me.Controls.Add(Me.SizerPanel)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(793, 453)
        Me.Name = "MainForm"
        Me.Text = "Database Health created by Lorveza Dranevik (@SolveDex)"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SizerPanel.ResumeLayout(False)
        Me.SizerPanel.PerformLayout()
        CType(Me.MoreInfoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Tree As System.Windows.Forms.TreeView
    Friend WithEvents DebugButton As System.Windows.Forms.Button
    Friend WithEvents DebugTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GenericPageTitle As System.Windows.Forms.Label
    Friend WithEvents GenericProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents FilterComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SizerPanel As System.Windows.Forms.Panel
    Friend WithEvents BackgroundWorker1 As ComponentModel.BackgroundWorker
End Class
