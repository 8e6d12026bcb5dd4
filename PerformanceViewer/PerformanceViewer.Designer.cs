namespace PerformanceViewer
{
    partial class PerformanceViewer
    {
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PerformanceViewer));
            this.MissingIndexesListBox = new System.Windows.Forms.ListBox();
            this.missingIndexesLabel = new System.Windows.Forms.Label();
            this.button1 = new System.Windows.Forms.Button();
            this.MissingIndexesBackgroundWorker = new System.ComponentModel.BackgroundWorker();
            this.DebugTextBox = new System.Windows.Forms.TextBox();
            this.detailsTextBox = new System.Windows.Forms.TextBox();
            this.blockingQueriesListBox = new System.Windows.Forms.ListBox();
            this.BlockingQueriesBackgroundWorker = new System.ComponentModel.BackgroundWorker();
            this.blockingQueriesLabel = new System.Windows.Forms.Label();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.connectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.reportsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.blockingQueryReportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.missingIndexesReportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.fullReportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.optionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.soundOnBlockingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.debugModeOnToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.panel1 = new System.Windows.Forms.Panel();
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.ConnectionsLabel = new System.Windows.Forms.Label();
            this.ConnectionsBackgroundWorker = new System.ComponentModel.BackgroundWorker();
            this.CpuLabel = new System.Windows.Forms.Label();
            this.dbhLineChart1 = new DatabaseHealthComponents.ChartsAndGraphs.dbhLineChart();
            this.menuStrip1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // MissingIndexesListBox
            // 
            this.MissingIndexesListBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.MissingIndexesListBox.FormattingEnabled = true;
            this.MissingIndexesListBox.HorizontalScrollbar = true;
            this.MissingIndexesListBox.ItemHeight = 16;
            this.MissingIndexesListBox.Location = new System.Drawing.Point(15, 161);
            this.MissingIndexesListBox.Name = "MissingIndexesListBox";
            this.MissingIndexesListBox.Size = new System.Drawing.Size(579, 244);
            this.MissingIndexesListBox.TabIndex = 0;
            this.MissingIndexesListBox.SelectedIndexChanged += new System.EventHandler(this.MissingIndexesListBox_SelectedIndexChanged);
            // 
            // missingIndexesLabel
            // 
            this.missingIndexesLabel.AutoSize = true;
            this.missingIndexesLabel.Location = new System.Drawing.Point(12, 136);
            this.missingIndexesLabel.Name = "missingIndexesLabel";
            this.missingIndexesLabel.Size = new System.Drawing.Size(107, 17);
            this.missingIndexesLabel.TabIndex = 1;
            this.missingIndexesLabel.Text = "Missing Indexes";
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(15, 55);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(95, 78);
            this.button1.TabIndex = 2;
            this.button1.Text = "Start Monitor";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // MissingIndexesBackgroundWorker
            // 
            this.MissingIndexesBackgroundWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.MissingIndexesBackgroundWorker_DoWork_1);
            this.MissingIndexesBackgroundWorker.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.MissingIndexesBackgroundWorker_ProgressChanged_1);
            this.MissingIndexesBackgroundWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.MissingIndexesBackgroundWorker_RunWorkerCompleted_1);
            // 
            // DebugTextBox
            // 
            this.DebugTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DebugTextBox.Location = new System.Drawing.Point(934, 42);
            this.DebugTextBox.Multiline = true;
            this.DebugTextBox.Name = "DebugTextBox";
            this.DebugTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.DebugTextBox.Size = new System.Drawing.Size(255, 120);
            this.DebugTextBox.TabIndex = 3;
            this.DebugTextBox.TabStop = false;
            this.DebugTextBox.Visible = false;
            // 
            // detailsTextBox
            // 
            this.detailsTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.detailsTextBox.Location = new System.Drawing.Point(15, 427);
            this.detailsTextBox.Multiline = true;
            this.detailsTextBox.Name = "detailsTextBox";
            this.detailsTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.detailsTextBox.Size = new System.Drawing.Size(1081, 380);
            this.detailsTextBox.TabIndex = 4;
            // 
            // blockingQueriesListBox
            // 
            this.blockingQueriesListBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.blockingQueriesListBox.FormattingEnabled = true;
            this.blockingQueriesListBox.HorizontalScrollbar = true;
            this.blockingQueriesListBox.ItemHeight = 16;
            this.blockingQueriesListBox.Location = new System.Drawing.Point(624, 161);
            this.blockingQueriesListBox.Name = "blockingQueriesListBox";
            this.blockingQueriesListBox.Size = new System.Drawing.Size(472, 244);
            this.blockingQueriesListBox.TabIndex = 5;
            this.blockingQueriesListBox.SelectedIndexChanged += new System.EventHandler(this.blockingQueriesListBox_SelectedIndexChanged);
            // 
            // BlockingQueriesBackgroundWorker
            // 
            this.BlockingQueriesBackgroundWorker.WorkerReportsProgress = true;
            this.BlockingQueriesBackgroundWorker.WorkerSupportsCancellation = true;
            this.BlockingQueriesBackgroundWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.BlockingQueriesBackgroundWorker_DoWork);
            this.BlockingQueriesBackgroundWorker.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.BlockingQueriesBackgroundWorker_ProgressChanged);
            this.BlockingQueriesBackgroundWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.BlockingQueriesBackgroundWorker_RunWorkerCompleted);
            // 
            // blockingQueriesLabel
            // 
            this.blockingQueriesLabel.AutoSize = true;
            this.blockingQueriesLabel.Location = new System.Drawing.Point(630, 136);
            this.blockingQueriesLabel.Name = "blockingQueriesLabel";
            this.blockingQueriesLabel.Size = new System.Drawing.Size(115, 17);
            this.blockingQueriesLabel.TabIndex = 6;
            this.blockingQueriesLabel.Text = "Blocking Queries";
            // 
            // menuStrip1
            // 
            this.menuStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.connectToolStripMenuItem,
            this.reportsToolStripMenuItem,
            this.optionsToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(1605, 28);
            this.menuStrip1.TabIndex = 7;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // connectToolStripMenuItem
            // 
            this.connectToolStripMenuItem.Name = "connectToolStripMenuItem";
            this.connectToolStripMenuItem.Size = new System.Drawing.Size(75, 24);
            this.connectToolStripMenuItem.Text = "&Connect";
            this.connectToolStripMenuItem.Click += new System.EventHandler(this.connectToolStripMenuItem_Click);
            // 
            // reportsToolStripMenuItem
            // 
            this.reportsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.blockingQueryReportToolStripMenuItem,
            this.missingIndexesReportToolStripMenuItem,
            this.fullReportToolStripMenuItem});
            this.reportsToolStripMenuItem.Name = "reportsToolStripMenuItem";
            this.reportsToolStripMenuItem.Size = new System.Drawing.Size(72, 24);
            this.reportsToolStripMenuItem.Text = "&Reports";
            // 
            // blockingQueryReportToolStripMenuItem
            // 
            this.blockingQueryReportToolStripMenuItem.Name = "blockingQueryReportToolStripMenuItem";
            this.blockingQueryReportToolStripMenuItem.Size = new System.Drawing.Size(237, 26);
            this.blockingQueryReportToolStripMenuItem.Text = "&Blocking Query Report";
            this.blockingQueryReportToolStripMenuItem.Click += new System.EventHandler(this.blockingQueryReportToolStripMenuItem_Click);
            // 
            // missingIndexesReportToolStripMenuItem
            // 
            this.missingIndexesReportToolStripMenuItem.Name = "missingIndexesReportToolStripMenuItem";
            this.missingIndexesReportToolStripMenuItem.Size = new System.Drawing.Size(237, 26);
            this.missingIndexesReportToolStripMenuItem.Text = "Missing Indexes Report";
            this.missingIndexesReportToolStripMenuItem.Click += new System.EventHandler(this.missingIndexesReportToolStripMenuItem_Click);
            // 
            // fullReportToolStripMenuItem
            // 
            this.fullReportToolStripMenuItem.Name = "fullReportToolStripMenuItem";
            this.fullReportToolStripMenuItem.Size = new System.Drawing.Size(237, 26);
            this.fullReportToolStripMenuItem.Text = "Full Report";
            this.fullReportToolStripMenuItem.Click += new System.EventHandler(this.fullReportToolStripMenuItem_Click);
            // 
            // optionsToolStripMenuItem
            // 
            this.optionsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.soundOnBlockingToolStripMenuItem,
            this.debugModeOnToolStripMenuItem});
            this.optionsToolStripMenuItem.Name = "optionsToolStripMenuItem";
            this.optionsToolStripMenuItem.Size = new System.Drawing.Size(73, 24);
            this.optionsToolStripMenuItem.Text = "&Options";
            // 
            // soundOnBlockingToolStripMenuItem
            // 
            this.soundOnBlockingToolStripMenuItem.Checked = true;
            this.soundOnBlockingToolStripMenuItem.CheckOnClick = true;
            this.soundOnBlockingToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.soundOnBlockingToolStripMenuItem.Name = "soundOnBlockingToolStripMenuItem";
            this.soundOnBlockingToolStripMenuItem.Size = new System.Drawing.Size(216, 26);
            this.soundOnBlockingToolStripMenuItem.Text = "&Sound on blocking";
            this.soundOnBlockingToolStripMenuItem.Click += new System.EventHandler(this.soundOnBlockingToolStripMenuItem_Click);
            // 
            // debugModeOnToolStripMenuItem
            // 
            this.debugModeOnToolStripMenuItem.CheckOnClick = true;
            this.debugModeOnToolStripMenuItem.Name = "debugModeOnToolStripMenuItem";
            this.debugModeOnToolStripMenuItem.Size = new System.Drawing.Size(216, 26);
            this.debugModeOnToolStripMenuItem.Text = "&Debug Mode";
            this.debugModeOnToolStripMenuItem.Click += new System.EventHandler(this.debugModeOnToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aboutToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(53, 24);
            this.helpToolStripMenuItem.Text = "&Help";
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(125, 26);
            this.aboutToolStripMenuItem.Text = "&About";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this.webBrowser1);
            this.panel1.Location = new System.Drawing.Point(1102, 97);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(491, 710);
            this.panel1.TabIndex = 8;
            // 
            // webBrowser1
            // 
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.Location = new System.Drawing.Point(0, 0);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(489, 708);
            this.webBrowser1.TabIndex = 0;
            // 
            // ConnectionsLabel
            // 
            this.ConnectionsLabel.AutoSize = true;
            this.ConnectionsLabel.Location = new System.Drawing.Point(119, 35);
            this.ConnectionsLabel.Name = "ConnectionsLabel";
            this.ConnectionsLabel.Size = new System.Drawing.Size(86, 17);
            this.ConnectionsLabel.TabIndex = 10;
            this.ConnectionsLabel.Text = "Connections";
            // 
            // ConnectionsBackgroundWorker
            // 
            this.ConnectionsBackgroundWorker.WorkerReportsProgress = true;
            this.ConnectionsBackgroundWorker.WorkerSupportsCancellation = true;
            this.ConnectionsBackgroundWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.ConnectionsBackgroundWorker_DoWork);
            this.ConnectionsBackgroundWorker.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.ConnectionsBackgroundWorker_ProgressChanged);
            this.ConnectionsBackgroundWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.ConnectionsBackgroundWorker_RunWorkerCompleted);
            // 
            // CpuLabel
            // 
            this.CpuLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.CpuLabel.AutoSize = true;
            this.CpuLabel.Location = new System.Drawing.Point(1273, 35);
            this.CpuLabel.Name = "CpuLabel";
            this.CpuLabel.Size = new System.Drawing.Size(44, 17);
            this.CpuLabel.TabIndex = 11;
            this.CpuLabel.Text = "CPU: ";
            this.CpuLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // dbhLineChart1
            // 
            this.dbhLineChart1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dbhLineChart1.BackColor = System.Drawing.Color.Linen;
            this.dbhLineChart1.Location = new System.Drawing.Point(116, 55);
            this.dbhLineChart1.Name = "dbhLineChart1";
            this.dbhLineChart1.Size = new System.Drawing.Size(1477, 78);
            this.dbhLineChart1.TabIndex = 9;
            // 
            // PerformanceViewer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Cornsilk;
            this.ClientSize = new System.Drawing.Size(1605, 819);
            this.Controls.Add(this.DebugTextBox);
            this.Controls.Add(this.CpuLabel);
            this.Controls.Add(this.ConnectionsLabel);
            this.Controls.Add(this.dbhLineChart1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.blockingQueriesLabel);
            this.Controls.Add(this.blockingQueriesListBox);
            this.Controls.Add(this.detailsTextBox);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.missingIndexesLabel);
            this.Controls.Add(this.MissingIndexesListBox);
            this.Controls.Add(this.menuStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MinimumSize = new System.Drawing.Size(700, 500);
            this.Name = "PerformanceViewer";
            this.Text = "Performance Viewer - created by Jane Doe of Example Software.";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.Resize += new System.EventHandler(this.PerformanceViewer_Resize);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.ListBox MissingIndexesListBox;
        private System.Windows.Forms.Label missingIndexesLabel;
        private System.Windows.Forms.Button button1;
        private System.ComponentModel.BackgroundWorker MissingIndexesBackgroundWorker;
        private System.Windows.Forms.TextBox DebugTextBox;
        private System.Windows.Forms.TextBox detailsTextBox;
        private System.Windows.Forms.ListBox blockingQueriesListBox;
        private System.ComponentModel.BackgroundWorker BlockingQueriesBackgroundWorker;
        private System.Windows.Forms.Label blockingQueriesLabel;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem connectToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem reportsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem blockingQueryReportToolStripMenuItem;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.WebBrowser webBrowser1;
        private System.Windows.Forms.ToolStripMenuItem missingIndexesReportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem fullReportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private DatabaseHealthComponents.ChartsAndGraphs.dbhLineChart dbhLineChart1;
        private System.Windows.Forms.Label ConnectionsLabel;
        private System.ComponentModel.BackgroundWorker ConnectionsBackgroundWorker;
        private System.Windows.Forms.ToolStripMenuItem optionsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem soundOnBlockingToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem debugModeOnToolStripMenuItem;
        private System.Windows.Forms.Label CpuLabel;
    }
}
