' Builds the per-database Connections, Plan Cache and Statistics views of the main form, plus the
' entry points for two historic IO and TempDB panels. Each view runs a query over
' m_sharedConnection through Query.WrapExecuteReader and fills an EnhancedListView and/or a
' PieChart. The list is then handed to hideAllPanelsShowOneListView or kept as m_currentListView.
' Row handlers read the selected item's sub-items by fixed position, so column order in the fill
' code and the click handlers must stay in step. The connections chart re-arms a timed refresh
' after each successful fill. The statistics view keeps m_showStatisticsAllDatabases across
' rebuilds and adds a mini toolbar whose buttons toggle that flag or produce an update script.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports DatabaseHealthComponents
Imports System.Xml.Linq

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Context-menu handler for the connections list. Only the item whose Tag is -1 acts here, as
    ''' the kill command, and other tags fall through with no effect.
    ''' </summary>
    Private Sub showConnectionsMouseClickMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim clickedMenu As ToolStripMenuItem
        clickedMenu = sender

        If CInt(clickedMenu.Tag) = -1 Then
            Dim spid As Integer
            ' Column 1 holds the spid because fillConnectionsGrid writes reader column 6 (spid)
            ' right after the row number.
            spid = m_currentListView.SelectedItems(0).SubItems(1).Text
            If MessageBox.Show("Are you sure you want to kill session #" + spid.ToString + "?", "Kill Session", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                Dim database As Database
                database = New Database(m_datasourceString, m_databaseName)
                database.killSpid(spid)
                ' Only the confirmed row is removed locally, without a re-query, so the rest of
                ' the list keeps its positions and timestamps.
                m_currentListView.SelectedItems(0).Remove()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Opens the advisor for the selected session's spid (sub-item 1), then rebuilds the whole
    ''' panel once the modal dialog closes, so any change made there is shown.
    ''' </summary>
    Private Sub showConnectionsListView_DoubleClick(sender As Object, e As EventArgs)
        ConnectionAdvisor.ShowDialog(m_datasourceString, m_databaseName, m_currentListView.SelectedItems(0).SubItems(1).Text)
        showConnectionsPanel()
    End Sub


    ''' <summary>
    ''' Reads the refresh period in seconds from the XML settings and falls back to defaultInterval
    ''' when the setting is missing or empty. StringHelper reduces the value to an Int32, which is
    ''' scaled by 1000 for goTimer. The default of 60 therefore becomes 60000.
    ''' </summary>
    Private Sub RefreshPanelOnInterval(panel As String, settingName As String, defaultInterval As String)
        Dim intSetting As Integer

        Dim myXml As New MyXmlSettingsFile()
        Dim refreshInterval As String
        refreshInterval = myXml.GetValue(settingName, "")
        If Len(refreshInterval) = 0 Then
            refreshInterval = defaultInterval.ToString
        End If
        Dim strHelper As New StringHelper
        intSetting = strHelper.NumbersOnlyAsInt32(refreshInterval)
        goTimer(panel, intSetting * 1000)

    End Sub

    ''' <summary>
    ''' Fills m_currentListView with one row per session connected to m_databaseName, oldest
    ''' last_batch first. Failures are only reported through DebugMessages, leaving the list cleared
    ''' or partly filled.
    ''' </summary>
    Private Sub fillConnectionsGrid(type As String)
        Try
            ' Both operands of And are evaluated, so m_databaseName must not be Nothing even when
            ' there is no list view.
            If m_currentListView IsNot Nothing And m_databaseName.Length > 0 Then
                Dim xCode As XElement = <code><![CDATA[
SELECT rtrim(hostname) as hostname, 
	   rtrim(program_name) as program_name, 
	   rtrim(net_library) as net_library, 
	   rtrim(loginame) as loginame, 
	   login_time, 
	   last_batch,
	   spid
  FROM master.dbo.sysprocesses sp
 INNER JOIN master.dbo.sysdatabases sd on sd.dbid = sp.dbid
 WHERE name = @dbName
 ORDER BY last_batch asc  
OPTION (RECOMPILE);-- DatabaseHealth
]]></code>

                Dim strSQL As String
                strSQL = xCode.Value

                Dim query As New Query
                Dim i As Integer
                Dim reader As SqlDataReader
                Dim Cmd As SqlCommand
                ' The list is cleared before the query runs, so an exception later leaves it empty
                ' rather than stale.
                m_currentListView.Items.Clear()

                checkSharedConnection()

                Cmd = New SqlCommand(strSQL, m_sharedConnection)
                query.setQueryParamVarchar(Cmd, "@dbName", m_databaseName)
                reader = query.WrapExecuteReader(Cmd, 90)

                i = 0
                Do While reader.Read

                    i = i + 1
                    ' Row layout: running number, spid, host, program, net library, login, login
                    ' time, last batch, then blank padding. Program names equal to the full
                    ' Management Studio name are shortened to SSMS to keep the column narrow.
                    m_currentListView.AddRow(8, i.ToString, reader.Item(6), reader.Item(0), reader.Item(1).Replace("Microsoft SQL Server Management Studio", "SSMS"), reader.Item(2), reader.Item(3), reader.Item(4).ToString, reader.Item(5).ToString, "", "", "", "", "")

                Loop
                reader.Close()
                ' Column 0 (row number) is left at its existing width, and columns 1 to 7 are
                ' fitted to the data just loaded.
                m_currentListView.resizeColumnBestFit(1)
                m_currentListView.resizeColumnBestFit(2)
                m_currentListView.resizeColumnBestFit(3)
                m_currentListView.resizeColumnBestFit(4)
                m_currentListView.resizeColumnBestFit(5)
                m_currentListView.resizeColumnBestFit(6)
                m_currentListView.resizeColumnBestFit(7)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Draws a pie of the top 16 values of one sysprocesses column for this database, chosen by
    ''' type. The connection count of each value sets its slice size.
    ''' </summary>
    Private Sub fillConnectionsChart(type As String)
        Dim strSQL As String
        Dim query As Query
        Dim reader As SqlDataReader
        Dim Cmd As SqlCommand
        Dim pointCount As Integer
        Try

            ' The <SearchColumn> token appears in both the select list and GROUP BY, and Replace
            ' swaps every occurrence, so both stay the same column.
            Dim xCode As XElement = <code><![CDATA[
SELECT top 16 rtrim(<SearchColumn>), count(1) as numCount
  FROM master.dbo.sysprocesses 
 INNER join master.dbo.sysdatabases on master.dbo.sysdatabases.dbid = master.dbo.sysprocesses.dbid
 WHERE name = @dbName
 GROUP BY <SearchColumn>
 ORDER BY COUNT(1) DESC
OPTION (RECOMPILE);-- DatabaseHealth
]]></code>

            strSQL = xCode.Value

            query = New Query()

            Select Case type
                Case "Host" : strSQL = strSQL.Replace("<SearchColumn>", "hostname")
                Case "Program" : strSQL = strSQL.Replace("<SearchColumn>", "program_name")
                Case "Library" : strSQL = strSQL.Replace("<SearchColumn>", "net_library")
                Case "Login" : strSQL = strSQL.Replace("<SearchColumn>", "loginame")
                ' An unrecognised type returns before the old chart is removed or a refresh is
                ' scheduled, so the current display stays untouched.
                Case Else
                    Return
            End Select

            Dim name As String
            checkSharedConnection()

            ' The previous chart is taken off the form before the new one is built, so repeated
            ' timed refreshes don't stack charts.
            If m_currentChart IsNot Nothing Then
                Me.Controls.Remove(m_currentChart)
                m_currentChart = Nothing
            End If

            Dim ChartAdded As New PieChart()

            Cmd = New SqlCommand(strSQL, m_sharedConnection)
            query.setQueryParamVarchar(Cmd, "@dbName", m_databaseName)
            reader = query.WrapExecuteReader(Cmd, 90)
            pointCount = 0
            Do While reader.Read

                name = reader.Item(0)
                ' Blank values (an empty host, say) get the label "null" so the slice still has a
                ' readable name.
                If name = "" Then
                    name = "null"
                End If
                ' The label combines name and count. For host "APP1" with 3 connections it reads
                ' "APP1 (3)", because proper-casing a digit string leaves it as is.
                ChartAdded.setChartPoint(reader.Item(1), name, name + " (" + StrConv(reader.Item(1).ToString, vbProperCase) + ")")

                pointCount += 1

            Loop
            reader.Close()

            ControlsAddGenericChart(ChartAdded, 0)

            setCurrentPanelSize()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            ' Leaving here skips RefreshPanelOnInterval, so a failed fill stops the periodic
            ' refresh until the panel is shown again.
            Exit Sub
        End Try

        ' The integer 60 is converted to the String parameter, giving a 60-second default when the
        ' setting is absent.
        RefreshPanelOnInterval("RefreshConnectionsPanel", "ConnectionsRefreshInterval", 60)

    End Sub

    ''' <summary>
    ''' Uses the filter combo's selection as the chart type, or "Host" when nothing is selected. The
    ''' chart is redrawn only while the combo is visible, while the grid is refilled every time.
    ''' </summary>
    Private Sub RefreshConnectionsPanel()
        Dim type As String = "Host"
        If FilterComboBox.SelectedItem IsNot Nothing Then
            type = FilterComboBox.SelectedItem.ToString
        End If
        If type.Length > 0 AndAlso FilterComboBox.Visible Then
            fillConnectionsChart(type)
        End If

        fillConnectionsGrid(type)
    End Sub

    ''' <summary>
    ''' The combo is cast but not otherwise used, and any selection change simply reruns the full
    ''' refresh.
    ''' </summary>
    Private Sub showConnectionsPanel_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim combo As ComboBox
        combo = sender
        RefreshConnectionsPanel()
    End Sub

    ''' <summary>
    ''' Clearing the tree selection first keeps this server-level page from looking tied to a
    ''' database node. Building ServerConnectionsByDatabase with this form and a Database for the
    ''' current server and database is the only work between starting and finishing the progress
    ''' bar.
    ''' </summary>
    Private Sub showServerConnectionsByDatabasePanel()

        Tree.SelectedNode = Nothing
        startProgressBar()

        Dim database As Database
        database = New Database(m_datasourceString, m_databaseName)
        Dim page = New ServerConnectionsByDatabase(Me, database)

        FinishProgressBar()
    End Sub

    Private Sub showPlanCache()
        ' Stopping Timer1 and clearing m_timerMode before the page is built keeps a timed refresh
        ' set up by an earlier panel from firing while the plan cache is shown.
        Timer1.Enabled = False
        m_timerMode = ""
        Dim database As Database
        database = New Database(m_datasourceString, m_databaseName)
        Dim page = New PlanCache(Me, database)
    End Sub

    ''' <summary>
    ''' The database name must be set before the sub-node is activated, because the activated view
    ''' reads m_databaseName.
    ''' </summary>
    Public Sub NavigateToPlanCacheFor(databaseName As String)
        m_databaseName = databaseName
        activateDatabaseSubNode("PlanCache")
    End Sub


    ''' <summary>
    ''' Lists up to 500 cached plans for the current database, largest first, in a grid and a pie
    ''' chart. Databases below compatibility level 90 (80, for example) get a message instead of the
    ''' query.
    ''' </summary>
    Private Sub showPlanCachePanel()
        Dim query As New Query
        Dim databaseObject As New Database(m_datasourceString, m_databaseName)
        If databaseObject.getCompatibilityLevel < 90 Then
            removeAllListViewsAndCharts()
            showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.", "")
            Exit Sub
        End If

        removeAllListViewsAndCharts()
        startProgressBar()
        Dim itemCount As Integer

        itemCount = 0
        Dim ListViewAdded As New EnhancedListView
        Dim ChartAdded As New PieChart
        ListViewAdded.Name = "PlanCacheListView"
        ListViewAdded.MakeColumnHeaders("Row", 45, HorizontalAlignment.Left _
                                        , "Use Count", 100, HorizontalAlignment.Center _
                                        , "Ref Count", 100, HorizontalAlignment.Center _
                                        , "Type", 100, HorizontalAlignment.Center _
                                        , "Object Type", 90, HorizontalAlignment.Center _
                                        , "Size", 70, HorizontalAlignment.Center _
                                        , "Query", 100, HorizontalAlignment.Left _
                                        )
        Try
            GenericProgressBar.Value = 15
            checkSharedConnection()

            ' Statements carrying the tool's own "-- DatabaseHealth" or "-- DBHealth" markers are
            ' filtered out so its queries don't fill the report. Pages are cast to BIGINT before
            ' multiplying by 8192 because an INT product would overflow: 300000 pages is
            ' 2,457,600,000 bytes, above the INT maximum.
            Dim xCode As XElement = <code><![CDATA[
SELECT top 500 UseCounts, RefCounts,CacheObjtype, ObjType, DB_NAME(dbid) as DatabaseName, SQL, CAST(pagesused AS BIGINT) * 8192 AS sqlbytes
  FROM sys.syscacheobjects
 WHERE dbid = db_id()
   AND SQL not like '%-- DatabaseHealth%'
   AND SQL not like '%-- DBHealth%'
 ORDER BY dbid, pagesused desc; -- DatabaseHealth  
]]></code>

            Dim strSQL As String
            strSQL = xCode.Value

            Dim Cmd As New SqlCommand(strSQL, m_sharedConnection)
            ' The statement filters on db_id() rather than @dbName, so the rows follow the
            ' connection's current database.
            query.setQueryParamVarchar(Cmd, "@dbName", m_databaseName)

            Dim reader As SqlDataReader
            GenericProgressBar.Value = 20
            reader = query.WrapExecuteReader(Cmd, 90)
            GenericProgressBar.Value = 50
            ' Sub-item positions here set what the double-click handler reads: index 6 is the SQL
            ' text.
            Do While reader.Read

                itemCount += 1

                Dim Item As New ListViewItem
                Item.Text = itemCount.ToString
                Item.SubItems.Add(reader.Item(0).ToString) 'use Count
                Item.SubItems.Add(reader.Item(1).ToString)
                Item.SubItems.Add(reader.Item(2)) 'CacheObjType
                Item.SubItems.Add(reader.Item(3)) 'ObjType
                Item.SubItems.Add(NumberFormatter.BytesAsString(reader.Item(6))) 'Size in bytes
                Item.SubItems.Add(reader.Item(5)) 'SQL

                ListViewAdded.Items.Add(Item)

                ' Each slice is sized by bytes and carries the SQL text, with the row number as
                ' its label, so slices line up with grid rows.
                ChartAdded.setChartPoint(reader.Item(6), reader.Item(5), itemCount.ToString())
            Loop
            reader.Close()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            ' On failure the method leaves before FinishProgressBar and before any list or chart
            ' is added to the form.
            Exit Sub
        End Try

        FinishProgressBar()

        If itemCount = 0 Then
            showNoneFoundMessage("There are no plans cached for this database.", "")
            Exit Sub
        End If


        ' Columns 1 and 2 (use and ref counts) are fitted to their headers, and column 6 (query
        ' text) is then fitted to its content.
        ListViewAdded.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 1, 2, -1, -1, -1)
        ListViewAdded.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 6, -1, -1, -1, -1)
        AddHandler ChartAdded.ChartClicked, AddressOf PlanCachePanelChartClicked
        AddHandler ListViewAdded.DoubleClick, AddressOf PlanCachePanelListView_DoubleClick
        ControlsAddGenericChart(ChartAdded, 0)

        hideAllPanelsShowOneListView(ListViewAdded, "Plan Cache for " + m_databaseName)

    End Sub

    ''' <summary>
    ''' Opens the full statement text from sub-item 6 of the selected row in the query dialog.
    ''' </summary>
    Private Sub PlanCachePanelListView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        genericShowQuery.ShowDialog(m_datasourceString, m_databaseName, m_currentListView.SelectedItems(0).SubItems(6).Text, "Query Advisor", False)
    End Sub
    ''' <summary>
    ''' A slice click hands the chart's tooltip text to the query dialog as the statement to show.
    ''' </summary>
    Private Sub PlanCachePanelChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        genericShowQuery.ShowDialog(m_datasourceString, m_databaseName, tooltip, "Query Advisor", False)
    End Sub

    ''' <summary>
    ''' Creates the toolbar panel and stores it in m_miniToolbarPanel, which showStatisticsPanel
    ''' fills with buttons right after this call. setCurrentPanelSize then lays it out with the
    ''' current panel.
    ''' </summary>
    Private Sub addMiniToolBar()
        Dim panel As New Panel
        panel.Name = "Toolbar"
        panel.AutoScroll = False
        panel.Visible = True
        m_miniToolbarPanel = panel
        Me.Controls.Add(panel)
        setCurrentPanelSize()

    End Sub
    ''' <summary>
    ''' Lists statistics health for the current database, or for every database when
    ''' m_showStatisticsAllDatabases is set. Reader columns are: 0 database, 1 table, 2 index, 3
    ''' last updated, 4 state, 5 rows, 6 modification count.
    ''' </summary>
    Private Sub showStatisticsPanel()
        Dim query As New Query
        removeAllListViewsAndCharts()
        startProgressBar()
        Dim itemCount As Integer

        itemCount = 0
        Dim ListViewAdded As New EnhancedListView
        ListViewAdded.Name = "StatisticsListView"
        ListViewAdded.MakeColumnHeaders("Database", 120, HorizontalAlignment.Left _
, "Table Name", 200, HorizontalAlignment.Left _
, "Index Name", 200, HorizontalAlignment.Left _
, "Last Updated", 105, HorizontalAlignment.Center _
, "Rows", 95, HorizontalAlignment.Center _
, "Information", 170, HorizontalAlignment.Center _
, "Row Mod Count", 90, HorizontalAlignment.Center _
)
        Try

            checkSharedConnection()

            Dim strSQL As String = ""
            If m_showStatisticsAllDatabases Then
                strSQL = My.Resources.tsqlStatisticsAllDatabases
            Else
                strSQL = My.Resources.tsqlStatistics
            End If

            Dim Cmd As New SqlCommand(strSQL, m_sharedConnection)

            Dim reader As SqlDataReader
            reader = query.WrapExecuteReader(Cmd, 90)
            Do While reader.Read

                itemCount += 1
                ' The bar moves one step per 20 rows and stops being updated from 2000 rows on. At
                ' 60 rows it shows 3.
                If itemCount / 20 < 100 Then
                    GenericProgressBar.Value = itemCount / 20
                End If
                Dim item As New ListViewItem
                item.Text = reader(0)
                item.SubItems.Add(reader(1))
                item.SubItems.Add(reader(2))

                ' A last-updated date is shown only when the state is above 0, since state 0 means
                ' no statistics exist.
                If reader(4) > 0 Then
                    item.SubItems.Add(reader(3))
                Else
                    item.SubItems.Add("")
                End If

                item.SubItems.Add(reader(5).ToString()) 'number of rows
                ' An empty table overrides the state text, because statistics on zero rows need no
                ' update.
                If reader(5) = 0 Then
                    item.SubItems.Add("Now rows in the table. No need for stats.")
                Else
                    Select Case reader(4)
                        Case 0 : item.SubItems.Add("No statistics - need to update")
                        Case 1 : item.SubItems.Add("Old statistics - need to update")
                        Case 2 : item.SubItems.Add("No rows changed - no need to update")
                        Case 99 : item.SubItems.Add("Looking Fine")
                    End Select
                End If
                item.SubItems.Add(reader(6))
                ' The numeric state is added last, at sub-item 7, where
                ' StatisticsListView_DoubleClick reads it.
                item.SubItems.Add(reader(4)) '--statistic state

                ListViewAdded.Items.Add(item)

            Loop
            reader.Close()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try

        FinishProgressBar()

        ListViewAdded.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 3, 5, -1, -1, -1)
        AddHandler ListViewAdded.DoubleClick, AddressOf StatisticsListView_DoubleClick
        hideAllPanelsShowOneListView(ListViewAdded, "Statistics for " + m_databaseName)

        ' The toolbar is added after the list view is placed. The update-script button appears
        ' only when rows were found, but the scope toggle is always offered.
        addMiniToolBar()
        If itemCount > 0 Then
            Dim btnScriptUpdate As New Button
            btnScriptUpdate.Name = "btnScriptUpdate"
            btnScriptUpdate.Text = "Create Script to Update All"
            btnScriptUpdate.BackColor = Color.LightGray
            btnScriptUpdate.Top = 0
            btnScriptUpdate.Left = 0
            btnScriptUpdate.Height = 25
            btnScriptUpdate.Width = 180
            m_miniToolbarPanel.Controls.Add(btnScriptUpdate)
            AddHandler btnScriptUpdate.Click, AddressOf btnScriptUpdate_click
        End If

        Dim btnScriptShowForAllDatabases As New Button
        btnScriptShowForAllDatabases.Name = "btnScriptShowForAllDatabases"
        ' The toggle caption names the scope that a click will switch to, not the one currently
        ' shown.
        If m_showStatisticsAllDatabases Then
            btnScriptShowForAllDatabases.Text = "Show for just this database"
        Else
            btnScriptShowForAllDatabases.Text = "Show for all databases on this instance"
        End If
        btnScriptShowForAllDatabases.BackColor = Color.LightGray
        btnScriptShowForAllDatabases.Top = 0
        btnScriptShowForAllDatabases.Left = 200
        btnScriptShowForAllDatabases.Height = 25
        btnScriptShowForAllDatabases.Width = 280
        m_miniToolbarPanel.Controls.Add(btnScriptShowForAllDatabases)
        AddHandler btnScriptShowForAllDatabases.Click, AddressOf btnScriptShowForAllDatabases_click


    End Sub

    Private Sub btnScriptShowForAllDatabases_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ' Flipping the flag before rebuilding makes showStatisticsPanel load the other
            ' resource query. The rebuild also creates a new toggle button labelled from the flag.
            m_showStatisticsAllDatabases = Not m_showStatisticsAllDatabases
            Dim btn As Button = sender
            If m_showStatisticsAllDatabases Then
                btn.Text = "Show for just this database"
            Else
                btn.Text = "Show for all databases on this instance"
            End If
            showStatisticsPanel()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub


    Private Sub btnScriptUpdate_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            checkSharedConnection()
            ' Switching the shared connection to m_databaseName makes the single-database script
            ' query run against the database being viewed.
            m_sharedConnection.ChangeDatabase(m_databaseName)
            Dim strSQL As String = ""
            If m_showStatisticsAllDatabases Then
                strSQL = My.Resources.tsqlStatisticsRebuildAllDatabases
            Else
                strSQL = My.Resources.tsqlStatisticsRebuildAll
            End If

            Dim Cmd As New SqlCommand(strSQL, m_sharedConnection)

            Dim query As New Query
            Dim reader As SqlDataReader
            reader = query.WrapExecuteReader(Cmd, 90)
            ' Only the first column of the first row is used as the script. It is shown for review
            ' in the query dialog, not executed.
            If reader.Read Then
                Dim strScript As String = ""
                If Not m_showStatisticsAllDatabases Then
                    ' For a single database the script is prefixed with a USE statement, with "]"
                    ' doubled inside the brackets, so a database named a]b becomes [a]]b].
                    strScript = strScript + "use [" + m_databaseName.Replace("]", "]]") + "];" + vbCrLf
                End If
                strScript = strScript + reader(0).ToString
                genericShowQuery.ShowDialog(m_datasourceString, m_databaseName, strScript, "Statistics Script", False)
            End If
            reader.Close()

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub
    Private Sub StatisticsListView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Passes table, index, statistic state and row count from the selected row.
        StatisticsAdvisor.ShowDialog(New Database(m_datasourceString, m_databaseName), m_currentListView.SelectedItems(0).SubItems(1).Text, m_currentListView.SelectedItems(0).SubItems(2).Text, m_currentListView.SelectedItems(0).SubItems(7).Text, m_currentListView.SelectedItems(0).SubItems(4).Text)
        ' The panel is rebuilt after the advisor closes so changed statistics show their new
        ' state.
        showStatisticsPanel()
    End Sub

    ''' <summary>
    ''' When isDatabaseOnline reports the database as online, the shared history connection is
    ''' opened if needed and the historic IO view is loaded under the key "IOByDatabaseHistoric".
    ''' Otherwise a panel with the same name shows a not-configured notice.
    ''' </summary>
    Private Sub showIOByHourHistoricPanel()

        removeAllListViewsAndCharts()

        Dim databaseName As String
        Dim node As TreeNode = Nothing
        databaseName = m_databaseName
        If isDatabaseOnline(databaseName, node) Then

            connectSharedHistoryConnectionIfNotConnected()
            showLoading("IOByDatabaseHistoric", "IO By Hour For Database")
        Else
            Dim Panel As New Panel
            Panel.Name = "IOByDatabaseHistoric"
            m_currentPanel = Panel
            Panel.Visible = True
            Me.Controls.Add(Panel)
            setCurrentPanelSize()
            addServerStatToPanel(Panel, 25, 200, 20, 400, "Historic Reporting Not Yet Configured.", "", 1)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same path as the IO view, with "TempDBHeatMapHistoric" as both the loading key
    ''' and the fallback panel name, so either outcome is found by that name.
    ''' </summary>
    Private Sub showTempDBByHourHistoricPanel()
        removeAllListViewsAndCharts()

        Dim databaseName As String
        Dim node As TreeNode = Nothing
        databaseName = m_databaseName
        If isDatabaseOnline(databaseName, node) Then

            connectSharedHistoryConnectionIfNotConnected()
            showLoading("TempDBHeatMapHistoric", "TempDB Use By Hour For Database")

        Else
            Dim Panel As New Panel
            Panel.Name = "TempDBHeatMapHistoric"
            m_currentPanel = Panel
            Panel.Visible = True
            Me.Controls.Add(Panel)
            setCurrentPanelSize()
            addServerStatToPanel(Panel, 25, 200, 20, 400, "Historic Reporting Not Yet Configured.", "", 1)
        End If
    End Sub
End Class
