<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.tbServerRefresh = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbDatabaseRefresh = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbConnectionsRefresh = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Thresholds = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.tbBackupShowRed = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.tbBackupShowGreen = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.tbCheckDBShowRed = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.tbCheckDBShowYellow = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tbCheckDBShowGreen = New System.Windows.Forms.TextBox()
        Me.MinRowsClusteredIndexes = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.MinPageCountTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SQLServers = New System.Windows.Forms.TabPage()
        Me.btnRemoveSQLServer = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbSQLServers = New System.Windows.Forms.ListBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnRemoveHistoricMonitor = New System.Windows.Forms.Button()
        Me.lblHistoricMonitoring = New System.Windows.Forms.Label()
        Me.lbHistoricDBs = New System.Windows.Forms.ListBox()
        Me.lblHistoricNote = New System.Windows.Forms.Label()
        Me.lblHistoricNotEnabled = New System.Windows.Forms.Label()
        Me.tbHistoricRetentionTime = New System.Windows.Forms.TextBox()
        Me.lblHistoricRetentionTime = New System.Windows.Forms.Label()
        Me.TechDebt = New System.Windows.Forms.TabPage()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.AverageHourlyCostTextBox = New System.Windows.Forms.TextBox()
        Me.AveragePointsPerHourTextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.PointEstimateMaskedTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.PointEstimateLabel = New System.Windows.Forms.Label()
        Me.DisableAllButton = New System.Windows.Forms.Button()
        Me.EnableAllButton = New System.Windows.Forms.Button()
        Me.TechDebtDisabledCheckbox = New System.Windows.Forms.CheckBox()
        Me.TechDebtSettingsLabel = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TechDebtListBox = New System.Windows.Forms.ListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.Beta9TextBox = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.RegistrationCodeValid = New System.Windows.Forms.Label()
        Me.SaveRegistrationCodeButton = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PleaseRegisterLabel = New System.Windows.Forms.TextBox()
        Me.RegistrationTextBox = New System.Windows.Forms.TextBox()
        Me.RegistrationLabel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Thresholds.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SQLServers.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TechDebt.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(587, 468)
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
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.Thresholds)
        Me.TabControl1.Controls.Add(Me.SQLServers)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TechDebt)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(1, 15)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(793, 449)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.tbServerRefresh)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.tbDatabaseRefresh)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.tbConnectionsRefresh)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(785, 420)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Refresh"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'tbServerRefresh
        '
        Me.tbServerRefresh.Location = New System.Drawing.Point(401, 37)
        Me.tbServerRefresh.Margin = New System.Windows.Forms.Padding(4)
        Me.tbServerRefresh.Name = "tbServerRefresh"
        Me.tbServerRefresh.Size = New System.Drawing.Size(132, 22)
        Me.tbServerRefresh.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 41)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(285, 17)
        Me.Label7.TabIndex = 32
        Me.Label7.Text = "Server Overview Refresh Interval (Seconds)"
        '
        'tbDatabaseRefresh
        '
        Me.tbDatabaseRefresh.Location = New System.Drawing.Point(401, 74)
        Me.tbDatabaseRefresh.Margin = New System.Windows.Forms.Padding(4)
        Me.tbDatabaseRefresh.Name = "tbDatabaseRefresh"
        Me.tbDatabaseRefresh.Size = New System.Drawing.Size(132, 22)
        Me.tbDatabaseRefresh.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 79)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(304, 17)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Database Overview Refresh Interval (Seconds)"
        '
        'tbConnectionsRefresh
        '
        Me.tbConnectionsRefresh.Location = New System.Drawing.Point(401, 111)
        Me.tbConnectionsRefresh.Margin = New System.Windows.Forms.Padding(4)
        Me.tbConnectionsRefresh.Name = "tbConnectionsRefresh"
        Me.tbConnectionsRefresh.Size = New System.Drawing.Size(132, 22)
        Me.tbConnectionsRefresh.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(24, 113)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(306, 17)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "Connections Report Refresh Interval (Seconds)"
        '
        'Thresholds
        '
        Me.Thresholds.Controls.Add(Me.GroupBox3)
        Me.Thresholds.Controls.Add(Me.GroupBox2)
        Me.Thresholds.Controls.Add(Me.MinRowsClusteredIndexes)
        Me.Thresholds.Controls.Add(Me.Label3)
        Me.Thresholds.Controls.Add(Me.MinPageCountTextBox)
        Me.Thresholds.Controls.Add(Me.Label2)
        Me.Thresholds.Location = New System.Drawing.Point(4, 25)
        Me.Thresholds.Margin = New System.Windows.Forms.Padding(4)
        Me.Thresholds.Name = "Thresholds"
        Me.Thresholds.Padding = New System.Windows.Forms.Padding(4)
        Me.Thresholds.Size = New System.Drawing.Size(785, 420)
        Me.Thresholds.TabIndex = 1
        Me.Thresholds.Text = "Thresholds"
        Me.Thresholds.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.tbBackupShowRed)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.tbBackupShowGreen)
        Me.GroupBox3.Location = New System.Drawing.Point(20, 259)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(546, 112)
        Me.GroupBox3.TabIndex = 31
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Backup Report"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(7, 81)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(264, 17)
        Me.Label20.TabIndex = 40
        Me.Label20.Text = "Red days should be greater than Green."
        '
        'tbBackupShowRed
        '
        Me.tbBackupShowRed.Location = New System.Drawing.Point(226, 53)
        Me.tbBackupShowRed.Margin = New System.Windows.Forms.Padding(4)
        Me.tbBackupShowRed.Name = "tbBackupShowRed"
        Me.tbBackupShowRed.Size = New System.Drawing.Size(132, 22)
        Me.tbBackupShowRed.TabIndex = 39
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(7, 53)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(184, 17)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Show Red (more than days)"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(7, 25)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(191, 17)
        Me.Label19.TabIndex = 37
        Me.Label19.Text = "Show Green (less than days)"
        '
        'tbBackupShowGreen
        '
        Me.tbBackupShowGreen.Location = New System.Drawing.Point(226, 20)
        Me.tbBackupShowGreen.Margin = New System.Windows.Forms.Padding(4)
        Me.tbBackupShowGreen.Name = "tbBackupShowGreen"
        Me.tbBackupShowGreen.Size = New System.Drawing.Size(132, 22)
        Me.tbBackupShowGreen.TabIndex = 36
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.tbCheckDBShowRed)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.tbCheckDBShowYellow)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.tbCheckDBShowGreen)
        Me.GroupBox2.Location = New System.Drawing.Point(20, 87)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(546, 165)
        Me.GroupBox2.TabIndex = 30
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "CheckDB Report"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 117)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(499, 17)
        Me.Label17.TabIndex = 36
        Me.Label17.Text = "Red days should be greater than Yellow, which should be greater than Green."
        '
        'tbCheckDBShowRed
        '
        Me.tbCheckDBShowRed.Location = New System.Drawing.Point(226, 83)
        Me.tbCheckDBShowRed.Margin = New System.Windows.Forms.Padding(4)
        Me.tbCheckDBShowRed.Name = "tbCheckDBShowRed"
        Me.tbCheckDBShowRed.Size = New System.Drawing.Size(132, 22)
        Me.tbCheckDBShowRed.TabIndex = 35
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(7, 83)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(184, 17)
        Me.Label16.TabIndex = 34
        Me.Label16.Text = "Show Red (more than days)"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(7, 55)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(198, 17)
        Me.Label15.TabIndex = 33
        Me.Label15.Text = "Show Yellow (more than days)"
        '
        'tbCheckDBShowYellow
        '
        Me.tbCheckDBShowYellow.Location = New System.Drawing.Point(226, 53)
        Me.tbCheckDBShowYellow.Margin = New System.Windows.Forms.Padding(4)
        Me.tbCheckDBShowYellow.Name = "tbCheckDBShowYellow"
        Me.tbCheckDBShowYellow.Size = New System.Drawing.Size(132, 22)
        Me.tbCheckDBShowYellow.TabIndex = 32
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(7, 27)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(191, 17)
        Me.Label14.TabIndex = 31
        Me.Label14.Text = "Show Green (less than days)"
        '
        'tbCheckDBShowGreen
        '
        Me.tbCheckDBShowGreen.Location = New System.Drawing.Point(226, 22)
        Me.tbCheckDBShowGreen.Margin = New System.Windows.Forms.Padding(4)
        Me.tbCheckDBShowGreen.Name = "tbCheckDBShowGreen"
        Me.tbCheckDBShowGreen.Size = New System.Drawing.Size(132, 22)
        Me.tbCheckDBShowGreen.TabIndex = 30
        '
        'MinRowsClusteredIndexes
        '
        Me.MinRowsClusteredIndexes.Location = New System.Drawing.Point(401, 54)
        Me.MinRowsClusteredIndexes.Margin = New System.Windows.Forms.Padding(4)
        Me.MinRowsClusteredIndexes.Name = "MinRowsClusteredIndexes"
        Me.MinRowsClusteredIndexes.Size = New System.Drawing.Size(132, 22)
        Me.MinRowsClusteredIndexes.TabIndex = 29
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 59)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(300, 17)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Big Clustered Indexes Report : Minimum Rows:"
        '
        'MinPageCountTextBox
        '
        Me.MinPageCountTextBox.Location = New System.Drawing.Point(401, 17)
        Me.MinPageCountTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.MinPageCountTextBox.Name = "MinPageCountTextBox"
        Me.MinPageCountTextBox.Size = New System.Drawing.Size(132, 22)
        Me.MinPageCountTextBox.TabIndex = 27
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 21)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(332, 17)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Index Fragmentation Report : Minimum Page Count:"
        '
        'SQLServers
        '
        Me.SQLServers.Controls.Add(Me.btnRemoveSQLServer)
        Me.SQLServers.Controls.Add(Me.Label5)
        Me.SQLServers.Controls.Add(Me.lbSQLServers)
        Me.SQLServers.Location = New System.Drawing.Point(4, 25)
        Me.SQLServers.Margin = New System.Windows.Forms.Padding(4)
        Me.SQLServers.Name = "SQLServers"
        Me.SQLServers.Size = New System.Drawing.Size(785, 420)
        Me.SQLServers.TabIndex = 2
        Me.SQLServers.Text = "SQL Servers"
        Me.SQLServers.UseVisualStyleBackColor = True
        '
        'btnRemoveSQLServer
        '
        Me.btnRemoveSQLServer.Location = New System.Drawing.Point(336, 38)
        Me.btnRemoveSQLServer.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRemoveSQLServer.Name = "btnRemoveSQLServer"
        Me.btnRemoveSQLServer.Size = New System.Drawing.Size(100, 28)
        Me.btnRemoveSQLServer.TabIndex = 2
        Me.btnRemoveSQLServer.Text = "Remove"
        Me.btnRemoveSQLServer.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 15)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(544, 17)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Database Health Reports is configured to connect to the following servers at start" & _
    " up:"
        '
        'lbSQLServers
        '
        Me.lbSQLServers.FormattingEnabled = True
        Me.lbSQLServers.ItemHeight = 16
        Me.lbSQLServers.Location = New System.Drawing.Point(13, 38)
        Me.lbSQLServers.Margin = New System.Windows.Forms.Padding(4)
        Me.lbSQLServers.Name = "lbSQLServers"
        Me.lbSQLServers.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lbSQLServers.Size = New System.Drawing.Size(268, 212)
        Me.lbSQLServers.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnRemoveHistoricMonitor)
        Me.TabPage2.Controls.Add(Me.lblHistoricMonitoring)
        Me.TabPage2.Controls.Add(Me.lbHistoricDBs)
        Me.TabPage2.Controls.Add(Me.lblHistoricNote)
        Me.TabPage2.Controls.Add(Me.lblHistoricNotEnabled)
        Me.TabPage2.Controls.Add(Me.tbHistoricRetentionTime)
        Me.TabPage2.Controls.Add(Me.lblHistoricRetentionTime)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(785, 420)
        Me.TabPage2.TabIndex = 3
        Me.TabPage2.Text = "Historic"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnRemoveHistoricMonitor
        '
        Me.btnRemoveHistoricMonitor.Location = New System.Drawing.Point(464, 92)
        Me.btnRemoveHistoricMonitor.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRemoveHistoricMonitor.Name = "btnRemoveHistoricMonitor"
        Me.btnRemoveHistoricMonitor.Size = New System.Drawing.Size(192, 28)
        Me.btnRemoveHistoricMonitor.TabIndex = 40
        Me.btnRemoveHistoricMonitor.Text = "Remove"
        Me.btnRemoveHistoricMonitor.UseVisualStyleBackColor = True
        '
        'lblHistoricMonitoring
        '
        Me.lblHistoricMonitoring.AutoSize = True
        Me.lblHistoricMonitoring.Location = New System.Drawing.Point(25, 73)
        Me.lblHistoricMonitoring.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHistoricMonitoring.Name = "lblHistoricMonitoring"
        Me.lblHistoricMonitoring.Size = New System.Drawing.Size(377, 17)
        Me.lblHistoricMonitoring.TabIndex = 39
        Me.lblHistoricMonitoring.Text = "Use Historic Monitoring to monitor the following databases:"
        '
        'lbHistoricDBs
        '
        Me.lbHistoricDBs.FormattingEnabled = True
        Me.lbHistoricDBs.ItemHeight = 16
        Me.lbHistoricDBs.Location = New System.Drawing.Point(25, 92)
        Me.lbHistoricDBs.Margin = New System.Windows.Forms.Padding(4)
        Me.lbHistoricDBs.Name = "lbHistoricDBs"
        Me.lbHistoricDBs.Size = New System.Drawing.Size(429, 164)
        Me.lbHistoricDBs.TabIndex = 38
        '
        'lblHistoricNote
        '
        Me.lblHistoricNote.AutoSize = True
        Me.lblHistoricNote.Location = New System.Drawing.Point(16, 39)
        Me.lblHistoricNote.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHistoricNote.Name = "lblHistoricNote"
        Me.lblHistoricNote.Size = New System.Drawing.Size(650, 17)
        Me.lblHistoricNote.TabIndex = 37
        Me.lblHistoricNote.Text = "Historic Settings are purged on a regular schedule. Changes may take 30 to 60 min" & _
    "utes to take effect."
        '
        'lblHistoricNotEnabled
        '
        Me.lblHistoricNotEnabled.AutoSize = True
        Me.lblHistoricNotEnabled.Location = New System.Drawing.Point(25, 16)
        Me.lblHistoricNotEnabled.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHistoricNotEnabled.Name = "lblHistoricNotEnabled"
        Me.lblHistoricNotEnabled.Size = New System.Drawing.Size(610, 17)
        Me.lblHistoricNotEnabled.TabIndex = 36
        Me.lblHistoricNotEnabled.Text = "Historic Reporting Is Currently Not Enabled. Please configure from the database o" & _
    "verview page."
        '
        'tbHistoricRetentionTime
        '
        Me.tbHistoricRetentionTime.Location = New System.Drawing.Point(227, 12)
        Me.tbHistoricRetentionTime.Margin = New System.Windows.Forms.Padding(4)
        Me.tbHistoricRetentionTime.Name = "tbHistoricRetentionTime"
        Me.tbHistoricRetentionTime.Size = New System.Drawing.Size(132, 22)
        Me.tbHistoricRetentionTime.TabIndex = 35
        '
        'lblHistoricRetentionTime
        '
        Me.lblHistoricRetentionTime.AutoSize = True
        Me.lblHistoricRetentionTime.Location = New System.Drawing.Point(25, 16)
        Me.lblHistoricRetentionTime.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHistoricRetentionTime.Name = "lblHistoricRetentionTime"
        Me.lblHistoricRetentionTime.Size = New System.Drawing.Size(201, 17)
        Me.lblHistoricRetentionTime.TabIndex = 34
        Me.lblHistoricRetentionTime.Text = "Historic RetentionTime (Days):"
        '
        'TechDebt
        '
        Me.TechDebt.Controls.Add(Me.Label12)
        Me.TechDebt.Controls.Add(Me.Label11)
        Me.TechDebt.Controls.Add(Me.AverageHourlyCostTextBox)
        Me.TechDebt.Controls.Add(Me.AveragePointsPerHourTextBox)
        Me.TechDebt.Controls.Add(Me.Label10)
        Me.TechDebt.Controls.Add(Me.Label9)
        Me.TechDebt.Controls.Add(Me.PointEstimateMaskedTextBox)
        Me.TechDebt.Controls.Add(Me.PointEstimateLabel)
        Me.TechDebt.Controls.Add(Me.DisableAllButton)
        Me.TechDebt.Controls.Add(Me.EnableAllButton)
        Me.TechDebt.Controls.Add(Me.TechDebtDisabledCheckbox)
        Me.TechDebt.Controls.Add(Me.TechDebtSettingsLabel)
        Me.TechDebt.Controls.Add(Me.Label8)
        Me.TechDebt.Controls.Add(Me.TechDebtListBox)
        Me.TechDebt.Controls.Add(Me.GroupBox1)
        Me.TechDebt.Location = New System.Drawing.Point(4, 25)
        Me.TechDebt.Margin = New System.Windows.Forms.Padding(4)
        Me.TechDebt.Name = "TechDebt"
        Me.TechDebt.Size = New System.Drawing.Size(785, 420)
        Me.TechDebt.TabIndex = 4
        Me.TechDebt.Text = "Tech Debt"
        Me.TechDebt.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(427, 380)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(233, 17)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = " decimals and no currency symbols."
        '
        'Label11
        '
        Me.Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(431, 364)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(165, 17)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "Enter whole numbers, no"
        '
        'AverageHourlyCostTextBox
        '
        Me.AverageHourlyCostTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AverageHourlyCostTextBox.Location = New System.Drawing.Point(287, 384)
        Me.AverageHourlyCostTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.AverageHourlyCostTextBox.Name = "AverageHourlyCostTextBox"
        Me.AverageHourlyCostTextBox.Size = New System.Drawing.Size(132, 22)
        Me.AverageHourlyCostTextBox.TabIndex = 12
        '
        'AveragePointsPerHourTextBox
        '
        Me.AveragePointsPerHourTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AveragePointsPerHourTextBox.Location = New System.Drawing.Point(287, 353)
        Me.AveragePointsPerHourTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.AveragePointsPerHourTextBox.Name = "AveragePointsPerHourTextBox"
        Me.AveragePointsPerHourTextBox.Size = New System.Drawing.Size(132, 22)
        Me.AveragePointsPerHourTextBox.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(23, 388)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(266, 17)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Average hourly cost for those fixing debt:"
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(92, 358)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(198, 17)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "Average points per hour fixed:"
        '
        'PointEstimateMaskedTextBox
        '
        Me.PointEstimateMaskedTextBox.Location = New System.Drawing.Point(561, 63)
        Me.PointEstimateMaskedTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.PointEstimateMaskedTextBox.Mask = "00000"
        Me.PointEstimateMaskedTextBox.Name = "PointEstimateMaskedTextBox"
        Me.PointEstimateMaskedTextBox.Size = New System.Drawing.Size(56, 22)
        Me.PointEstimateMaskedTextBox.TabIndex = 8
        Me.PointEstimateMaskedTextBox.ValidatingType = GetType(Integer)
        '
        'PointEstimateLabel
        '
        Me.PointEstimateLabel.AutoSize = True
        Me.PointEstimateLabel.Location = New System.Drawing.Point(451, 65)
        Me.PointEstimateLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PointEstimateLabel.Name = "PointEstimateLabel"
        Me.PointEstimateLabel.Size = New System.Drawing.Size(102, 17)
        Me.PointEstimateLabel.TabIndex = 6
        Me.PointEstimateLabel.Text = "Point Estimate:"
        '
        'DisableAllButton
        '
        Me.DisableAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DisableAllButton.Location = New System.Drawing.Point(225, 308)
        Me.DisableAllButton.Margin = New System.Windows.Forms.Padding(4)
        Me.DisableAllButton.Name = "DisableAllButton"
        Me.DisableAllButton.Size = New System.Drawing.Size(100, 28)
        Me.DisableAllButton.TabIndex = 5
        Me.DisableAllButton.Text = "Disable All"
        Me.DisableAllButton.UseVisualStyleBackColor = True
        '
        'EnableAllButton
        '
        Me.EnableAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EnableAllButton.Location = New System.Drawing.Point(117, 308)
        Me.EnableAllButton.Margin = New System.Windows.Forms.Padding(4)
        Me.EnableAllButton.Name = "EnableAllButton"
        Me.EnableAllButton.Size = New System.Drawing.Size(100, 28)
        Me.EnableAllButton.TabIndex = 4
        Me.EnableAllButton.Text = "Enable All"
        Me.EnableAllButton.UseVisualStyleBackColor = True
        '
        'TechDebtDisabledCheckbox
        '
        Me.TechDebtDisabledCheckbox.AutoSize = True
        Me.TechDebtDisabledCheckbox.Location = New System.Drawing.Point(456, 36)
        Me.TechDebtDisabledCheckbox.Margin = New System.Windows.Forms.Padding(4)
        Me.TechDebtDisabledCheckbox.Name = "TechDebtDisabledCheckbox"
        Me.TechDebtDisabledCheckbox.Size = New System.Drawing.Size(120, 21)
        Me.TechDebtDisabledCheckbox.TabIndex = 3
        Me.TechDebtDisabledCheckbox.Text = "Disable Check"
        Me.TechDebtDisabledCheckbox.UseVisualStyleBackColor = True
        '
        'TechDebtSettingsLabel
        '
        Me.TechDebtSettingsLabel.AutoSize = True
        Me.TechDebtSettingsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TechDebtSettingsLabel.Location = New System.Drawing.Point(165, 7)
        Me.TechDebtSettingsLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TechDebtSettingsLabel.Name = "TechDebtSettingsLabel"
        Me.TechDebtSettingsLabel.Size = New System.Drawing.Size(105, 20)
        Me.TechDebtSettingsLabel.TabIndex = 2
        Me.TechDebtSettingsLabel.Text = "settings for"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 11)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(132, 17)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Tehnical Debt Type"
        '
        'TechDebtListBox
        '
        Me.TechDebtListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TechDebtListBox.FormattingEnabled = True
        Me.TechDebtListBox.ItemHeight = 16
        Me.TechDebtListBox.Location = New System.Drawing.Point(13, 31)
        Me.TechDebtListBox.Margin = New System.Windows.Forms.Padding(4)
        Me.TechDebtListBox.Name = "TechDebtListBox"
        Me.TechDebtListBox.Size = New System.Drawing.Size(428, 276)
        Me.TechDebtListBox.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 340)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(769, 74)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Cost Variables:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.LinkLabel2)
        Me.TabPage3.Controls.Add(Me.Beta9TextBox)
        Me.TabPage3.Controls.Add(Me.PictureBox2)
        Me.TabPage3.Controls.Add(Me.RegistrationCodeValid)
        Me.TabPage3.Controls.Add(Me.SaveRegistrationCodeButton)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.PleaseRegisterLabel)
        Me.TabPage3.Controls.Add(Me.RegistrationTextBox)
        Me.TabPage3.Controls.Add(Me.RegistrationLabel)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Size = New System.Drawing.Size(785, 420)
        Me.TabPage3.TabIndex = 5
        Me.TabPage3.Text = "Product Registration"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(19, 262)
        Me.LinkLabel2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(692, 17)
        Me.LinkLabel2.TabIndex = 43
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Sign up for my SQL newsletter to get a free registration code. http://author-site" & _
    ".example/consulting/newsletter/"
        '
        'Beta9TextBox
        '
        Me.Beta9TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Beta9TextBox.Location = New System.Drawing.Point(13, 121)
        Me.Beta9TextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.Beta9TextBox.Multiline = True
        Me.Beta9TextBox.Name = "Beta9TextBox"
        Me.Beta9TextBox.Size = New System.Drawing.Size(764, 35)
        Me.Beta9TextBox.TabIndex = 42
        Me.Beta9TextBox.Text = " "
        Me.Beta9TextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.Crowdfunding
        Me.PictureBox2.Location = New System.Drawing.Point(13, 315)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(757, 95)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 41
        Me.PictureBox2.TabStop = False
        '
        'RegistrationCodeValid
        '
        Me.RegistrationCodeValid.AutoSize = True
        Me.RegistrationCodeValid.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RegistrationCodeValid.Location = New System.Drawing.Point(184, 198)
        Me.RegistrationCodeValid.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RegistrationCodeValid.Name = "RegistrationCodeValid"
        Me.RegistrationCodeValid.Size = New System.Drawing.Size(322, 31)
        Me.RegistrationCodeValid.TabIndex = 40
        Me.RegistrationCodeValid.Text = "Registration Code Valid"
        '
        'SaveRegistrationCodeButton
        '
        Me.SaveRegistrationCodeButton.Location = New System.Drawing.Point(524, 161)
        Me.SaveRegistrationCodeButton.Margin = New System.Windows.Forms.Padding(4)
        Me.SaveRegistrationCodeButton.Name = "SaveRegistrationCodeButton"
        Me.SaveRegistrationCodeButton.Size = New System.Drawing.Size(112, 28)
        Me.SaveRegistrationCodeButton.TabIndex = 38
        Me.SaveRegistrationCodeButton.Text = "Save Code"
        Me.SaveRegistrationCodeButton.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(64, 44)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(612, 31)
        Me.Label13.TabIndex = 37
        Me.Label13.Text = "Database Health Monitor Product Registration"
        '
        'PleaseRegisterLabel
        '
        Me.PleaseRegisterLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PleaseRegisterLabel.Location = New System.Drawing.Point(8, 85)
        Me.PleaseRegisterLabel.Margin = New System.Windows.Forms.Padding(4)
        Me.PleaseRegisterLabel.Multiline = True
        Me.PleaseRegisterLabel.Name = "PleaseRegisterLabel"
        Me.PleaseRegisterLabel.Size = New System.Drawing.Size(773, 35)
        Me.PleaseRegisterLabel.TabIndex = 36
        Me.PleaseRegisterLabel.Text = "Please register for my newsletter to get a free Product Registration Code."
        Me.PleaseRegisterLabel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'RegistrationTextBox
        '
        Me.RegistrationTextBox.AcceptsReturn = True
        Me.RegistrationTextBox.Location = New System.Drawing.Point(345, 165)
        Me.RegistrationTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.RegistrationTextBox.Name = "RegistrationTextBox"
        Me.RegistrationTextBox.Size = New System.Drawing.Size(169, 22)
        Me.RegistrationTextBox.TabIndex = 33
        '
        'RegistrationLabel
        '
        Me.RegistrationLabel.AutoSize = True
        Me.RegistrationLabel.Location = New System.Drawing.Point(159, 169)
        Me.RegistrationLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RegistrationLabel.Name = "RegistrationLabel"
        Me.RegistrationLabel.Size = New System.Drawing.Size(178, 17)
        Me.RegistrationLabel.TabIndex = 34
        Me.RegistrationLabel.Text = "Product Registration Code:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 468)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 17)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "More Information, visit:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(16, 486)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(364, 17)
        Me.LinkLabel1.TabIndex = 24
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://docs.product-site.example/Settings-Dialog"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(761, 1)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(35, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 26
        Me.PictureBox1.TabStop = False
        '
        'SettingsDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(797, 518)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings Dialog"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Thresholds.ResumeLayout(False)
        Me.Thresholds.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.SQLServers.ResumeLayout(False)
        Me.SQLServers.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TechDebt.ResumeLayout(False)
        Me.TechDebt.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Thresholds As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MinPageCountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MinRowsClusteredIndexes As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SQLServers As System.Windows.Forms.TabPage
    Friend WithEvents lbSQLServers As System.Windows.Forms.ListBox
    Friend WithEvents btnRemoveSQLServer As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbConnectionsRefresh As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbDatabaseRefresh As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbServerRefresh As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents tbHistoricRetentionTime As System.Windows.Forms.TextBox
    Friend WithEvents lblHistoricRetentionTime As System.Windows.Forms.Label
    Friend WithEvents lblHistoricNotEnabled As System.Windows.Forms.Label
    Friend WithEvents lblHistoricNote As System.Windows.Forms.Label
    Friend WithEvents btnRemoveHistoricMonitor As System.Windows.Forms.Button
    Friend WithEvents lblHistoricMonitoring As System.Windows.Forms.Label
    Friend WithEvents lbHistoricDBs As System.Windows.Forms.ListBox
    Friend WithEvents TechDebt As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TechDebtListBox As System.Windows.Forms.ListBox
    Friend WithEvents TechDebtSettingsLabel As System.Windows.Forms.Label
    Friend WithEvents TechDebtDisabledCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents DisableAllButton As System.Windows.Forms.Button
    Friend WithEvents EnableAllButton As System.Windows.Forms.Button
    Friend WithEvents PointEstimateMaskedTextBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents PointEstimateLabel As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents AverageHourlyCostTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AveragePointsPerHourTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents RegistrationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RegistrationLabel As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents PleaseRegisterLabel As System.Windows.Forms.TextBox
    Friend WithEvents SaveRegistrationCodeButton As System.Windows.Forms.Button
    Friend WithEvents RegistrationCodeValid As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Beta9TextBox As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents tbCheckDBShowGreen As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents tbCheckDBShowYellow As System.Windows.Forms.TextBox
    Friend WithEvents tbCheckDBShowRed As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents tbBackupShowRed As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents tbBackupShowGreen As System.Windows.Forms.TextBox

End Class
