' Builds the per-database overview screens of the main form: it checks whether a selected database
' can be monitored, keeps one shared connection to it, and lays out the indexing and report-server
' (SSRS) panels. showIndexingOverviewPanel and showRealTimeDatabaseOverviewPanel do the same
' preparation: clear the view, show a named panel, reset the warning text, note a low
' compatibility level, reopen m_sharedConnection, then call goTimer with a stage key. The staged
' layout methods stack 80-pixel rows into m_currentPanel using the shared counter m_panelOffset.
' The first stage sets it to 0, and each later stage appends below what came before. Every stage
' reads m_sharedConnection to decide whether to build charts or show the none-found message.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Threading

Partial Public Class MainForm
    Inherits Form


    ''' <summary>
    ''' Returns True only when master reports the database as ONLINE and its access is not
    ''' SINGLE_USER. On True it fills an empty tree node with the database subtree. On False, unless
    ''' the database is single user, it clears the view and writes the status into the node label.
    ''' Any exception returns False before the node or the view is touched.
    ''' </summary>
    Private Function isDatabaseOnline(dbName As String, ByRef tNode As TreeNode) As Boolean
        Dim lQuery As New Query
        Dim bDatabaseOnline As Boolean = False
        Dim sDbStatus As String = ""
        Dim sDbAccess As String = ""

        Try
            Dim bracketIndex As Integer

            ' Strips a status suffix this method may have added to the label earlier, so "Sales
            ' (Offline)" gives index 5 and becomes "Sales". IndexOf returns -1 when there is no
            ' suffix, and a match at position 0 is also left alone because the test is > 0.
            bracketIndex = dbName.IndexOf(" (")
            If bracketIndex > 0 Then
                dbName = dbName.Substring(0, bracketIndex)
            End If

            ' The connection goes to master because the status comes from the system views there.
            ' Pooling=false makes each check open a fresh physical connection.
            Using DBConnection As New SqlConnection(m_datasourceString & ";App=Database Health Monitor;database=master;Pooling=false;")
            DBConnection.Open()


            ' The XML literal with CDATA keeps the multi-line SQL verbatim. DATABASEPROPERTYEX
            ' 'status' gives values such as ONLINE, OFFLINE or RESTORING.
            Dim xSql = <code><![CDATA[
SELECT DATABASEPROPERTYEX(sd.name,'status') as DbStatus, user_access_desc
  FROM master.sys.sysdatabases as sd
 INNER JOIN master.sys.databases as d ON d.database_id = sd.dbid
 WHERE sd.name = @dbName; -- DatabaseHealth
]]></code>.Value

            Dim DBCommand As SqlCommand = New SqlCommand(xSql, DBConnection)
            lQuery.setQueryParamVarchar(DBCommand, "@dbName", m_databaseName)

            'Check to see if the database is online because if it is not then there is no reason to report on it and certainly no reason to add sub nodes to the database
            Dim reader As SqlDataReader

            reader = lQuery.WrapExecuteReader(DBCommand, 90)

            ' If no row matches, both strings stay empty and the result stays False. Because ""
            ' differs from "SINGLE_USER", the else branch below still runs and shows a label such
            ' as "Database: Sales ()".
            If reader.Read Then
                sDbStatus = reader!DbStatus
                sDbAccess = reader!user_access_desc

                ' Both conditions must hold. An ONLINE database in SINGLE_USER mode counts as not
                ' online, so it gets no subtree and no status message.
                If sDbStatus = "ONLINE" And sDbAccess <> "SINGLE_USER" Then
                    bDatabaseOnline = True
                End If
            End If
            reader.Close()


            DBConnection.Close()
            End Using

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            ' Returning here skips all node and UI updates, so the node keeps its previous text
            ' and children.
            Return bDatabaseOnline
        End Try

        If bDatabaseOnline = True Then
            Dim tree As New ServerTree
            ' Only a node with no children gets a subtree, so selecting the same database again
            ' does not add duplicate sub nodes.
            If (Not tNode Is Nothing) AndAlso ((tNode.Nodes Is Nothing) Or (tNode.Nodes.Count = 0)) Then
                ' Resets the label to the bare name, which removes any status suffix written by an
                ' earlier failed check.
                tNode.Text = dbName
                tree.addDatabaseSubTree(tNode, dbName, m_datasourceString)

            End If
        Else
            'If the database exists and is not offline, then it must be single user or restoring or something else
            'and in that case we set the label to hold information as to why this database cannot be monitored
            If sDbAccess <> "SINGLE_USER" Then
                ' Any non-online status other than single user replaces the whole view with a
                ' message. For example, status "RESTORING" is proper-cased by StrConv to
                ' "Restoring", giving "Database: Sales (Restoring)".
                removeAllListViewsAndCharts()
                showNoneFoundMessage("Database: " & m_databaseName & " (" & StrConv(sDbStatus, VbStrConv.ProperCase) & ")", "")
                GenericProgressBar.Visible = False
                If Not tNode Is Nothing Then
                    ' Drops any sub nodes added while the database was online, so a node whose
                    ' database has gone offline can no longer be expanded into reports.
                    tNode.Nodes.Clear()
                    tNode.Text = dbName & " (" & StrConv(sDbStatus, VbStrConv.ProperCase) & ")"
                End If

            End If
        End If

        Return bDatabaseOnline
    End Function

    ''' <summary>
    ''' Each preparation step has its own Try, and the "PartN" tag added to the logged message
    ''' identifies which step failed. Any failure sets m_sharedConnection to Nothing and leaves the
    ''' method early, so timing is never ended for that run.
    ''' </summary>
    Private Sub showIndexingOverviewPanel()
        Dim timing As New InstrumentationTiming
        timing.StartTiming("showIndexingOverviewPanel")

        Try
            removeAllListViewsAndCharts()
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part1", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            ' With the shared reference cleared, the later layout stages take their no-connection
            ' branch and show the none-found message instead of charts.
            m_sharedConnection = Nothing
            Exit Sub
        End Try

        Try
            Dim currentPanel As New Panel
            currentPanel.Name = "IndexingOverview"
            m_currentListView = Nothing
            hideAllPanelsShowOne(currentPanel, "Indexing Overview: " & m_databaseName)
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part2", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try

        Try
            startProgressBar()
            ' The warning text is rebuilt from empty on each panel switch, so messages from an
            ' earlier database do not pile up.
            m_DatabaseOverviewWarnings = ""
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part3", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 3")

        Try
            Dim lDatabase As New Database(m_datasourceString, m_databaseName)
            ' The warning text hard-codes 90, so both must change together.
            If lDatabase.getCompatibilityLevel < 90 Then
                ' Each warning is one line: the message, a tab, a reference, then CR LF. For
                ' example, level 80 appends "Database Compatibility level of 80 is less than 90,
                ' ..." as a single line.
                m_DatabaseOverviewWarnings &= "Database Compatibility level of " & (lDatabase.getCompatibilityLevel).ToString & " is less than 90, some reports require compabitibility level of 90 or higher." & vbTab & "https://dbmonitor.example/compatibility_level_less_than_90" & vbCrLf
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part4", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 4")

        Try
            timing.logEvent("Step 4.1")
            ' Closing and clearing first means checkSharedConnection always opens a new connection
            ' here, even when the connection string has not changed.
            If m_sharedConnection IsNot Nothing Then
                timing.logEvent("Step 4.2")
                m_sharedConnection.Close()
                m_sharedConnection = Nothing
            End If
            timing.logEvent("Step 4.3")
            checkSharedConnection()
            timing.logEvent("Step 4.4")
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part5", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 5")

        Try
            ' The next stage is requested from goTimer by key with a 200 value. The connection
            ' opened in the step above must already exist, because the indexing stages read
            ' m_sharedConnection.
            goTimer("LoadIndexingPanel_1", 200)
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part6", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try

        timing.endTiming()

    End Sub


    ''' <summary>
    ''' Follows the same six steps as showIndexingOverviewPanel. Only the panel name, the title text
    ''' and the goTimer key differ, so a change to one sequence usually has to be copied to the
    ''' other.
    ''' </summary>
    Private Sub showRealTimeDatabaseOverviewPanel()
        Dim timing As New InstrumentationTiming
        timing.StartTiming("showRealTimeDatabaseOverviewPanel")

        Try
            removeAllListViewsAndCharts()
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part1", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 1")

        Try
            Dim currentPanel As New Panel
            currentPanel.Name = "DatabaseOverview"
            m_currentListView = Nothing
            hideAllPanelsShowOne(currentPanel, "Real Time Overview: " & m_databaseName)
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part2", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 2")

        Try
            ' The progress bar started here stays visible until a later stage hides it. For
            ' example, showIndexingOverviewPanel_3 sets it to 99 and hides it, but this sequence's
            ' own later stage does not.
            startProgressBar()
            m_DatabaseOverviewWarnings = ""
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part3", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 3")

        Try
            Dim lDatabase As New Database(m_datasourceString, m_databaseName)
            If lDatabase.getCompatibilityLevel < 90 Then
                m_DatabaseOverviewWarnings &= "Database Compatibility level of " & (lDatabase.getCompatibilityLevel).ToString & " is less than 90, some reports require compabitibility level of 90 or higher." & vbTab & "https://dbmonitor.example/compatibility_level_less_than_90" & vbCrLf
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part4", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 4")

        Try
            timing.logEvent("Step 4.1")
            If m_sharedConnection IsNot Nothing Then
                timing.logEvent("Step 4.2")
                m_sharedConnection.Close()
                m_sharedConnection = Nothing
            End If
            timing.logEvent("Step 4.3")
            checkSharedConnection()
            timing.logEvent("Step 4.4")
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part5", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try
        timing.logEvent("Step 5")

        Try
            goTimer("LoadDatabasePanel_1", 200)
        Catch ex As Exception
            DebugMessages.Send(ex.Message & "Part6", DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            m_sharedConnection = Nothing
            Exit Sub
        End Try

        timing.endTiming()

    End Sub

    ''' <summary>
    ''' Runs only while the registration code is invalid, adding a clickable 80-high strip at the
    ''' current offset. It advances both m_panelOffset and m_layoutPanelOffset, so the rows that
    ''' follow shift down by one. Each indexing stage calls this, so an unregistered install gets a
    ''' strip ahead of each stage's row.
    ''' </summary>
    Private Sub layoutRegistrationPanelIfNeeded()
        Dim settings As New MyXmlSettingsFile
        If Not settings.isRegistrationCodeValid Then

            Dim Panel1 As PictureBox
            Dim currentPanel2 As Panel
            Dim randomSource As New Random
            Dim rndValue As Integer = randomSource.Next(0, 10)

            currentPanel2 = New Panel
            currentPanel2.Cursor = Cursors.Hand
            currentPanel2.Name = "registrationReminderPanel"
            LayoutHorizontalPanel(m_currentPanel, currentPanel2, m_panelOffset, 80)
            m_panelOffset += 1
            m_layoutPanelOffset += 1
            Panel1 = New PictureBox
            Panel1.Name = "Crowdfunding"
            Panel1.SizeMode = PictureBoxSizeMode.StretchImage
            Panel1.Image = My.Resources.Crowdfunding
            ' The click handler is attached to both the picture and the panel behind it, so a
            ' click anywhere on the strip opens the page.
            AddHandler Panel1.Click, AddressOf Crowdfunding_Click
            ' Placing the picture at -1,-1 with a fixed 600x78 size, stretched, covers the panel's
            ' edge pixels inside its 80-high row.
            Panel1.Location = New Point(-1, -1)
            Panel1.Visible = True
            Panel1.Width = 600
            Panel1.Height = 78
            AddHandler currentPanel2.Click, AddressOf Crowdfunding_Click
            currentPanel2.Controls.Add(Panel1)

        End If
    End Sub

    ''' <summary>
    ''' Process.Start opens the address with the system's default handler. Any failure is swallowed,
    ''' so a click can never raise an error into the form.
    ''' </summary>
    Private Sub Crowdfunding_Click(sender As Object, e As EventArgs)
        Try
            System.Diagnostics.Process.Start("https://vendor.example/services/")
        Catch ex As Exception

        End Try
    End Sub


    Private Sub Podcast_Click(sender As Object, e As EventArgs)
        Try
            System.Diagnostics.Process.Start("https://vendor.example/services/")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stacks four rows: the overview numbers, a by-time chart, a users chart and a report speed
    ''' chart. Each row has its own Try, so one failing control does not stop the others. Each row
    ''' disposes the instance held in its field before making a new one, then starts that control's
    ''' background worker with the data source string.
    ''' </summary>
    Private Sub layoutSsrsPanel()
        Try
            'Create the SSRS Overview Numbers Panel
            If Not m_SsrsOverviewNumbersPanel Is Nothing Then
                m_SsrsOverviewNumbersPanel.Dispose()
                m_SsrsOverviewNumbersPanel = Nothing
            End If

            Dim panel2 As Panel = New Panel
            LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
            panel2.BorderStyle = BorderStyle.None
            ' The offset is advanced right after the row is laid out. The next row therefore lands
            ' below it even if the SSRS control later fails to build.
            m_panelOffset += 1
            addTitleToPanel(panel2, "", "SsrsOverviewNumbers", 140)

            m_SsrsOverviewNumbersPanel = New SsrsOverviewNumbers
            m_SsrsOverviewNumbersPanel.databaseName = m_databaseName
            m_SsrsOverviewNumbersPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            panel2.Controls.Add(m_SsrsOverviewNumbersPanel)
            m_SsrsOverviewNumbersPanel.Visible = True
            m_SsrsOverviewNumbersPanel.Location = New Point(-1, -2)
            ' The size is copied from panel2 after panel2 has been laid out, so the control fills
            ' its row. The numbers panel and the speed panel are positioned this way, while the
            ' two charts use setPanelChartPosition.
            m_SsrsOverviewNumbersPanel.Size = New Size(panel2.Width, panel2.Height)

            m_SsrsOverviewNumbersPanel.StartThreadBackgroundWorker(m_datasourceString)
            'end section
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        'Create the SSRS By Time Panel Chart
        Try
            If Not m_SsrsByTimePanel Is Nothing Then
                m_SsrsByTimePanel.Dispose()
                m_SsrsByTimePanel = Nothing
            End If

            Dim panel2 As New Panel
            LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
            m_panelOffset += 1
            addTitleToPanel(panel2, "", "SsrsByTime", 140)
            m_SsrsByTimePanel = New SsrsByTime
            m_SsrsByTimePanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            m_SsrsByTimePanel.databaseName = m_databaseName
            panel2.Controls.Add(m_SsrsByTimePanel)

            setPanelChartPosition(m_SsrsByTimePanel, panel2, 3)

            m_SsrsByTimePanel.StartThreadBackgroundWorker(m_datasourceString)

            ' The handler is attached to the newly created instance. The old instance was disposed
            ' above, so clicks are handled for the current chart only.
            AddHandler m_SsrsByTimePanel.ChartClicked, AddressOf m_SsrsByTimePanel_ChartClicked
            'end section
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        'Create the SSRS Users Panel Chart
        Try
            If Not m_SsrsUsersPanel Is Nothing Then
                m_SsrsUsersPanel.Dispose()
                m_SsrsUsersPanel = Nothing
            End If

            Dim panel2 As New Panel
            LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
            m_panelOffset += 1
            addTitleToPanel(panel2, "", "SsrsUsers", 140)
            m_SsrsUsersPanel = New SsrsUsers
            m_SsrsUsersPanel.databaseName = m_databaseName
            m_SsrsUsersPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            panel2.Controls.Add(m_SsrsUsersPanel)
            setPanelChartPosition(m_SsrsUsersPanel, panel2, 3)

            m_SsrsUsersPanel.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler m_SsrsUsersPanel.ChartClicked, AddressOf m_SsrsUsersPanel_ChartClicked
            'end section
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        'Create the SSRS Report Speed Panel Chart
        Try
            If Not m_SsrsReportSpeedPanel Is Nothing Then
                m_SsrsReportSpeedPanel.Dispose()
                m_SsrsReportSpeedPanel = Nothing
            End If

            Dim panel2 As Panel = New Panel
            LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
            panel2.BorderStyle = BorderStyle.None
            m_panelOffset += 1
            addTitleToPanel(panel2, "", "SsrsReportSpeedPanel", 140)


            m_SsrsReportSpeedPanel = New SsrsReportSpeed
            m_SsrsReportSpeedPanel.databaseName = m_databaseName
            m_SsrsReportSpeedPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            panel2.Controls.Add(m_SsrsReportSpeedPanel)
            m_SsrsReportSpeedPanel.Visible = True
            m_SsrsReportSpeedPanel.Location = New Point(-1, -2)
            m_SsrsReportSpeedPanel.Size = New Size(panel2.Width, panel2.Height)

            m_SsrsReportSpeedPanel.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler m_SsrsReportSpeedPanel.ChartClicked, AddressOf ssrsReportSpeedPanel_ChartClicked
            'end section
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' The clicked bar's name reaches the loading screen through the shared field m_timerExtraParam
    ''' rather than as an argument, so it must be set before showLoading is called. X is ignored.
    ''' </summary>
    Private Sub ssrsReportSpeedPanel_ChartClicked(ByRef sender As Object, X As Integer, name As String)
        m_timerExtraParam = name
        showLoading("SsrsSpeed", "SSRS Report Speeds")
    End Sub

    ''' <summary>
    ''' Ignores which point was clicked and always calls goTimer with the "SsrsUsers" key and 10.
    ''' </summary>
    Private Sub m_SsrsUsersPanel_ChartClicked(ByRef sender As Object, X As Integer, tooltip As String)
        goTimer("SsrsUsers", 10)
    End Sub

    ''' <summary>
    ''' Tries to detect a report server catalog by running a one-row join of ExecutionLog and
    ''' Catalog in the current database. The result is True whenever the query runs without an
    ''' exception, even if it returns no rows. With no shared connection or an empty name it returns
    ''' False without querying.
    ''' </summary>
    Private Function isReportServerDatabase()
        Dim bResult As Boolean = False
        ' Doubling "]" keeps the name inside its brackets, so "a]b" becomes "[a]]b]" in the SQL.
        Dim lSafeName As String = Replace(m_databaseName, "]", "]]")
        Dim lSQL As String = "SELECT TOP 1 InstanceName FROM [" & lSafeName & "].[dbo].[ExecutionLog] AS l INNER JOIN [" & lSafeName & "].[dbo].[Catalog] AS c ON l.ReportID = C.ItemID;"

        If (Not m_sharedConnection Is Nothing) And (m_databaseName.Length > 0) Then

            Dim lQuery As New Query
            Dim cmd As New SqlCommand(lSQL, m_sharedConnection)
            Try
                lQuery.setQueryParamVarchar(cmd, "@dbName", m_databaseName)
                Dim reader As SqlDataReader = lQuery.WrapExecuteReader(cmd, 90)

                ' The reader is closed at once because only success matters. Without MARS, a
                ' SqlConnection allows one open reader at a time, so leaving it open would block
                ' later commands on m_sharedConnection.
                reader.Close()
                bResult = True
            Catch ex As Exception
                bResult = False
            End Try

            cmd.Dispose()
            cmd = Nothing
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' First indexing stage. It sets m_panelOffset to 0 so layout starts at the top, adds the
    ''' registration strip if needed, then adds the "Indexes" row.
    ''' </summary>
    Private Sub showIndexingOverviewPanel_1()


        Dim timing As New InstrumentationTiming
        timing.StartTiming("showRealTimeDatabaseOverviewPanel_1")

        Try
            If Not m_currentPanel Is Nothing Then
                Dim settings As New MyXmlSettingsFile
                m_panelOffset = 0
                layoutRegistrationPanelIfNeeded()

                Dim lQuery As New Query

                'Create the Indexes Chart
                Dim panel2 As New Panel
                panel2.Name = "IndexesPanel1"
                LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
                m_panelOffset += 1
                addTitleToPanel(panel2, "", "Indexes", 200)

                ' With no shared connection, the stage hides the progress bar and shows the
                ' none-found message in place of the chart.
                If m_sharedConnection Is Nothing Then
                    GenericProgressBar.Visible = False
                    showNoneFoundMessage(m_databaseName, "")
                Else
                    Dim ChartIndexesByDatabase As New HorizontalBars
                    ChartIndexesByDatabase.ClearPoints()
                    ChartIndexesByDatabase.setTitle("Indexes")
                    ' The chart holds two bars. The click handler below maps the "Duplicate
                    ' Indexes" and "Unused Indexes" tooltips to tree sub nodes.
                    ChartIndexesByDatabase.setMaxPoints(2)
                    ChartIndexesByDatabase.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                    ChartIndexesByDatabase.Name = "IndexUsageByDatabase"
                    ChartIndexesByDatabase.Visible = True
                    ChartIndexesByDatabase.Location = New Point(3, 0)
                    ChartIndexesByDatabase.Size = New Size(panel2.Width - 3, 77)
                    AddHandler ChartIndexesByDatabase.ChartClicked, AddressOf showRealTimeDatabaseOverviewPanel_IndexesChart_Click
                    panel2.Controls.Add(ChartIndexesByDatabase)


                End If
                'end section
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try

        timing.endTiming()

    End Sub

    ''' <summary>
    ''' Second indexing stage. It does not reset m_panelOffset, so its "Worthless Indexes" row is
    ''' added below the rows from the first stage.
    ''' </summary>
    Private Sub showIndexingOverviewPanel_2()


        Dim timing As New InstrumentationTiming
        timing.StartTiming("showRealTimeDatabaseOverviewPanel_2")

        Try
            If Not m_currentPanel Is Nothing Then

                Dim settings As New MyXmlSettingsFile
                layoutRegistrationPanelIfNeeded()

                Dim lQuery As New Query

                'Create the Indexes Chart
                Dim panel2 As New Panel
                panel2.Name = "IndexesPanel2"
                LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
                m_panelOffset += 1
                addTitleToPanel(panel2, "Worthless Indexes", "Worthless Indexes", 200)

                If m_sharedConnection Is Nothing Then
                    GenericProgressBar.Visible = False
                    showNoneFoundMessage(m_databaseName, "")
                End If
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try

        Try
            ' This call is in its own Try, so StartIndexingOverviewThread runs even when
            ' m_currentPanel is Nothing or no shared connection exists.
            StartIndexingOverviewThread()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try


        timing.endTiming()

    End Sub

    ''' <summary>
    ''' Last indexing stage. It adds the "Other Indexing Reports" row and then ends the progress bar
    ''' that showIndexingOverviewPanel started.
    ''' </summary>
    Private Sub showIndexingOverviewPanel_3()


        Dim timing As New InstrumentationTiming
        timing.StartTiming("showIndexingDatabaseOverviewPanel_3")

        Try
            If Not m_currentPanel Is Nothing Then

                Dim settings As New MyXmlSettingsFile
                layoutRegistrationPanelIfNeeded()

                Dim lQuery As New Query

                'Create the Indexes Chart
                Dim panel2 As New Panel
                panel2.Name = "IndexesPanel3"
                LayoutHorizontalPanel(m_currentPanel, panel2, m_panelOffset, 80)
                m_panelOffset += 1
                addTitleToPanel(panel2, "Other Indexing Reports", "OtherIndexes", 200)
                If m_sharedConnection Is Nothing Then
                    GenericProgressBar.Visible = False
                    showNoneFoundMessage(m_databaseName, "")
                Else
                    ' The link target joins "IndexReview" and the data source string with a
                    ' backtick separator. For example, "IndexReview`Server=X;..." carries the
                    ' report name and its connection together.
                    addServerStatLinkToPanel(panel2, 60, 2, 20, 300, "Enterprise Index Review Report", "IndexReview`" & m_datasourceString, 1)
                End If
                'end section
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try

        ' This code is reached only when the Try above did not exit, so an exception in this stage
        ' leaves the progress bar visible.
        GenericProgressBar.Value = 99
        GenericProgressBar.Visible = False

        timing.endTiming()

    End Sub

    ''' <summary>
    ''' First real-time stage. It resets m_panelOffset, adds the registration strip if needed, and
    ''' adds the SSRS rows only for a report server database.
    ''' </summary>
    Private Sub showRealTimeDatabaseOverviewPanel_1()

        Dim timing As New InstrumentationTiming
        timing.StartTiming("showRealTimeDatabaseOverviewPanel_1")

        Try
            If Not m_currentPanel Is Nothing Then

                Dim settings As New MyXmlSettingsFile
                m_panelOffset = 0
                layoutRegistrationPanelIfNeeded()

                ' The name test ignores case, so "ReportServer" matches. Or evaluates both sides,
                ' so the catalog probe still runs when the name already matched.
                If (m_databaseName.ToLower = "reportserver") Or isReportServerDatabase() Then

                    layoutSsrsPanel()

                End If

            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try

        timing.endTiming()

    End Sub

    ''' <summary>
    ''' Maps a bar's tooltip to a database sub node: "Duplicate Indexes" goes to "IndexDuplicates"
    ''' and "Unused Indexes" goes to "UnusedIndexes". Any other tooltip does nothing.
    ''' </summary>
    Private Sub showRealTimeDatabaseOverviewPanel_IndexesChart_Click(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
        Select Case tooltip
            Case "Duplicate Indexes"
                activateDatabaseSubNode("IndexDuplicates")

            Case "Unused Indexes"
                activateDatabaseSubNode("UnusedIndexes")

        End Select
    End Sub

    ''' <summary>
    ''' Keeps one open connection to the current database in m_sharedConnection. An existing
    ''' connection is reused only if its ConnectionString equals the string built here. Otherwise it
    ''' is closed and replaced, which happens for example after switching from database A to B. Open
    ''' throws on failure, and callers catch that and clear the field.
    ''' </summary>
    Private Sub checkSharedConnection()
        Dim lConnectionString As String = m_datasourceString & ";App=Database Health Monitor;database=" & m_databaseName & ";Pooling=false;"
        Dim sharedConnectionString As String

        If (Not m_sharedConnection Is Nothing) Then
            sharedConnectionString = m_sharedConnection.ConnectionString
            If (sharedConnectionString <> lConnectionString) Then
                m_sharedConnection.Close()
                m_sharedConnection = Nothing
            End If
        End If

        If (m_sharedConnection Is Nothing) Then
            m_sharedConnection = New SqlConnection(lConnectionString)
            m_sharedConnection.Open()
        End If
    End Sub
End Class
