/*
 * Polls one SQL Server instance from three BackgroundWorkers and shows the results on this form:
 * missing-index suggestions, blocking chains, and connection count with CPU load. Each worker runs
 * on its own thread. It opens an unpooled connection to master, runs its query up to ten times
 * with a countdown between runs, then reconnects. Results go back only through ReportProgress, so
 * the handlers that touch the dictionaries and controls all run on the UI thread. Those handlers
 * fill suggestedIndexes, blockingQueries and blockingQueriesCount, which the list boxes, details
 * box and HTML reports read. ConnectDatabase must set connectString1 before StartMonitoring starts
 * the workers, because every worker builds its connection string from it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using System.Threading;
using System.Xml;
using DatabaseHealthComponents;
using AboutBox1 = DatabaseHealth2.AboutBox1;

namespace PerformanceViewer
{
    public partial class PerformanceViewer : Form
    {
        /// <summary>
        /// Connection string from the connect dialog; each worker appends the database, application
        /// name and pooling settings to it.
        /// </summary>
        private string connectString1 = "";
        private string serverName1 = "";
        private string userName = "";
        private string password1 = "";
        private bool monitoringOn = false;
        /// <summary>
        /// Auth type as returned by the connect dialog; the value 1 is the only one that causes a
        /// user name to be loaded and saved.
        /// </summary>
        private int authType = 0;
        /// <summary>
        /// Upper bound on how many missing-index rows the list box and the report show, counted
        /// after sorting by cost.
        /// </summary>
        private int topIndexesToShow = 20;
        /// <summary>
        /// Previous raw connection count; -1 means no sample yet, so the label shows no number.
        /// </summary>
        private int lastConnectionCount = -1;
        private int lastCPULoad = 0;
        /// <summary>
        /// Instance name passed in at construction; ConnectDatabase uses it once and then blanks
        /// it, so a later reconnect falls back to the saved server.
        /// </summary>
        private string connectToParam = ""; 

        /// <summary>
        /// Maps a CREATE INDEX statement to the summed cost increase seen for it, stored as a
        /// decimal string.
        /// </summary>
        private Dictionary<string, string> suggestedIndexes = new Dictionary<string, string>();
        /// <summary>
        /// Maps timestamp plus head spid to the whole XML result that contained that chain head;
        /// several keys can share one document.
        /// </summary>
        private Dictionary<string, XmlDocument> blockingQueries = new Dictionary<string, XmlDocument>();
        /// <summary>
        /// Maps the query text of a head blocker to the running total of sessions it has blocked
        /// across all polls.
        /// </summary>
        private Dictionary<string, Int64> blockingQueriesCount = new Dictionary<string, Int64>();

		public PerformanceViewer(string connectionParam)
		{
            connectToParam = connectionParam;
			InitializeComponent();
		}

	
		/// <summary>
		/// Connects first so connectString1 is set before StartMonitoring launches the workers.
		/// </summary>
		private void Form1_Load(object sender, EventArgs e)
		{
            ConnectDatabase();

            this.dbhLineChart1.BackColor = System.Drawing.Color.Linen;
            // The designer only sets these flags for the other two workers; without progress
            // reporting enabled here, ReportProgress in MissingIndexesBackgroundWorker_DoWork_1
            // would throw.
            this.MissingIndexesBackgroundWorker.WorkerReportsProgress = true;
            this.MissingIndexesBackgroundWorker.WorkerSupportsCancellation = true;

            this.ResizeControls();

			this.StartMonitoring();
		}

        /// <summary>
        /// Prefills the connect dialog from saved settings or the constructor argument, shows it,
        /// and on OK copies the chosen connection details into fields and saves the server, auth
        /// type, history and, for auth type 1, the user name. The password is kept only in
        /// password1.
        /// </summary>
        private void ConnectDatabase()
        {
            DatabaseHealth2.MyXmlSettingsFile mysettings = new DatabaseHealth2.MyXmlSettingsFile();
            this.serverName1 = mysettings.GetValue( "PerformanceViewerLastConnectedDatabase", "");
            this.authType = mysettings.GetValueAsInt("PerformanceViewerLastConnectedAuthType");

            DatabaseHealthComponents.ConnectToSqlServer mySQLServer = new DatabaseHealthComponents.ConnectToSqlServer();
     
            mySQLServer.LoadHistoryList(mysettings);

            // A non-empty constructor argument takes precedence over the last saved server.
            if (connectToParam.Length > 0)
            {
                mySQLServer.SetInstanceName(connectToParam);
                connectToParam = "";
            }
            else
            {
                mySQLServer.SetInstanceName(this.serverName1);
            }
			       
            mySQLServer.SetAuthType(this.authType);
            if (this.authType == 1)
            {
                this.userName = mysettings.GetValue("PerformanceViewerLastConnectedUserName", "");
                mySQLServer.SetUserName(this.userName);
            }
			
            // Modal dialog; nothing below runs until the user closes it.
            DialogResult dlgResult = mySQLServer.ShowDialog();
            if ( dlgResult != DialogResult.OK)
            {
                // Queues the close so it runs after the current handler returns instead of closing
                // the form in the middle of Load or a menu click.
                this.BeginInvoke((MethodInvoker)this.Close);
                return;
            }
            this.connectString1 = mySQLServer.GetConnectString();
            this.serverName1 = mySQLServer.GetServerName();
            this.authType = mySQLServer.GetAuthType();  
            this.userName = mySQLServer.GetUserName();
            this.password1 = mySQLServer.GetPassword();

            mysettings.SetValue("PerformanceViewerLastConnectedDatabase", this.serverName1);
            mysettings.SetValue("PerformanceViewerLastConnectedAuthType", this.authType.ToString());
            // Adds the chosen server to the dialog's history before the history is written back to
            // settings.
            mySQLServer.previousServers.Add(this.serverName1);
            mySQLServer.SaveHistoryList(mysettings);
            if (this.authType == 1)
            {
                mysettings.SetValue("PerformanceViewerLastConnectedUserName", this.userName);
            }                
           
            this.Text = "Performance Viewer - " + this.serverName1;
            mysettings.Save();
        }

		/// <summary>
		/// Lays the form out as three equal columns under the chart: missing indexes, blocking
		/// queries, and the report panel with the debug box over it. The details box spans the
		/// first two columns along the bottom third.
		/// </summary>
		private void ResizeControls()
		{
            int buffer = 5;
            int w = this.ClientRectangle.Width;
            int h = this.ClientRectangle.Height;
            // Column width after four gaps of buffer; for a 1605-pixel client width, (1605 - 20) /
            // 3 gives 528.
            int lbw = (w - (buffer * 4))/3;

            this.detailsTextBox.Height = h / 3;
            this.detailsTextBox.Top  = h - this.detailsTextBox.Height - buffer;
            this.detailsTextBox.Left = buffer;
            // Spans the first two columns; with w 1605 and lbw 528 the width is 1605 - 15 - 528 =
            // 1062.
            this.detailsTextBox.Width = (w - (buffer*3)) - lbw;

            this.MissingIndexesListBox.Width =  lbw;
            this.MissingIndexesListBox.Left = buffer;
            // Fills the space between the list box's fixed top and the details box, less two gaps;
            // for h 819 the details box is 273 high, so the list box is 819 - Top - 273 - 10.
            this.MissingIndexesListBox.Height = h - this.MissingIndexesListBox.Top - this.detailsTextBox.Height - (buffer * 2);

            this.missingIndexesLabel.Left = buffer;
            
            this.blockingQueriesListBox.Top = this.MissingIndexesListBox.Top;
            this.blockingQueriesListBox.Width = lbw;
            this.blockingQueriesListBox.Left = lbw + (buffer * 2);
            this.blockingQueriesListBox.Height = this.MissingIndexesListBox.Height;
            this.blockingQueriesLabel.Left = lbw + (buffer * 2);

            this.panel1.Top = this.MissingIndexesListBox.Top;
            // Right-aligns the third column; with w 1605 and lbw 528 its left edge is 1600 - 528 =
            // 1072.
            this.panel1.Left = (w  - buffer) - lbw;
            this.panel1.Width = lbw;
            this.panel1.Height = h - this.MissingIndexesListBox.Top - buffer;

            this.DebugTextBox.Top = this.MissingIndexesListBox.Top;
            this.DebugTextBox.Left = (w - buffer) - lbw;
            this.DebugTextBox.Width = lbw;
            this.DebugTextBox.Height = h - this.MissingIndexesListBox.Top - buffer;

            // The chart keeps its designer left edge and stretches to 10 pixels short of the right
            // side.
            this.dbhLineChart1.Width = w - this.dbhLineChart1.Left - 10;
		}

		/// <summary>
		/// Resets the display and all three dictionaries, then starts any worker that is not
		/// already running.
		/// </summary>
		private void StartMonitoring()
		{
			this.Text = "Performance Viewer - " + this.serverName1;
			this.button1.Text = "Stop Monitoring";
			this.missingIndexesLabel.Text = "Missing Indexes";
			this.monitoringOn = true;

			this.MissingIndexesListBox.Items.Clear();
			this.blockingQueriesListBox.Items.Clear();
            this.webBrowser1.DocumentText = "Click reports menu options to show the Report.";
            this.detailsTextBox.Text = "Details will show when you click on a blocking query or index.";

            // New instances instead of Clear, so data from an earlier connection is gone before
            // the workers report again.
            this.suggestedIndexes = new Dictionary<string, string>();
			this.blockingQueries = new Dictionary<string, XmlDocument>();
			this.blockingQueriesCount = new Dictionary<string, long>();

			// RunWorkerAsync throws if the worker is still busy, so a worker that has not yet
			// finished is left running.
			if (!this.MissingIndexesBackgroundWorker.IsBusy)
			{
				this.MissingIndexesBackgroundWorker.RunWorkerAsync();
			}

			if (!this.BlockingQueriesBackgroundWorker.IsBusy)
			{
				this.BlockingQueriesBackgroundWorker.RunWorkerAsync();
			}

			if (!this.ConnectionsBackgroundWorker.IsBusy)
			{
				this.ConnectionsBackgroundWorker.RunWorkerAsync();
			}
			// Drops the points of the previous session so the chart starts empty.
			this.dbhLineChart1.clearPoints();
		}

		/// <summary>
		/// Requests cancellation only; each worker notices it at its next check, which is at most
		/// about a second away during the countdown sleeps.
		/// </summary>
		private void StopMonitoring()
		{
			this.monitoringOn = false;
			this.button1.Text = "Start Monitoring";
			this.missingIndexesLabel.Text = "Missing Indexes";

			// blockingQueriesCount is left here; StartMonitoring replaces it with a new instance.
			this.suggestedIndexes.Clear();
			this.blockingQueries.Clear();
            this.detailsTextBox.Clear();
            this.webBrowser1.Navigate("about:blank");

			if (this.MissingIndexesBackgroundWorker.WorkerSupportsCancellation )
			{
				this.MissingIndexesBackgroundWorker.CancelAsync();
			}

			if (this.BlockingQueriesBackgroundWorker.WorkerSupportsCancellation)
			{
				this.BlockingQueriesBackgroundWorker.CancelAsync();
			}

			if (this.ConnectionsBackgroundWorker.WorkerSupportsCancellation)
			{
				this.ConnectionsBackgroundWorker.CancelAsync();
			}
		}

		/// <summary>
		/// The same button toggles monitoring; monitoringOn decides which way.
		/// </summary>
		private void button1_Click(object sender, EventArgs e)
		{
			if (this.monitoringOn)
			{
				this.StopMonitoring();
			}
			else
			{
				this.StartMonitoring();
			}
		}


		/// <summary>
		/// Background loop that reads SQL Server's missing-index statistics for all databases but
		/// tempdb and reports, for each suggestion, how much its estimated total cost rose since it
		/// was first seen. A hash per suggestion identifies it across polls.
		/// </summary>
		private void MissingIndexesBackgroundWorker_DoWork_1(object sender, DoWorkEventArgs e)
		{
			BackgroundWorker worker = sender as BackgroundWorker;

			// Outer loop: one connection for up to ten polls, then a new connection.
			while (!worker.CancellationPending)
			{
				// Pooling=false makes each round open a new physical connection.
				using (SqlConnection dbConnection =
					new SqlConnection(this.connectString1 +
						";database=master;App=Database Health Monitor;Pooling=false;")) 
				{
					// If Open fails, a status message is reported and the query below throws into
					// its catch, which ends this round.
					try
					{
						dbConnection.Open();
					}
					catch
					{
						worker.ReportProgress(0, "Status   MissingIndexes..._DoWork catch.... connection.open failed");
					}

					// Last cost seen per suggestion hash; it lives for one connection round only.
					Dictionary<string, String> tempSuggested = new Dictionary<string, string>();

					// Each pass runs the query once, then waits about 31 seconds.
					for (int i = 1; i <= 10; i++)
					{
						if (worker.CancellationPending)
						{
							e.Cancel  = true;
							break;
						}

						try
						{

						// TheHash is an MD5 over database, table, the three column lists and index
						// handle, cast to varchar, so the same suggestion maps to the same key on
						// every poll. TotalCost multiplies average cost, average impact and seeks
						// plus scans.
						SqlCommand dbCommand = new SqlCommand(@"
SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED
SELECT 
	cast(hashbytes('MD5', db_name(d.database_id) 
					+ replace(d.[statement], '[' + db_name(db_id()) + '].', '') 
					+ isnull(equality_columns, '') 
					+ isnull(inequality_columns, '')
					+ isnull(included_columns, '') 
					+ cast(d.index_handle as varchar(100))) AS varchar(100)) AS [TheHash]
 ,db_name(d.database_id) as DatabaseName
 ,ROUND(s.avg_total_user_cost * s.avg_user_impact * (s.user_seeks + s.user_scans),0) AS [TotalCost]
 ,replace(d.[statement], '[' + db_name(d.database_id) + '].', '') AS [TableName]
 ,isnull(equality_columns, '') as equality
 ,isnull(inequality_columns, '') as inequality
 ,isnull(included_columns, '') as included
 ,d.index_handle, replace(replace(replace(replace(replace(d.[statement], '[' + db_name(d.database_id) + '].', ''), '[dbo]', ''), '.', ''), ']', ''), '[', '') AS [TableNameClean]
FROM sys.dm_db_missing_index_groups g
INNER JOIN sys.dm_db_missing_index_group_stats s ON s.group_handle = g.index_group_handle
INNER JOIN sys.dm_db_missing_index_details d ON d.index_handle = g.index_handle
WHERE lower(db_name(d.database_id)) NOT IN ('tempdb');
", dbConnection);

							SqlDataReader dbReader = dbCommand.ExecuteReader();


							if (dbReader.HasRows)
							{
								while (dbReader.Read())
								{
									string theHash = dbReader["TheHash"].ToString();
									string oldCost = "";
									string TotalCost = dbReader["TotalCost"].ToString();

									// The first sighting only records the cost; a statement is
									// reported only after the cost has changed on a later poll.
									if (tempSuggested.TryGetValue(theHash, out oldCost))
									{
										if (oldCost != TotalCost)
										{
                                          
                                            // Builds the index name from the cleaned table name
                                            // and columns; for [dbo].[Orders] with equality
                                            // [CustomerId], [Status] and included [Total], the
                                            // name is [nc_Orders_CustomerId_Status+Total].
                                            string indexName = "[nc_"+dbReader["TableNameClean"].ToString();
                                            string equality = dbReader["equality"].ToString();
                                            string inequality = dbReader["inequality"].ToString();
                                            string included = dbReader["included"].ToString();

                                            string COLUMNS = "";
                                            string INCLUDE = "";
                                            if (equality.Length > 0 ) 
                                            {
                                               
                                                COLUMNS = COLUMNS + "    " + equality;
                                                indexName = indexName + "_"+equality.Replace("[","").Replace("]","").Replace(" ","").Replace(",","_");
                                            }

                                            if (inequality.Length > 0 )
                                            {
                                                if (COLUMNS.Length > 0 )
                                                {
                                                    // Equality and inequality column lists are joined
                                                    // into one key list, each on its own indented line.
                                                    COLUMNS = COLUMNS + ",\r\n    "; 
                                                }
                                                COLUMNS = COLUMNS + inequality;
                                                indexName = indexName + "_" + inequality.Replace("[", "").Replace("]", "").Replace(" ", "").Replace(",", "_");
                                            }


											if (included.Length > 0)
											{
                                                // Included columns are joined with plus signs in the
                                                // name and go into a separate INCLUDE clause.
                                                indexName = indexName + "+" + included.Replace("[", "").Replace("]", "").Replace(" ", "").Replace(",", "+");
												INCLUDE = "\r\nINCLUDE (" + included + ")\r\n";
											}
                                            indexName = indexName + "]";
                                            // Wraps the key columns in parentheses on their own
                                            // lines for the CREATE statement.
                                            COLUMNS = "(\r\n" + COLUMNS + "\r\n)";

        									string statement = "";
											statement =
												"CREATE NONCLUSTERED INDEX " + indexName + 
												" ON [" +
												dbReader["DatabaseName"].ToString() +
												"]." +
												dbReader["TableName"].ToString() + "\r\n" + 
												COLUMNS + INCLUDE +
                                                " WITH (STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99);\r\n\r\n";

											// The cost increase travels as the progress value. If
											// the cost was 100 on the first poll and 130 now, 30
											// is reported with the statement, and the UI adds 30
											// to that statement's total.
											worker.ReportProgress((int)(Int64.Parse(TotalCost) - Int64.Parse(oldCost)), statement);
											tempSuggested[theHash] = TotalCost;
										}
									}
									else
									{
										// The first time a hash is seen in this round, its cost
										// becomes the baseline for later comparisons.
										tempSuggested.Add(theHash, TotalCost);
									}
								}
							}
							dbReader.Close();

							Thread.Sleep(100);
							
							// Tells the UI thread to rebuild the list from suggestedIndexes after
							// this poll's deltas have been added.
							worker.ReportProgress(0, "ReloadListbox");

							// Counts from 30 to 0 with one-second sleeps and checks for
							// cancellation after each sleep; the label only gets values 4 through
							// 0.
							for (int countdown = 30; countdown >= 0; countdown--)
							{
								if (countdown < 5)
								{
									// only update each second near the end, so every group of 10 queries does not show a countdown
									worker.ReportProgress(countdown, "Countdown");
								}
								Thread.Sleep(1000);
                                
                                if (worker.CancellationPending)
                                {
                                    e.Cancel = true; 
                                    break;
                                }
							}
						}
						catch
						{
							worker.ReportProgress(0, "Status   MissingIndexes..._DoWork catch.... 2");
							// Setting i past 10 ends the for loop, so the outer loop opens a new
							// connection.
							i = 100;
						}


					}
				}
			}
		}


        /// <summary>
        /// Runs on the UI thread. It handles three kinds of message by their string: countdown
        /// label updates, list rebuilds, and any other string, which is treated as an index
        /// statement with its cost delta.
        /// </summary>
        private void MissingIndexesBackgroundWorker_ProgressChanged_1(object sender, ProgressChangedEventArgs e)
		{
			string sResult = e.UserState.ToString();
            string oldValue = "";

			// The countdown value arrives as the progress number; 0 restores the plain label.
			if (sResult == "Countdown")
			{
				if (e.ProgressPercentage == 0)
				{
					this.missingIndexesLabel.Text = "Missing Indexes";
				}
				else
				{
					this.missingIndexesLabel.Text = "Missing Indexes ... update in " + e.ProgressPercentage.ToString();
				}

                this.missingIndexesLabel.Refresh();
			}
			else if (sResult == "ReloadListbox")
			{
                try
                {
                    // Copies to a list so it can be sorted by cost, highest first, without
                    // changing the dictionary.
                    List<KeyValuePair<string, string>> myList = this.suggestedIndexes.ToList();
                    myList.Sort((pair1, pair2) => Int32.Parse(pair2.Value).CompareTo(Int32.Parse(pair1.Value)));
                    if (myList.Count > 0)
                    {
                        MissingIndexesListBox.Items.Clear();
                        for (int i = 0; i < myList.Count; i++)
                        {
                            int TotalCost = Int32.Parse(myList[i].Value);
                            // Only the top topIndexesToShow entries with positive cost are listed;
                            // status strings added with cost 0 are filtered out here.
                            if ((i < this.topIndexesToShow) && (TotalCost > 0))
                            {
                                MissingIndexesListBox.Items.Add("-- cost " + TotalCost.ToString() + "   \r\n" + myList[i].Key);
                            }
                        }

                        MissingIndexesListBox.Refresh();
                    }
                    else
                    {
                        // With no entries the placeholder is added without clearing, so it can
                        // appear more than once on repeated reloads.
                        MissingIndexesListBox.Items.Add("No missing indexes yet, when found they will be displayed here."); 
                    }
               }
                catch (Exception ex)
                {
                    this.Text = "Error caught in MissingIndexesBackgroundWorker_ProgressChanged_1";
                    this.detailsTextBox.Text = ex.Message;
                    this.debugLog("Error caught in MissingIndexesBackgroundWorker_ProgressChanged_1");
                    this.debugLog(ex.Message);
                }

        	}
			else
			{
				// Adds the delta to any stored total, so one statement accumulates every cost
				// increase reported for it.
				string TotalCost = e.ProgressPercentage.ToString();
                
                if  (this.suggestedIndexes.TryGetValue(sResult, out oldValue)) 
				{
                    this.suggestedIndexes[sResult] = (Int32.Parse(this.suggestedIndexes[sResult]) + Int32.Parse(TotalCost)).ToString();
				}
				else
				{
					this.suggestedIndexes.Add(sResult, TotalCost);
				}
			}
		}

		/// <summary>
		/// Reports only unhandled errors from the worker; cancellation ends quietly.
		/// </summary>
		private void MissingIndexesBackgroundWorker_RunWorkerCompleted_1(object sender, RunWorkerCompletedEventArgs e)
		{
			if (e.Error != null)
			{
				this.debugLog("Error: " + e.Error.Message);
			}
		}

		/// <summary>
		/// Copies the chosen list entry into the details box, skipping the update when the text
		/// already matches.
		/// </summary>
		private void MissingIndexesListBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				if (this.MissingIndexesListBox.SelectedIndex >= 0)
				{
                    string temp = this.MissingIndexesListBox.SelectedItem.ToString();
                    if (this.detailsTextBox.Text != temp)
                    {
                        this.detailsTextBox.Text = temp;
                        this.detailsTextBox.Refresh();
                    }
				}
			}
			catch (Exception ex)
			{
				this.Text = "Error caught in MissingIndexesListBox_SelectedIndexChanged";
				this.detailsTextBox.Text = ex.Message;
				this.detailsTextBox.Refresh(); 
				this.debugLog(ex.Message);
			}
		}


		/// <summary>
		/// Background loop that polls for blocking chains every 11 seconds and reports each
		/// non-empty XML result string to the UI thread.
		/// </summary>
		private void BlockingQueriesBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			BackgroundWorker worker = sender as BackgroundWorker;

			while (!worker.CancellationPending)
			{
    			using (SqlConnection dbConnection =
					new SqlConnection	(this.connectString1 + ";database=master;App=Database Health Monitor;Pooling=false;")) 
				{
				// Checked again inside the using block so a cancel requested before the connection
				// opens skips the round.
				if (worker.CancellationPending)
				{
					e.Cancel = true;
					break;
				}

				try
				{
					dbConnection.Open();
				}
				catch
				{
					worker.ReportProgress(0, "Status   Blocking..._DoWork catch.... connection.open failed");
				}	

				
				for (int i = 1; i <= 10; i++)
				{
					if (worker.CancellationPending)
					{
						e.Cancel = true;
						break;
					}
					try
					{

						// On servers whose first four version characters parse to 10 or more (for
						// example 10.5 but not 9.00), the batch snapshots sysprocesses and takes
						// as head blockers the sessions that block others but are not blocked
						// themselves. It grows each chain up to ten levels, with paths such as
						// 52->61->70, and sets NumBlocked to the row count per head. A lone row is
						// discarded, and the rows are returned as one string of Blocking elements
						// ordered by NumBlocked, then path.
						SqlCommand dbCommand = new SqlCommand(@"
                         

 SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED
DECLARE @versionCheck AS FLOAT;
SELECT @versionCheck=CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);
IF @versionCheck >= 10 -- if newer than SQL Server 2005
BEGIN
    SELECT * 
        INTO #runningQueries
        FROM master..sysprocesses;
                            
                            
	SELECT q1.blocked as spid
	INTO #topBlocks
		FROM #runningQueries q1 WITH (NOLOCK)
		WHERE q1.blocked != 0 
		AND q1.blocked not in (SELECT spid FROM #runningQueries q2 WITH (NOLOCK) WHERE q2.blocked != 0)

	;with topBlockCount as
	(
		SELECT b.spid, cast(0 as SMALLINT) as blocked, 
					cast(b.spid as varchar(1000)) as treePath, 0 as level,
					sp1.sql_handle, b.spid as topBlock, sp1.dbid, rtrim(sp1.loginame) as loginame,  sp1.last_batch
				FROM #topBlocks b
				INNER JOIN #runningQueries sp1 WITH (NOLOCK) on sp1.spid = b.spid 
		)
		SELECT DISTINCT  
					tb.spid,
					tb.blocked,
					tb.treePath as blockingChain,
					tb.level,
					tb.topBlock,
					0 as NumBlocked, 
					st.text as theQuery,
					db_name(tb.dbid) as databaseName,
					getdate() as BlockTimestamp,
					tb.last_batch,
					tb.loginame,
					tb.treePath
					--tb.*
				INTO #tempAfterCTE
				FROM topBlockCount tb
				CROSS APPLY sys.dm_exec_sql_text(tb.sql_handle) AS st;

		DECLARE @loop INTEGER = 10;
		WHILE @loop > 0
		BEGIN
			SET @loop = @loop - 1;
			;with topBlockCount as
			(
						SELECT sp.spid, rb.spid as blocked, 
								cast(rb.treePath + '->' + cast(sp.spid as varchar(1000)) as VARCHAR(1000)) as treePath, 
								level + 1 as level, sp.sql_handle, topBlock, sp.dbid, rtrim(sp.loginame) as loginame, sp.last_batch
							FROM #runningQueries sp WITH (NOLOCK) 
							INNER JOIN #tempAfterCTE as rb ON rb.spid = sp.blocked
						--LEFT JOIN #topBlocks tb on tb.spid = sp.spid
							WHERE sp.spid NOT IN (SELECT spid from #tempAfterCTE)
			)
			INSERT INTO #tempAfterCTE
			SELECT DISTINCT  
							tb.spid,
							tb.blocked,
							tb.treePath as blockingChain,
							tb.level,
							tb.topBlock,
							0 as NumBlocked, 
							st.text as theQuery,
							db_name(tb.dbid) as databaseName,
							getdate() as BlockTimestamp,
							tb.last_batch,
							tb.loginame,
							tb.treePath
						FROM topBlockCount tb
						CROSS APPLY sys.dm_exec_sql_text(tb.sql_handle) AS st;
		END
   
		;WITH blockCountCTE AS
		(
			SELECT *, count(1) over(partition by topBlock) as NewBlockCount
			FROM #tempAfterCTE
		)
		UPDATE blockCountCTE 
		SET NumBlocked = NewBlockCount;


		IF (SELECT COUNT(*) FROM #tempAfterCTE) = 1
		BEGIN
			-- truncate since a block of one query means nothing
			TRUNCATE TABLE #tempAfterCTE;
		END


			
	SELECT(
    SELECT *
	FROM #tempAfterCTE
	ORDER BY NumBlocked DESC, treePath
	FOR XML PATH ('Blocking')
	) as Blocking;

	DROP TABLE #topBlocks;
	DROP TABLE #tempAfterCTE;
	DROP TABLE #runningQueries; 
END
ELSE
BEGIN
	SELECT(
    SELECT 0 as spid, 0 as blocked, 'This report requires SQL 2008 or newer' as blockingChain, 0 as level, '' as topBlock, 
            0 as NumBlocked, '' as theQuery, '' as databaseName, getdate() as BlockTimestamp
	FOR XML PATH
	) as Blocking;
END
", dbConnection);

						SqlDataReader dbReader = dbCommand.ExecuteReader();

						if (dbReader.HasRows)
						{
							while (dbReader.Read())
							{
								string result = "";
								result = dbReader["Blocking"].ToString();

								// An empty string means no blocking was found, so nothing is
								// reported.
								if (result.Length > 0)
								{
									worker.ReportProgress(0,result);
								}
							}
						}
						dbReader.Close();

						
						Thread.Sleep(100);
						
						worker.ReportProgress(0, "ReloadListbox");

						// Counts from 10 to 0 with one-second sleeps; only 2, 1 and 0 are shown on
						// the label.
						for (int countdown = 10; countdown >= 0; countdown--)
						{
							if (countdown < 3)
							{
								// only update each second near the end, so every group of 10 queries does not show a countdown
								worker.ReportProgress(countdown, "Countdown");
							}
							Thread.Sleep(1000);
							if (worker.CancellationPending)
							{
								e.Cancel = true;
								break;
							}
						}
					}
					catch
					{
						worker.ReportProgress(0, "Status   Blocking..._DoWork catch.... 2");
						// Ends this connection's polls so the outer loop reconnects.
						i = 100;
					}
				}

				}
			}
		}

		private void PlaySound()
		{
		}

		/// <summary>
		/// Prepends a timestamped line so the newest entry is on top. Once the text passes 8000
		/// characters it is cut to the first 6000, which drops the oldest lines.
		/// </summary>
		private void debugLog(string message)
		{
			this.DebugTextBox.Text = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss") + " " + message + "\r\n" + this.DebugTextBox.Text;
			if(this.DebugTextBox.Text.Length > 8000)
			{
				this.DebugTextBox.Text = this.DebugTextBox.Text.Substring(0, 6000);
			}
		}


		/// <summary>
		/// UI-thread handler for the blocking worker. Countdown and reload messages update the
		/// label and list; any other string is parsed as Blocking elements, its head blockers are
		/// counted by query text, and the document is stored.
		/// </summary>
		private void BlockingQueriesBackgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			string sResult = e.UserState.ToString();

			if (sResult == "Countdown")
			{
				try
				{
					if (e.ProgressPercentage == 0)
					{

						// Sets and repaints the label only when it differs, which avoids a repaint
						// every second at 0.
						if (this.blockingQueriesLabel.Text != "Blocking Queries")
						{
							this.blockingQueriesLabel.Text = "Blocking Queries";
							this.blockingQueriesLabel.Refresh();
						}
					}
					else
					{
						this.blockingQueriesLabel.Text = "Blocking Queries... update in " + e.ProgressPercentage.ToString();
						this.blockingQueriesLabel.Refresh();
					}
				}
				catch (Exception ex)
				{
					this.Text = "Error caught in BlockingQueriesBackgroundWorker_ProgressChanged  Countdown";
					this.detailsTextBox.Text = ex.Message;
				}
			}
			else if (sResult == "ReloadListbox")
			{
				try
				{
					// Sorted by total blocked sessions, highest first; at most 30 entries with a
					// positive count are shown.
					List<KeyValuePair<string, Int64>> myList = this.blockingQueriesCount.ToList();

					if (myList.Count > 0)
					{
						myList.Sort((pair1, pair2) => pair2.Value.CompareTo(pair1.Value));

						this.blockingQueriesListBox.Items.Clear();
						for (int i = 0; i < myList.Count; i++)
						{
							Int64 count = myList[i].Value;
							if (i < 30 && count > 0)
							{
								this.blockingQueriesListBox.Items.Add("-- blockAmount " + count.ToString() + "   \r\n" + myList[i].Key);
							}
						}

						this.blockingQueriesListBox.Refresh();
					}
					else
					{
						this.blockingQueriesListBox.Items.Clear();
						this.blockingQueriesListBox.Items.Add("No blocking queries yet, when found they will be displayed here.");
					}
				}
				catch (Exception ex)
				{
					this.Text = "Error caught in BlockingQueriesBackgroundWorker_ProgressChanged  Reload Listbox";
					this.detailsTextBox.Text = ex.Message;
				}
			}
			else
			{
				XmlDocument doc = new XmlDocument();
				try
				{
					if (sResult.Length > 0)
					{
						String theResult = sResult;

						PlaySound();
						// The worker's string is a sequence of sibling Blocking elements with no
						// root, so it is wrapped to make a loadable document.
						theResult =
							"<blockers>"
							+ theResult
							+ "</blockers>";

						doc.LoadXml(theResult);

						XmlNode root = doc.FirstChild;

						if (root.HasChildNodes)
						{
							for (int i = 0; i < root.ChildNodes.Count; i++)
							{
								// Records how far parsing got so the title-bar error message shows
								// which element was missing.
								string position = " Step 0";
								try
								{
									XmlElement eChild = (XmlElement)root.ChildNodes[i];
									string topBlock = eChild["topBlock"].InnerText;
									position = " Step 1";
									string spid = eChild["spid"].InnerText;
									position = " Step 2";
									string NumBlocked = eChild["NumBlocked"].InnerText;
									string BlockTimestamp = eChild["BlockTimestamp"].InnerText;
									position = " Step 3";

									// Only the chain head, where spid equals topBlock, is counted;
									// its NumBlocked already covers the whole chain.
									if (spid == topBlock)
									{
										string theQuery = eChild["theQuery"].InnerText;
										position = " Step 4";

										Int64 theCount = 0;

										// The same query text from different polls adds to one
										// total; for example, 3 blocked now plus 5 earlier gives
										// 8.
										if (this.blockingQueriesCount.TryGetValue(theQuery, out theCount))
										{
											try
											{
												this.blockingQueriesCount[theQuery] = theCount + Int64.Parse(NumBlocked);
											}
											catch (Exception ex)
											{
												this.Text = "Error caught with this.blockingQueriesCount[query] ";
												this.debugLog("Error caught with this.blockingQueriesCount[query] ");
												this.debugLog(ex.Message);
											}
										}
										else
										{
											try
											{
												this.blockingQueriesCount.Add(theQuery, Int64.Parse(NumBlocked));
											}
											catch (Exception ex)
											{
												this.Text = "Error caught with this.blockingQueriesCount.Add";
												this.debugLog("Error caught with this.blockingQueriesCount.Add");
												this.debugLog(ex.Message);
											}
										}

										try
										{
											// Timestamp plus spid keys one head per poll; if Add
											// meets a duplicate key it throws, and the catch logs
											// it.
											string sKey = BlockTimestamp + spid.ToString();
											this.blockingQueries.Add(sKey, doc);
										}
										catch (Exception ex)
										{
											this.Text = "Error caught with this.blockingQueries.Add";
											this.debugLog("Error caught with this.blockingQueries.Add");
											this.debugLog(ex.Message);
										}
									}

								}
								catch (Exception ex)
								{
									this.Text = "Error caught in BlockingQueriesBackgroundWorker_ProgressChanged " + position + " inside for (int i = 0; i < root.ChildNodes.Count; i++)";
									this.detailsTextBox.Text = ex.Message;
								}
							}
						}
					}
				}
				catch (Exception ex)
				{
					this.Text = "Error caught in BlockingQueriesBackgroundWorker_ProgressChanged else";
					this.detailsTextBox.Text = ex.Message;
				}
			}
		}

		/// <summary>
		/// Shows only errors thrown out of the worker; it replaces, rather than prepends to, the
		/// debug text.
		/// </summary>
		private void BlockingQueriesBackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			if (e.Error != null)
			{
				this.DebugTextBox.Text = "Error: " + e.Error.Message;
			}
		}

		private void PerformanceViewer_Resize(object sender, EventArgs e)
		{
			this.ResizeControls();
		}
        
		/// <summary>
		/// Appends up to 25 chain rows from one stored result to the details box: a summary line
		/// per row, then a section that repeats each line followed by its query text.
		/// </summary>
		private void DisplayBlockList(XmlNode root)
		{
			try
			{
				if (root.HasChildNodes)
				{
					string more = "";
					int listCount = root.ChildNodes.Count;
					int limit = 25;

					if (listCount > limit)
					{
						listCount = limit;
					}

					for (int i = 0; i < listCount; i++)
					{
						XmlElement eChild = (XmlElement)root.ChildNodes[i];
						string topBlock = eChild["topBlock"].InnerText;
						string spid = eChild["spid"].InnerText;
						string NumBlocked = eChild["NumBlocked"].InnerText;
						string BlockTimestamp = eChild["BlockTimestamp"].InnerText;
						string blockingChain = eChild["blockingChain"].InnerText;
						string databaseName = eChild["databaseName"].InnerText;
						string theQuery = eChild["theQuery"].InnerText;
						string theLogin = eChild["loginame"].InnerText;

						// Removes the CREATE keyword before TRIGGER and PROCEDURE, then caps each
						// query at 4000 characters.
						theQuery = this.stripCreates(theQuery);
						if (theQuery.Length > 4000)
						{
							theQuery = theQuery.Substring(0, 4000);
						}

						this.detailsTextBox.Text = this.detailsTextBox.Text + "\r\n" + blockingChain + "  in database " + databaseName + " by user " + theLogin;
						more = more + "\r\n" + blockingChain + "  in database " + databaseName + " by user " + theLogin + "\r\n" + theQuery;

						if (i == limit)
						{
							this.detailsTextBox.Text = this.detailsTextBox.Text + "\r\nList truncated at " + i.ToString() + " of " + NumBlocked.ToString() + ".";
							more = more + "\r\nList truncated at " + i.ToString() + " of " + NumBlocked.ToString() + ".";
						}
					}
					this.detailsTextBox.Text = this.detailsTextBox.Text + "\r\nBlocked Query Details:\r\n" + more;
					this.detailsTextBox.Refresh();

				}
			}
			catch (Exception ex)
			{
				this.Text = "Error caught in DisplayBlockList";
				this.detailsTextBox.Text = ex.Message;
				this.detailsTextBox.Refresh();
			}
		}

		/// <summary>
		/// Shows the selected entry, then searches every stored result for a chain head with the
		/// same query text and, on the first match, appends that result's key and its chain
		/// details.
		/// </summary>
		private void blockingQueriesListBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				if (this.blockingQueriesListBox.SelectedIndex >= 0)
				{
					string theQuery = this.blockingQueriesListBox.SelectedItem.ToString();
					this.detailsTextBox.Text = theQuery;
					this.detailsTextBox.Refresh();

					// List entries are a header line, then the query; the text after the first
					// newline is the query used for matching.
					if (theQuery.IndexOf("\n") > -1)
					{
						theQuery = theQuery.Substring(theQuery.IndexOf("\n") + 1);

						foreach (KeyValuePair<string, XmlDocument> item in this.blockingQueries)
						{
							XmlNode root = item.Value.FirstChild;
							if (root.HasChildNodes)
							{
								for (int i = 0; i < root.ChildNodes.Count; i++)
								{
									XmlElement eChild = (XmlElement)root.ChildNodes[i];
									string topBlock = eChild["topBlock"].InnerText;
									string spid = eChild["spid"].InnerText;
									string NumBlocked = eChild["NumBlocked"].InnerText;
									string BlockTimestamp = eChild["BlockTimestamp"].InnerText;

									// Only chain heads are compared, because the list is keyed by
									// the head's query.
									if (spid == topBlock)
									{
										string theQueryCompare = eChild["theQuery"].InnerText;
										if (theQuery == theQueryCompare)
										{
											this.detailsTextBox.Text = this.detailsTextBox.Text + "\r\n-----" + item.Key + "-----------\r\n";
											DisplayBlockList(root);
											// Returning here skips the lines below, which would
											// otherwise replace the details text with the
											// placeholder.
											return;
										}
									}
								}
							}
						}
					}

					this.detailsTextBox.Refresh();
				}

				this.MissingIndexesListBox.Refresh();
				this.blockingQueriesListBox.Refresh();
                this.detailsTextBox.Text = "Details will show when you click on a Blocking Query or index.";
			}
			catch (Exception ex)
			{
				this.Text = "Error caught in blockingQueriesListBox_SelectedIndexChanged";
				this.detailsTextBox.Text = ex.Message;
				this.detailsTextBox.Refresh();
			}
		}

		/// <summary>
		/// Blanks the browser and writes a placeholder if a document exists, then sets the report
		/// HTML as the new content.
		/// </summary>
		private void DisplayHtml(string html)
		{
			this.webBrowser1.Navigate("about:blank");
			if (this.webBrowser1.Document != null)
			{
				this.webBrowser1.Document.Write("Click on the reports options in the menu bar.");
			}
			this.webBrowser1.DocumentText = html;
		}

		/// <summary>
		/// Stops the workers, shows the connect dialog again, and restarts monitoring with the new
		/// connection details.
		/// </summary>
		private void connectToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.StopMonitoring();
			ConnectDatabase();
			this.StartMonitoring();
		}

		/// <summary>
		/// Turns CREATE TRIGGER and CREATE PROCEDURE into TRIGGER and PROCEDURE in displayed query
		/// text.
		/// </summary>
		private string stripCreates(string strQuery)
		{
			strQuery = strQuery.Replace("CREATE TRIGGER", "TRIGGER");
			strQuery = strQuery.Replace("CREATE PROCEDURE", "PROCEDURE");
			return strQuery;
		}

		private void blockingQueryReportToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.DisplayHtml(this.getBlockingQueriesReport());
		}

		/// <summary>
		/// Builds HTML from every stored result, at most 25 rows each, with every value
		/// HTML-encoded. It stops adding results once the report passes 100000 characters.
		/// </summary>
		private string getBlockingQueriesReport()
		{
			string results = "<h1>Blocking Queries</h1>";

			foreach (KeyValuePair<string, XmlDocument> item in this.blockingQueries)
			{
				XmlNode root = item.Value.FirstChild;
				if (root.HasChildNodes)
				{
					int listCount = root.ChildNodes.Count;
					int limit = 25;

					if (listCount > limit)
					{
						listCount = limit;
					}
					for (int i = 0; i < listCount; i++)
					{
						try
						{
							XmlElement eChild = (XmlElement)root.ChildNodes[i];
							string topBlock = eChild["topBlock"].InnerText;
							string spid = eChild["spid"].InnerText;
							string NumBlocked = eChild["NumBlocked"].InnerText;
							string BlockTimestamp = eChild["BlockTimestamp"].InnerText;
							string blockingChain = eChild["blockingChain"].InnerText;
							string databaseName = eChild["databaseName"].InnerText;
							string theQuery = eChild["theQuery"].InnerText;
							string level = eChild["level"].InnerText;
							string loginName = eChild["loginame"].InnerText;
							// Heading level grows with chain depth: level 0 gives h2, level 1
							// gives h3.
							string theH = "<h" + (int.Parse(level) + 2).ToString() + ">";
							theQuery = theQuery.Trim(new Char[] { ' ', '\r', '\n' });
							theQuery = this.stripCreates(theQuery);

							// Only queries of blocked sessions are shortened; the head's full
							// query is kept.
							if (theQuery.Length > 1500 && spid != topBlock)
							{
								theQuery = theQuery.Substring(0, 1500) + " Query truncated at 1500 characters.";
							}
							if (theQuery.Length > 1000 && spid != topBlock)
							{
								theQuery = theQuery.Substring(0, 1000) + " Query truncated at 1000 characters.";
							}

							results = results + "\r\n" + theH + "Block Chain: " + WebUtility.HtmlEncode(blockingChain) + theH.Replace("<", "</");
							results = results + "Database: " + WebUtility.HtmlEncode(databaseName) + "<br>";
							results = results + "Login: " + WebUtility.HtmlEncode(loginName) + "<br>";
							results = results + WebUtility.HtmlEncode(BlockTimestamp) + "<br>";
							results = results + "Sessions blocked: " + WebUtility.HtmlEncode(NumBlocked) + "<br>";
							results = results + "<pre>" + WebUtility.HtmlEncode(theQuery) + "</pre>";
							if (i == limit)
							{
								results = results + "<strong>List truncated at " + i.ToString() + " of " + WebUtility.HtmlEncode(NumBlocked.ToString()) + ".</strong>";
							}
							results = results + "<hr>";

						}
						catch (Exception ex)
						{
							this.detailsTextBox.Text = "Error in getBlockingQueriesReport\r\n" + ex.Message;
							this.detailsTextBox.Refresh();
						}
					}
				}

				// Checked after each stored result, so the report can go past the limit by one
				// result's worth before it stops.
				if (results.Length > 100000)
				{
					results = results + "<strong>Report truncated. Too long to display.</strong>";
					break;
				}
			}

			return results;
		}

		private void missingIndexesReportToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.DisplayHtml(this.getMissingIndexesReport());
		}

		/// <summary>
		/// Lists suggestedIndexes sorted by cost, highest first, with the same top-N and
		/// positive-cost filter as the list box, and each statement in a pre block.
		/// </summary>
		private string getMissingIndexesReport()
		{
			string results = "<h1>Missing Indexes</h1>";

			List<KeyValuePair<string, string>> myList = this.suggestedIndexes.ToList();
			myList.Sort((pair1, pair2) => Int32.Parse(pair2.Value).CompareTo(Int32.Parse(pair1.Value)));

			for (int i = 0; i < myList.Count; i++)
			{
				int TotalCost = Int32.Parse(myList[i].Value);
				if ((i < this.topIndexesToShow) && (TotalCost > 0))
				{
					results = results + "<h2>-- cost " + TotalCost.ToString() + "</h2>";
					string cleanIndex = myList[i].Key;
					// Puts the ON clause on its own line for display.
					cleanIndex = cleanIndex.Replace("] ON [", "] \r\nON [");
					results = results + "<pre>" + WebUtility.HtmlEncode(cleanIndex) + "</pre>";
				}
			}
			return results;
		}

		/// <summary>
		/// Concatenates both report bodies into one page, missing indexes first.
		/// </summary>
		private void fullReportToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.DisplayHtml(this.getMissingIndexesReport() + this.getBlockingQueriesReport());
		}
        
		private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
		{
			using (AboutBox1 box = new AboutBox1())
			{
				box.ShowDialog(this);
			}
		}

		/// <summary>
		/// UI-thread handler for the connections worker. It refreshes the connection label at
		/// countdown 0, updates the CPU label when the load changes, and plots each connection
		/// sample on the chart.
		/// </summary>
		private void ConnectionsBackgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			string sResult = e.UserState.ToString();

			if (sResult == "Countdown")
			{
				string connectionLabel = "";
				// Until the first sample arrives, lastConnectionCount is -1 and the label shows no
				// number.
				if (this.lastConnectionCount > -1)
				{
					connectionLabel = this.lastConnectionCount.ToString() + " ";
				}
				if (e.ProgressPercentage == 0)
				{
					if (this.ConnectionsLabel.Text != connectionLabel + "Connections")
					{
						this.ConnectionsLabel.Text = connectionLabel + "Connections";
						this.ConnectionsLabel.Refresh();
					}
				}
			}
            else if (sResult == "CPULoad")
            {
                if (this.lastCPULoad != e.ProgressPercentage)
                {
                    this.lastCPULoad = e.ProgressPercentage;
                    this.CpuLabel.Text = "Average CPU over last 60 seconds: " + this.lastCPULoad.ToString() + "%";
                    this.CpuLabel.Refresh();
                }
            }
            else if (sResult == "Connections")
			{
				// Smooths the plot by averaging with the previous raw sample; with a previous 40
				// and a new 50, 45 is plotted. The first sample is plotted as is.
				int theCount = e.ProgressPercentage;
				if(this.lastConnectionCount > 0)
				{
					theCount = (theCount + this.lastConnectionCount)/2;
				}
				// Stores the raw count, not the average, so the next average uses the actual last
				// sample.
				this.lastConnectionCount = e.ProgressPercentage;
                                
                // When the chart is within 5 points of its capacity, capacity grows by 4 until it
                // reaches half the chart width, and is capped at that half; a 1477-pixel chart
                // allows at most 738 points.
                if (this.dbhLineChart1.getCurrentPointCount() > (this.dbhLineChart1.getCurrentAllowedPoint() - 5))
                {
                  if (this.dbhLineChart1.getCurrentAllowedPoint() < this.dbhLineChart1.Width / 2)
                    {
                        this.dbhLineChart1.setMaxAllowedPoints(this.dbhLineChart1.getCurrentAllowedPoint() + 4);
                    } 
                   else if (this.dbhLineChart1.getCurrentAllowedPoint() > this.dbhLineChart1.Width / 2)
                    {
                        this.dbhLineChart1.setMaxAllowedPoints(this.dbhLineChart1.Width / 2);
                    } 
				}

				this.dbhLineChart1.AddPoint(theCount);
			}
		}

		private void ConnectionsBackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			if (e.Error != null)
			{
				this.DebugTextBox.Text = "Error: " + e.Error.Message;
			}
		}

		/// <summary>
		/// Background loop that reads the connection count and CPU load every 3 seconds and reports
		/// both as progress values.
		/// </summary>
		private void ConnectionsBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			BackgroundWorker worker = sender as BackgroundWorker;

			while (!worker.CancellationPending)
			{
				using (SqlConnection dbConnection =
					new SqlConnection(this.connectString1 + ";database=master;App=Database Health Monitor;Pooling=false;"))
				{
                try
                {
                    dbConnection.Open();
                }
                catch
                {
                    worker.ReportProgress(0, "Status   Connections..._DoWork catch.... connection.open failed");
                }

				for (int i = 1; i <= 10; i++)
				{
					if (worker.CancellationPending)
					{
						e.Cancel = true;
						break;
					}
					try
					{
                        // Counts sysprocesses rows with non-zero dbid and spid. CPU load is 100
                        // minus SystemIdle from the newest scheduler-monitor ring buffer record
                        // that contains SystemHealth.
                        SqlCommand dbCommand = new SqlCommand(@"
                       SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;
SELECT (SELECT COUNT(*) as TotalConnections
          FROM sys.sysprocesses
         WHERE dbid > 0
          AND SPID > 0
		) as TotalConnections,
		(SELECT 100 - record.value('(./Record/SchedulerMonitorEvent/SystemHealth/SystemIdle)[1]', 'int') 
			AS [TotalCPU]
			  FROM ( 
					SELECT TOP 1 [timestamp], CONVERT(xml, record) AS [record] 
					FROM sys.dm_os_ring_buffers 
					WHERE ring_buffer_type = N'RING_BUFFER_SCHEDULER_MONITOR' 
					AND record LIKE '%<SystemHealth>%'
					order by timestamp desc) AS x 
		) as CpuLoad;
                        ", dbConnection);

                        SqlDataReader dbReader = dbCommand.ExecuteReader();

                        if (dbReader.HasRows)
                        {
                            if (dbReader.Read())
                            {
                                // Both values travel as the progress number. If either column is
                                // empty, Int32.Parse throws and the catch ends this round.
                                worker.ReportProgress(Int32.Parse(dbReader["TotalConnections"].ToString()), "Connections");
                                worker.ReportProgress(Int32.Parse(dbReader["CpuLoad"].ToString()), "CPULoad");
                            }
                        }
                        dbReader.Close();

                        // Reports every countdown step, 2 to 0, so the label refreshes once per
                        // 3-second cycle.
                        for (int countdown = 2; countdown >= 0; countdown--)
						{
							worker.ReportProgress(countdown, "Countdown");
							Thread.Sleep(1000);
							if (worker.CancellationPending)
							{
								e.Cancel = true;
								break;
							}
						}
					}
					catch
					{
						worker.ReportProgress(0, "Status   Connections..._DoWork catch.... 2");
						// Ends the polls on this connection so the outer loop reconnects.
						i = 100;
					}

				}
				}
			}
		}

		private void soundOnBlockingToolStripMenuItem_Click(object sender, EventArgs e)
		{

		}

        /// <summary>
        /// Disposes the designer component container when the form is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// With CheckOnClick set, Checked has already been toggled when this runs, so it shows or
        /// hides the debug box to match the new state.
        /// </summary>
        private void debugModeOnToolStripMenuItem_Click(object sender, EventArgs e)
        {

            if ( this.debugModeOnToolStripMenuItem.Checked )
            {
                this.DebugTextBox.Visible = true;
                this.debugLog("Debug mode on.");
            }
            else
            {
                this.DebugTextBox.Visible = false;
            }
        }

	}
}
