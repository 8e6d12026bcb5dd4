' Builds the form's database and server overview panels. Each database step lays out one or more
' horizontal panels on m_currentPanel and increments m_panelOffset, so panels stack in the order
' the steps run. The disk-usage and collation checks query the database over m_sharedConnection.
' They append "message<Tab>link<CrLf>" lines to m_DatabaseOverviewWarnings. Step 9 splits that
' string into rows of a list view, and double-clicking a row opens its link. Once that list
' exists, addDatabaseOverviewWarnings adds rows to it directly. showServerOverviewPanel picks a
' server panel from the tree node's text, resets state and passes later loading to goTimer by step
' name.
Imports System.Data.SqlClient
Imports DatabaseHealthComponents


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the Disk Usage panel from one batch query and adds size warnings to
    ''' m_DatabaseOverviewWarnings. Each stage has its own Try; a failure sends a tagged message to
    ''' DebugMessages and ends the method, leaving whatever was already drawn. sMessage only
    ''' prefixes those messages.
    ''' </summary>
    Private Sub showRealTimeDatabaseOverviewPanel_2()
        If m_currentPanel Is Nothing Then
            Return
        End If

        Dim logSize As Double = 0
        Dim dataSize As Double = 0
        Dim cDriveCount As Integer = 0
        Dim innerPanel As New Panel
        Dim sMessage As String = "start" & vbCrLf
        Dim dbQuery As Query
        Dim reader As SqlDataReader
        Dim tsql As String

        Try
            ' m_panelOffset is the slot given to LayoutHorizontalPanel. Incrementing it right
            ' after layout makes the next panel land in the following slot.
            LayoutHorizontalPanel(m_currentPanel, innerPanel, m_panelOffset, 80)
            m_panelOffset += 1
            addTitleToPanel(innerPanel, "Disk Usage", "DiskUsage", 500)

        Catch ex As Exception
            DebugMessages.Send("Part 1.0" & vbCrLf & sMessage & ex.Message)
            Return
        End Try

        Try
            ' If the shared connection cannot be checked, the panel keeps only its title and no
            ' warnings are added.
            checkSharedConnection()
        Catch ex As Exception
            DebugMessages.Send("Part 1.1" & vbCrLf & sMessage & ex.Message)
            Return
        End Try

        Try

            ' The batch returns one row per file type (ROWS, LOG and so on) plus one VLF_COUNT
            ' row. Sizes come from page counts times 8, so they are in KB. CDrive is a 0/1 flag
            ' set when any file of that row's type is on drive C. VLFs are
            ' counted only for sysadmin members; for anyone else #VLFInfo stays empty and the
            ' count is 0. From version 11.0, DBCC LOGINFO returns an extra leading RecoveryUnitID
            ' column, so it goes through #VLFInfo2 first. @sqlVersion takes the first four
            ' characters of productversion, e.g. "11.0" gives 11.00. COLLATE is stripped below
            ' compatibility level 90.
            tsql = <code><![CDATA[
DECLARE @sqlVersion NUMERIC(4, 2);
SELECT @sqlVersion = LEFT(CAST(SERVERPROPERTY('productversion') AS VARCHAR), 4);

DECLARE @compatLevel as INTEGER;
SET @compatLevel = 0;

SELECT @compatLevel = compatibility_level 
FROM sys.databases 
WHERE database_id = db_id();

CREATE TABLE #VLFInfo 
(   FileID  int,
    FileSize bigint, 
    StartOffset bigint,
    FSeqNo      bigint, 
    [Status]    bigint,
    Parity      bigint, 
    CreateLSN   numeric(38)
);

IF ( IS_SRVROLEMEMBER ('sysadmin') = 1 ) 
BEGIN
	DECLARE @command as NVARCHAR(100);
	SET @command = N'DBCC LOGINFO([' + DB_NAME() + ']) WITH NO_INFOMSGS'

	if @sqlVersion >= 11.0
	BEGIN
		CREATE TABLE #VLFInfo2 
		(RecoveryUnitID int, 
			FileID  int,
			FileSize bigint, 
			StartOffset bigint,
			FSeqNo      bigint, 
			[Status]    bigint,
			Parity      bigint, 
			CreateLSN   numeric(38)
		);
		INSERT INTO #VLFInfo2
		EXEC sp_executesql @command; 
    
		INSERT INTO #VLFInfo
		SELECT FileID,
			 FileSize,
			 StartOffset,
			 FSeqNo, 
			 [Status],   
			 Parity,  
			 CreateLSN  
		FROM #VLFInfo2;
		DROP TABLE #VLFInfo2;
	END
	ELSE
	BEGIN
		INSERT INTO #VLFInfo 
		EXEC sp_executesql @command; 
	END
END
DECLARE @tsql AS NVARCHAR(max);
set @tsql = '
	SELECT CAST( type_desc as varchar(100)) COLLATE DATABASE_DEFAULT  as type_desc, 
		   sum(cast(size as bigint)) * 8 as sizeInK, 
		   sum(cast(FILEPROPERTY(name, ''SpaceUsed'') as bigint)) * 8 usedInK,
		   MAX(CASE WHEN upper(left(physical_name, 1)) = ''C'' THEN 1 ELSE 0 END) as CDrive,
		   0 as VLF
	  FROM sys.database_files
	 GROUP BY type_desc  
	UNION ALL 
	 SELECT ''VLF_COUNT'' COLLATE DATABASE_DEFAULT as type_desc, 
		   0 as sizeInK, 
		   0 as usedInK, 
		   0 as CDrive,  
		   COUNT(*) as VLF
	FROM #VLFInfo ;
';
if @compatLevel < 90
BEGIN
	SET @tsql = REPLACE(@tsql, 'COLLATE DATABASE_DEFAULT' , '');
END
EXEC sp_executesql @tsql;
DROP TABLE #VLFInfo ;
-- DatabaseHealth
]]></code>.Value

            Dim sharedCommand As New SqlCommand(tsql, m_sharedConnection)

            ' A closed connection ends the method silently, so no size rows or warnings appear.
            If sharedCommand.Connection.State <> ConnectionState.Open Then
                Return
            End If
            dbQuery = New Query
            reader = dbQuery.WrapExecuteReader(sharedCommand, 90)
            If reader Is Nothing Then
                Return
            End If

            If reader.IsClosed Then
                Return
            End If

            ' sys.database_files is grouped by type_desc, so there is at most one LOG row and one
            ' ROWS row. Their order does not matter because each branch only fills its own
            ' variables.
            Do While reader.Read

                If reader(0) = "LOG" Then
                    ' Sizes arrive in KB, so multiplying by 1024 gives bytes for BytesAsString.
                    ' The control name "LogAllocated`" plus the data source is the key used later
                    ' to find this label and mark it red.
                    addServerStatToPanel(innerPanel, 25, 250, 20, 300, "Log allocated = " + NumberFormatter.BytesAsString(reader(1) * 1024) + "  used = " + NumberFormatter.BytesAsString(reader(2) * 1024), "LogAllocated`" + m_datasourceString)
                    logSize = reader(1)
                    Dim logInUseK As Double = reader(2)
                    ' Column 3 is 0 or 1, so cDriveCount counts how many file types have at least
                    ' one file on C.
                    cDriveCount += reader(3)

                    If reader(3) > 0 Then
                        addWebsiteLinkToPanel(innerPanel, 45, 250, 20, 300, "Warning Log Files on C Drive.", "Data-Or-Log-On-CDrive")
                    End If

                ElseIf reader(0) = "ROWS" Then
                    addServerStatToPanel(innerPanel, 25, 0, 20, 350, "Data allocated = " + NumberFormatter.BytesAsString(reader(1) * 1024) + "  used = " + NumberFormatter.BytesAsString(reader(2) * 1024), "xxxx`" + m_datasourceString)
                    dataSize = reader(1)
                    Dim dataInUseK As Double = reader(2)
                    cDriveCount += reader(3)

                    If reader(3) > 0 Then
                        addWebsiteLinkToPanel(innerPanel, 44, 0, 20, 350, "Warning Data Files on C Drive.", "Data-Or-Log-On-CDrive")
                    End If
                ElseIf reader(0) = "VLF_COUNT" AndAlso reader(4) > 0 Then
                    ' COUNT(*) always returns a VLF_COUNT row, even for an empty #VLFInfo. A count
                    ' of 0, as for non-sysadmin logins, therefore draws nothing. Above 250 a link
                    ' is added as well.
                    addServerStatToPanel(innerPanel, 25, 550, 20, 150, "VLF Count = " + reader(4).ToString, "xxzxxx`" + m_datasourceString)
                    If reader(4) > 250 Then
                        addWebsiteLinkToPanel(innerPanel, 45, 550, 20, 350, "High VLF Count", "HighVLF")
                    End If
                End If
            Loop
            reader.Close()

        Catch ex As Exception
            DebugMessages.Send("Part 1.2" & vbCrLf & sMessage & ex.Message)
            Return
        End Try

        Try
            ' logSize and dataSize are in KB, and either stays 0 if its row was missing. Example:
            ' data 400,000 and log 1,200,000 is more than twice the data. That is not above
            ' 3,072,000 (3000*1024) but is above 1,024,000, so the label gets " DANGER DANGER" and
            ' a link, and the warning below is added too.
            If logSize > dataSize * 2 Then
                Dim lbl As Label
                ' The tiers are checked from largest down, so only one suffix is appended. The
                ' 300*1024 = 307,200 KB tier adds just the link, with no red label.
                If logSize > 3000 * 1024 Then
                    lbl = innerPanel.Controls("LogAllocated`" + m_datasourceString)
                    If Not lbl Is Nothing Then
                        lbl.ForeColor = Color.Red
                        lbl.Text += " DANGER DANGER DANGER"
                        addWebsiteLinkToPanel(innerPanel, 5, 250, 20, 280, "Danger Huge Log Files.", "unusually-large-log")
                    End If

                ElseIf logSize > 1000 * 1024 Then
                    lbl = innerPanel.Controls("LogAllocated`" + m_datasourceString)
                    If Not lbl Is Nothing Then
                        lbl.ForeColor = Color.Red
                        lbl.Text += " DANGER DANGER"
                        addWebsiteLinkToPanel(innerPanel, 5, 250, 20, 280, "Danger Huge Log Files.", "unusually-large-log")
                    End If
                ElseIf logSize > 300 * 1024 Then
                    addWebsiteLinkToPanel(innerPanel, 5, 250, 20, 280, "Danger Huge Log Files.", "unusually-large-log")
                End If

                ' Within the "more than twice the data" case, only logs above 1,024,000 KB reach
                ' the warnings list. Smaller ones show on the panel only.
                If logSize > 1000 * 1024 Then
                    m_DatabaseOverviewWarnings += "Log file size of " + (NumberFormatter.BytesAsString(logSize * 1024)) + " appears more than unusually large compared to the data file size of " + (NumberFormatter.BytesAsString(dataSize * 1024)) + vbTab + "https://help.example/unusually-large-log" + vbCrLf
                End If

            ElseIf logSize > dataSize / 4 AndAlso logSize > 1000 * 1024 Then
                m_DatabaseOverviewWarnings += "Log file size of " + (NumberFormatter.BytesAsString(logSize * 1024)) + " appears unusually large compared to the data file size of " + (NumberFormatter.BytesAsString(dataSize * 1024)) + vbTab + "https://help.example/unusually-large-log" + vbCrLf

            End If
            ' One combined warning is added no matter how many file types are on C.
            If cDriveCount > 0 Then
                m_DatabaseOverviewWarnings += "Log or data files on the C Drive could cause the server to run out of disk space and crash." + vbTab + "https://help.example/Data-Or-Log-On-CDrive" + vbCrLf
            End If
        Catch ex As Exception
            DebugMessages.Send("Part 2" + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Adds three panels in order: Backups (title only here), a cache hit ratio chart and a
    ''' connections chart. It then compares this database's collation with tempdb's. A failure in an
    ''' early panel ends the method; the connections and collation steps only log their errors.
    ''' </summary>
    Private Sub showRealTimeDatabaseOverviewPanel_3()
        If m_currentPanel Is Nothing Then
            Return
        End If

        Dim innerPanel As Panel
        Dim backupPanel As Panel
        Dim CacheHitRatio As RealtimeCacheHitRatioForDatabase



        Try

            backupPanel = New Panel()

            LayoutHorizontalPanel(m_currentPanel, backupPanel, m_panelOffset, 80)
            m_panelOffset += 1

            ' The name lets other code find this panel among m_currentPanel's controls.
            backupPanel.Name = "DatabaseBackupsPanel"
            Try


                ' For tempdb, a different title key and an explanatory link replace the normal
                ' Backups title.
                If m_databaseName.ToLower = "tempdb" Then
                    addTitleToPanel(backupPanel, "Backups", "NoTempDbBackups", 300)
                    addWebsiteLinkToPanel(backupPanel, 25, 0, 20, 600, "There is no need to have backups on TempDB, in fact it is not even allowed.", "NoTempDbBackups")
                Else
                    addTitleToPanel(backupPanel, "Backups", "Backups", 200)
                End If

            Catch ex As Exception
                DebugMessages.Send("Level 2: " + ex.Message)
                Return
            End Try

        Catch ex As Exception
            DebugMessages.Send("Level 1: " + ex.Message)
            Return
        End Try

        Try
            innerPanel = New Panel()
            innerPanel.Name = "CacheHitRatioPanel"

            LayoutHorizontalPanel(m_currentPanel, innerPanel, m_panelOffset, 80)
            m_panelOffset += 1
            addTitleToPanel(innerPanel, "", "CacheHit", 140)
            CacheHitRatio = New RealtimeCacheHitRatioForDatabase()
            CacheHitRatio.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            innerPanel.Controls.Add(CacheHitRatio)

            setPanelChartPosition(CacheHitRatio, innerPanel, 3)

            ' With no data source, the chart is placed but its background worker is not started,
            ' and the later panels are not built.
            If m_datasourceString.Length = 0 Then
                Return
            End If

            ' The worker gets the data source string with ";database=" and the current database
            ' name appended.
            CacheHitRatio.StartThreadBackgroundWorker(m_datasourceString + ";database=" + m_databaseName)
        Catch ex As Exception
            DebugMessages.Send("Section 2: " + ex.Message)
            Return
        End Try

        Try
            ' Connections line chart; its title name is the one Label_Click opens Connections for.
            If m_realtimeConnectionsForDatabase IsNot Nothing Then m_realtimeConnectionsForDatabase.Dispose()
            innerPanel = New Panel()
            LayoutHorizontalPanel(m_currentPanel, innerPanel, m_panelOffset, 80)
            m_panelOffset += 1
            addTitleToPanel(innerPanel, "", "DatabaseConnections", 140)
            ' The previous instance is disposed just above, so only the newest connections chart
            ' stays alive in this field.
            m_realtimeConnectionsForDatabase = New RealtimeConnectionsForDatabase()
            m_realtimeConnectionsForDatabase.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            innerPanel.Controls.Add(m_realtimeConnectionsForDatabase)
            setPanelChartPosition(m_realtimeConnectionsForDatabase, innerPanel, 3)
            ' Clicking the chart switches the tree to this database's Connections sub-node.
            AddHandler m_realtimeConnectionsForDatabase.ChartClicked, AddressOf realtimeConnectionsForDatabase_ChartClicked
            m_realtimeConnectionsForDatabase.StartThreadBackgroundWorker(m_datasourceString + ";database=" + m_databaseName)
        Catch ex As Exception
            DebugMessages.Send("Section 3: " + ex.Message)
        End Try


        Try
            ' tempdb is skipped because comparing it with itself could never differ.
            If m_databaseName.ToLower <> "tempdb" Then
                Dim tsql As String = <code><![CDATA[
SELECT ISNULL(DATABASEPROPERTYEX('tempdb', 'Collation'), '') as TempDBCollation, 
       ISNULL(DATABASEPROPERTYEX(@dbName, 'Collation'), '') as ThisDBCollation; -- DatabaseHealth
]]></code>.Value

                If Not m_sharedConnection Is Nothing And m_databaseName.Length > 0 Then
                    Dim command As SqlCommand
                    Dim dbQuery As New Query
                    command = New SqlCommand(tsql, m_sharedConnection)

                    ' The database name is passed as the @dbName parameter instead of being
                    ' spliced into the SQL text.
                    dbQuery.setQueryParamVarchar(command, "@dbName", m_databaseName)

                    Dim reader As SqlDataReader = dbQuery.WrapExecuteReader(command, 90)
                    If reader.Read Then

                        ' ISNULL turns a missing collation into an empty string, so an unknown
                        ' value on one side still counts as a mismatch.
                        If reader("TempDBCollation") <> reader("ThisDBCollation") Then
                            ' add warning or error
                            m_DatabaseOverviewWarnings += "DB Collation(" + reader("ThisDBCollation") + ") differs from TempDB Collation (" + reader("TempDBCollation") + ")" + vbTab + "https://help.example/tempDB-Collation-Mismatch" + vbCrLf
                        End If
                    End If
                    reader.Close()
                    command.Dispose()

                End If
            End If

        Catch ex As Exception
            DebugMessages.Send("Section 4: " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row to the warnings list view on m_currentPanel, and does nothing unless both the
    ''' panel and the list view are present. The text goes in the first column and the link in the
    ''' second.
    ''' </summary>
    Private Sub addDatabaseWarningOrError(ByRef WarnOrError As String, ByRef url As String)
        If Not m_currentPanel.Controls("warningsAndErrorsPanel") Is Nothing AndAlso Not m_currentPanel.Controls("warningsAndErrorsPanel").Controls("WarningsAndErrorsListView") Is Nothing Then
            Dim newListViewItem As ListViewItem
            newListViewItem = New ListViewItem
            newListViewItem.Text = WarnOrError
            newListViewItem.SubItems.Add(url)

            CType(m_currentPanel.Controls("warningsAndErrorsPanel").Controls("WarningsAndErrorsListView"), EnhancedListView).Items.Add(newListViewItem)

        End If


    End Sub

    ''' <summary>
    ''' The click coordinates and tooltip are ignored; any click opens the Connections sub-node.
    ''' </summary>
    Private Sub realtimeConnectionsForDatabase_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, tooltip As String)
        activateDatabaseSubNode("Connections")
    End Sub

    Private Sub WarningsAndErrorsListView_DoubleClick(sender As Object, e As EventArgs)
        ' Opens the second column of the first selected row, which is the link part of each
        ' warning line.
        System.Diagnostics.Process.Start(sender.SelectedItems(0).SubItems(1).Text)
    End Sub

    ''' <summary>
    ''' Turns m_DatabaseOverviewWarnings into the Warnings and Errors list, hides the progress bar
    ''' and then starts the database overview thread. It is expected to run after the steps that
    ''' fill the warning string.
    ''' </summary>
    Private Sub showRealTimeDatabaseOverviewPanel_9()
        ' Warnings and errors
        ' compile list of warnings from all tests performed on the server
        ' Warning = common situations currently found (that should be OK in a dev envirnment)
        ' Errors = threshold exceeded or other error we need to handle or configuration error and deserve immediate attention
        If m_currentPanel Is Nothing Then
            Return
        End If

        Dim s As String
        Dim urlPlusText() As String

        Try
            ' Split always returns at least one element, so the panel is built even with no
            ' warnings. The empty piece left by the trailing CrLf is skipped below.
            urlPlusText = split(m_DatabaseOverviewWarnings, vbCrLf)

            If urlPlusText.Count > 0 Then

                ' server health title panel
                Dim warningsAndErrorsPanel = New Panel()
                LayoutHorizontalPanel(m_currentPanel, warningsAndErrorsPanel, m_panelOffset, 80)
                m_panelOffset += 1


                addTitleToPanel(warningsAndErrorsPanel, "Warnings and Errors", "Warnings", 500)
                ' The list view is placed 30 pixels down with a height of 170, so it fits under
                ' the title within this 200-pixel panel.
                warningsAndErrorsPanel.Height = 200

                warningsAndErrorsPanel.Name = "warningsAndErrorsPanel"

                Dim WarningsAndErrorsListView = New EnhancedListView
                WarningsAndErrorsListView.Name = "WarningsAndErrorsListView"
                WarningsAndErrorsListView.MakeColumnHeaders("Warning", 450, HorizontalAlignment.Left, "MoreInfo", 200, HorizontalAlignment.Left)

                For Each s In urlPlusText
                    If s.Length > 0 Then
                        Dim ss() As String
                        ' Each line was built as message, Tab, link. ss(0) is the warning text and
                        ' ss(1) the link opened on double-click.
                        ss = split(s, vbTab)
                        WarningsAndErrorsListView.AddRow(2, ss(0), ss(1), "", "", "", "", "", "", "", "", "", "", "")
                    End If
                Next
                WarningsAndErrorsListView.Top = 30
                WarningsAndErrorsListView.Left = 2
                WarningsAndErrorsListView.Width = 2048
                WarningsAndErrorsListView.Height = 170

                WarningsAndErrorsListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                warningsAndErrorsPanel.Controls.Add(WarningsAndErrorsListView)

                AddHandler WarningsAndErrorsListView.DoubleClick, AddressOf WarningsAndErrorsListView_DoubleClick


            End If
            GenericProgressBar.Visible = False
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
            Return
        End Try

        Try
            ' The overview thread starts only after the list view exists, even if building it
            ' failed partway, because that Try returns before reaching this point.
            StartDatabaseOverviewThread()
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Adds a warning straight to the list view if the Warnings and Errors panel already exists
    ''' under the DatabaseOverview control. Otherwise it appends the same
    ''' "message&lt;Tab&gt;url&lt;CrLf&gt;" format that step 9 parses later.
    ''' </summary>
    Private Sub addDatabaseOverviewWarnings(ByVal message As String, ByVal url As String)

        If Not Me.Controls("DatabaseOverview").Controls("warningsAndErrorsPanel") Is Nothing Then
            Dim itemList As EnhancedListView = CType(Me.Controls("DatabaseOverview").Controls("warningsAndErrorsPanel").Controls("WarningsAndErrorsListView"), EnhancedListView)
            If Not itemList Is Nothing Then
                itemList.AddRow(2, message, url, "", "", "", "", "", "", "", "", "", "", "")
                itemList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            End If
        Else
            m_DatabaseOverviewWarnings += message + vbTab + url + vbCrLf

        End If


    End Sub
    ''' <summary>
    ''' Shows the server-level overview for m_datasourceString and exits at once if none is
    ''' selected. It clears existing list views and charts, resets the layout offsets and chooses
    ''' what to load from the server's tree node text.
    ''' </summary>
    Private Sub showServerOverviewPanel()

        If m_datasourceString.Length = 0 Then
            Return
        End If

        removeAllListViewsAndCharts()

        ' The Azure case is recognised by the "&isAzure=1" marker in the data source string. It
        ' gets its own panel name, title prefix and loading step.
        If m_datasourceString.IndexOf("&isAzure=1") > 0 Then
            Dim azureServerOverviewPanel As Panel = New Panel()
            azureServerOverviewPanel.Name = "AzureServerOverview"
            Dim NodeText As String
            m_currentListView = Nothing
            m_layoutPanelOffset = 0
            m_panelOffset = 0

            ' The server's tree node is keyed by the data source string under the ServerHealth
            ' node. Its text carries status suffixes such as " (Disconnected)".
            NodeText = Tree.Nodes("ServerHealth").Nodes(m_datasourceString).Text
            hideAllPanelsShowOne(azureServerOverviewPanel, "Azure Database Overview: " + NodeText)

            goTimer("LoadAzurePanel_1", 100)
        Else

            Dim serverOverviewPanel As New Panel
            serverOverviewPanel.Name = "ServerOverview"

            m_currentListView = Nothing
            m_layoutPanelOffset = 0
            m_panelOffset = 0
            Dim NodeText As String
            NodeText = Tree.Nodes("ServerHealth").Nodes(m_datasourceString).Text
            hideAllPanelsShowOne(serverOverviewPanel, "Server Overview: " + NodeText)

            If NodeText.IndexOf(" (Not Licensed)") > 1 Then
                goTimer("LoadNotLicensedPanel", 100)
            ElseIf NodeText.IndexOf(" (Disconnected)") > -1 Then

                m_saveTimerMode = ""

                ' Reconnection is tried only when a disconnect time was recorded and more than 59
                ' seconds have passed. Example: an error 30 seconds ago leaves the node alone,
                ' while one 60 seconds ago starts startServerSubtreeThread.
                If m_disconnectedTimes.ContainsKey(m_datasourceString) Then
                    Dim savedErrorTime As Date = m_disconnectedTimes(m_datasourceString)
                    Dim sinceLastError As TimeSpan = Now.Subtract(savedErrorTime)
                    If sinceLastError.TotalSeconds > 59 Then
                        ' try to reconnect
                        startServerSubtreeThread(m_datasourceString)
                    End If
                End If
            ElseIf NodeText.IndexOf(" (connecting...)") > -1 Then
                m_saveTimerMode = ""
            Else
                    startProgressBar()
                    Try
                        ' Before a fresh load, the collected warnings are cleared and the shared
                        ' connection is closed and released. Steps such as _2 call
                        ' checkSharedConnection before querying.
                        m_DatabaseOverviewWarnings = ""
                        If Not m_sharedConnection Is Nothing Then
                            m_sharedConnection.Close()
                            m_sharedConnection = Nothing

                        End If
                    Catch ex As Exception
                        DebugMessages.Send(ex.Message)
                        Return
                    End Try

                    GenericProgressBar.Value = 20
                    ' The progress bar is set to 20 and the first loading step is handed to
                    ' goTimer by name.
                    goTimer("LoadServerPanel_1", 100)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills p with two clickable messages. Both messages and the panel itself send Click to
    ''' ServerOverviewPanel_1_Click, so a click anywhere on the panel opens configuration.
    ''' </summary>
    Private Sub showServerOverviewPanel_1_NotYetConfigured(ByRef p As Panel)
        Try
            AddHandler addServerStatToPanel(p, 25, 200, 20, 400, "Historic Reporting Not Yet Configured.", "", 1).Click, AddressOf Me.ServerOverviewPanel_1_Click
            AddHandler addServerStatToPanel(p, 50, 200, 20, 400, "Click here to configure or for more details.", "", 1).Click, AddressOf Me.ServerOverviewPanel_1_Click
            AddHandler p.Click, AddressOf Me.ServerOverviewPanel_1_Click
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout and click wiring as the not-yet-configured panel, but with the not-monitored
    ''' wording.
    ''' </summary>
    Private Sub showServerOverviewPanel_1_NotBeingMonitored(ByRef p As Panel)
        Try
            AddHandler addServerStatToPanel(p, 25, 200, 20, 400, "This instance is not being monitored.", "", 1).Click, AddressOf Me.ServerOverviewPanel_1_Click
            AddHandler addServerStatToPanel(p, 50, 200, 20, 400, "Click here to configure monitoring.", "", 1).Click, AddressOf Me.ServerOverviewPanel_1_Click

            AddHandler p.Click, AddressOf Me.ServerOverviewPanel_1_Click

        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try

    End Sub

End Class
