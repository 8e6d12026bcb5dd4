Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents StartupBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents HelpText As TextBox
    Friend WithEvents MoreInfoPictureBox As PictureBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents DatabaseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DatabaseHealthcomToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ConnectToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ApplicationSettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SendFeedbackToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DatabaseHealthMonitorSurveyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnterLicenseKeyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenASupportRequestOrSubmitABugToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SocialToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TwitterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DatabaseHealthToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SolveDexLorvezaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LicenseAgreementToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CommandLineParametersToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BlockingQueryMonitorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RefreshToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UpgradeLicenseMenuItem As ToolStripMenuItem
    Friend WithEvents SQLPerformanceMonitorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DisplayToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DarkModeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BackButton As Button
    Friend WithEvents TestToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FacebookToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LinkedInToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OnlineTrainingCourseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DownloadLatestVersionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents BuyLicenseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UsersGroupToolStripMenuItem As ToolStripMenuItem
End Class
