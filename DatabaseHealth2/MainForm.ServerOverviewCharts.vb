' Builds the lower rows of the server overview screen and a per-database connections view. Each
' overview routine creates a new Panel, hands it to LayoutHorizontalPanel with the current
' m_layoutPanelOffset, then increments that shared offset so the next panel gets the next slot;
' call order therefore decides row order. Each panel holds either one full-width chart or a
' left/right pair of half-width charts, and the pairs get Resize handlers that keep the split as
' the panel changes size. Chart clicks lead to showLoading or showXmlReportLoading.
' showServerOverviewPanel_4 recreates the realtime instance charts, starts their background
' workers against m_datasourceString, then starts the overview thread.
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Form and User"
    ''' <summary>
    ''' Sets the progress bar to 90 and adds a row with CPU by Database on the left and Waits on the
    ''' right; any exception is logged through DebugMessages and the rest of the row is skipped.
    ''' </summary>
    Private Sub showServerOverviewPanel_3()
        Try
            Me.GenericProgressBar.Value = 90
            Dim newPanel As New Panel
            LayoutHorizontalPanel(m_currentPanel, newPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(newPanel, "", "CPUbyDatabase", 140)
            newPanel.Name = "TheCpuByDatabasePanel"

            Dim cpuByDatabaseChart As New HorizontalBars
            cpuByDatabaseChart.setTitle("CPU by Database")
            cpuByDatabaseChart.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            cpuByDatabaseChart.Name = "CPUByDatabaseChart"
            ' Left chart sits at x=3 with width Width/2 - 10; for a 1000-pixel panel that is 490
            ' pixels wide.
            setHalfPanelChartPosition(cpuByDatabaseChart, newPanel, 3)
            AddHandler cpuByDatabaseChart.ChartClicked, AddressOf cpuByDatabase_ChartClicked
            newPanel.Controls.Add(cpuByDatabaseChart)

            Dim waitByDatabaseChart As New HorizontalBars
            waitByDatabaseChart.setTitle("Waits")
            waitByDatabaseChart.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            waitByDatabaseChart.Name = "WaitsChart"
            ' The right chart's x is computed from the panel width at creation time, e.g. 497 for
            ' a 1000-pixel panel, so it does not follow later size changes by itself;
            ' realtimeWaitsPanelResize moves it.
            setHalfPanelChartPosition(waitByDatabaseChart, newPanel, newPanel.Width / 2 - 3)
            AddHandler waitByDatabaseChart.ChartClicked, AddressOf Waits_ChartClicked
            newPanel.Controls.Add(waitByDatabaseChart)

            ' The Resize handler finds both charts by the Name values set above, so those strings
            ' must stay in step with the handler.
            AddHandler newPanel.Resize, AddressOf realtimeWaitsPanelResize
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Ignores the click position and bar; every click opens the Waits XML report.
    ''' </summary>
    Private Sub Waits_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String)
        showXmlReportLoading("Waits")
    End Sub

    ''' <summary>
    ''' Re-splits the panel on every resize: both charts get Width/2 - 4 and the Waits chart moves
    ''' to Width/2 + 3, while the CPU chart keeps its left edge of 3. VB's / yields a Double that is
    ''' rounded when stored, so an 801-pixel panel gives 396.5 -&gt; 396 for the widths and 403.5
    ''' -&gt; 404 for the left edge.
    ''' </summary>
    Private Sub realtimeWaitsPanelResize(sender As Object, e As EventArgs)
        Dim senderPanel = DirectCast(sender, Panel)

        ' sender and c are Object here, so Controls, Name, Width and Left are resolved by late
        ' binding at run time.
        For Each c In sender.Controls
            If TypeOf c Is HorizontalBars Then
                If c.Name = "WaitsChart" Then
                    c.Width = senderPanel.Width / 2 - 4
                    c.Left = senderPanel.Width / 2 + 3
                End If
                If c.Name = "CPUByDatabaseChart" Then
                    c.Width = senderPanel.Width / 2 - 4
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Same two-chart row pattern as showServerOverviewPanel_3, pairing Database I/O on the left
    ''' with Databases by Size on the right.
    ''' </summary>
    Private Sub showServerOverviewPanel_DatabaseIO_and_Size()
        Try
            ' Database I/O and size
            Dim newPanel As New Panel
            LayoutHorizontalPanel(m_currentPanel, newPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(newPanel, "", "DatabaseIO", 140)
            newPanel.Name = "TheDatabaseIOPanel"

            Dim DatabaseIOChart As New HorizontalBars
            DatabaseIOChart.setTitle("Database I/O")
            DatabaseIOChart.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            DatabaseIOChart.Name = "DatabaseIOChart"
            setHalfPanelChartPosition(DatabaseIOChart, newPanel, 3)
            AddHandler DatabaseIOChart.ChartClicked, AddressOf DatabaseIO_ChartClicked
            newPanel.Controls.Add(DatabaseIOChart)

            Dim DatabaseBySizeChart As New HorizontalBars
            DatabaseBySizeChart.setTitle("Databases by Size")
            DatabaseBySizeChart.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            DatabaseBySizeChart.Name = "DatabaseBySizeChart"
            setHalfPanelChartPosition(DatabaseBySizeChart, newPanel, newPanel.Width / 2 - 3)
            AddHandler DatabaseBySizeChart.ChartClicked, AddressOf DatabaseBySize_ChartClicked
            newPanel.Controls.Add(DatabaseBySizeChart)

            AddHandler newPanel.Resize, AddressOf realtimeDatabaseIOPanelResize
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same split as realtimeWaitsPanelResize: DatabaseBySizeChart is moved to the right half,
    ''' DatabaseIOChart keeps x=3 and only has its width changed.
    ''' </summary>
    Private Sub realtimeDatabaseIOPanelResize(sender As Object, e As EventArgs)
        Dim senderPanel = DirectCast(sender, Panel)

        For Each c In sender.Controls
            If TypeOf c Is HorizontalBars Then
                If c.Name = "DatabaseBySizeChart" Then
                    c.Width = senderPanel.Width / 2 - 4
                    c.Left = senderPanel.Width / 2 + 3
                End If
                If c.Name = "DatabaseIOChart" Then
                    c.Width = senderPanel.Width / 2 - 4
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Every click opens the I/O By Database XML report, whatever bar was hit.
    ''' </summary>
    Private Sub DatabaseIO_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String)

        showXmlReportLoading("I/O By Database")
    End Sub

    Private Sub showServerOverviewPanel_DatabaseSize()
    End Sub

    ''' <summary>
    ''' Unlike the I/O chart, this goes through showLoading, so the click is also counted in the
    ''' report history.
    ''' </summary>
    Private Sub DatabaseBySize_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String)
        showLoading("DatabaseBySize", "Databases by Size")
    End Sub


    ''' <summary>
    ''' Places a full-width control: it starts at leftOffset, fills the rest of the panel width and
    ''' is 77 pixels high at y=1. With leftOffset 3 on a 1000-pixel panel the control is 997 wide.
    ''' The control is taken as Object and its members are late-bound.
    ''' </summary>
    Private Sub setPanelChartPosition(ByRef o As Object, ByVal p As Panel, Optional ByVal leftOffset As Integer = 140)
        o.Visible = True
        o.Location = New Point(leftOffset, 1)
        o.Size = New Size(p.Width - leftOffset, 77)
    End Sub

    ''' <summary>
    ''' Uses a fixed left edge of 200 and leaves a 10-pixel right margin, so a 1000-pixel panel
    ''' gives a 790-pixel chart; it is 85 high starting at y=-3.
    ''' </summary>
    Private Sub setPanelChartPostion(ByRef c As Chart, ByVal p As Panel)
        c.Visible = True
        c.Location = New Point(200, -3)
        c.Size = New Size(p.Width - 210, 85)
    End Sub

    ''' <summary>
    ''' Half-width placement: width is Width/2 - 10 whatever the offset, so callers pass 3 for the
    ''' left half and Width/2 - 3 for the right half.
    ''' </summary>
    Private Sub setHalfPanelChartPosition(ByRef o As Object, ByVal p As Panel, Optional ByVal leftOffset As Integer = 140)
        o.Visible = True
        o.Location = New Point(leftOffset, 1)
        o.Size = New Size(p.Width / 2 - 10, 77)
    End Sub

    ''' <summary>
    ''' Sets up a chart as a line chart on the "Date" and "Connections" members, clears the Y grid
    ''' dash style, anchors it on all sides, and adds it to the panel after positioning it with
    ''' setPanelChartPostion; errors are logged, not rethrown.
    ''' </summary>
    Private Sub configureRapidFireChart(ByRef c As Chart, xMember As String, yMember As String, ByRef p As Panel, name As String)
        Try
            configureLineChart(c, "Date", "Connections", True)
            c.ChartAreas(0).AxisY.MajorGrid.LineDashStyle = ChartDashStyle.NotSet
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            c.Name = name
            setPanelChartPostion(c, p)
            p.Controls.Add(c)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds four more rows: connections, page writes/reads as a pair, one-time-use queries, and
    ''' queries needing parameters. Each row has its own Try, so a failure in one row is logged and
    ''' the later rows are still built. Each realtime control field is disposed and cleared before a
    ''' new instance is made, so a repeat call does not leave the earlier instance alive.
    ''' </summary>
    Private Sub showServerOverviewPanel_4()
        Try
            Dim newPanel As Panel
            If Not m_realtimeConnectionsForInstance Is Nothing Then
                m_realtimeConnectionsForInstance.Dispose()
                m_realtimeConnectionsForInstance = Nothing
            End If
            newPanel = New Panel
            LayoutHorizontalPanel(m_currentPanel, newPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(newPanel, "", "ServerConnections", 140)
            newPanel.Name = "ServerConnectionsPanel"

            m_realtimeConnectionsForInstance = New RealtimeConnectionsForInstance
            m_realtimeConnectionsForInstance.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            m_realtimeConnectionsForInstance.Name = "RealtimeConnectionsForInstance"
            ' The control is added to the panel before setPanelChartPosition reads the panel width
            ' to size it.
            newPanel.Controls.Add(m_realtimeConnectionsForInstance)
            setPanelChartPosition(m_realtimeConnectionsForInstance, newPanel, 3)
            ' The worker starts only after the control is placed; the click handler is attached
            ' afterwards.
            m_realtimeConnectionsForInstance.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler m_realtimeConnectionsForInstance.ChartClicked, AddressOf realtimeConnectionsForInstance_ChartClicked
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        Try
            ' page writes
            If Not m_realtimePageWritesForInstance Is Nothing Then
                m_realtimePageWritesForInstance.Dispose()
                m_realtimePageWritesForInstance = Nothing
            End If
            ' Page writes and page reads share this one panel, writes on the left half and reads
            ' on the right.
            Dim newPanel As New Panel
            LayoutHorizontalPanel(m_currentPanel, newPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(newPanel, "", "PageWrites", 140)
            newPanel.Name = "PageWritesPanel"

            m_realtimePageWritesForInstance = New RealtimePageWritesForInstance
            m_realtimePageWritesForInstance.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            m_realtimePageWritesForInstance.Name = "realtimePageWritesForInstance"
            newPanel.Controls.Add(m_realtimePageWritesForInstance)
            setHalfPanelChartPosition(m_realtimePageWritesForInstance, newPanel, 3)
            m_realtimePageWritesForInstance.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler m_realtimePageWritesForInstance.ChartClicked, AddressOf realtimePageWritesForInstance_ChartClicked

            ' page reads
            If Not m_realtimePageReadsForInstance Is Nothing Then
                m_realtimePageReadsForInstance.Dispose()
                m_realtimePageReadsForInstance = Nothing
            End If
            m_realtimePageReadsForInstance = New RealtimePageReadsForInstance
            m_realtimePageReadsForInstance.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            m_realtimePageReadsForInstance.Name = "realtimePageReadsForInstance"
            newPanel.Controls.Add(m_realtimePageReadsForInstance)
            ' The reads chart's x comes from the panel width at this moment;
            ' realtimePageReadsForInstanceResize keeps it on the right half afterwards.
            setHalfPanelChartPosition(m_realtimePageReadsForInstance, newPanel, newPanel.Width / 2 - 3)
            m_realtimePageReadsForInstance.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler newPanel.Resize, AddressOf realtimePageReadsForInstanceResize
            AddHandler m_realtimePageReadsForInstance.ChartClicked, AddressOf realtimePageReadsForInstance_ChartClicked
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        Try
            If Not m_realtimeOnetimeUseForInstance Is Nothing Then
                m_realtimeOnetimeUseForInstance.Dispose()
                m_realtimeOnetimeUseForInstance = Nothing
            End If
            Dim newPanel As New Panel
            LayoutHorizontalPanel(m_currentPanel, newPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            ' This row and the next have one full-width control anchored on all sides with a fixed
            ' left edge, so they get no Resize handler; anchoring alone stretches them.
            addTitleToPanel(newPanel, "", "OneTime", 140)

            m_realtimeOnetimeUseForInstance = New RealtimeOnetimeUseForInstance
            m_realtimeOnetimeUseForInstance.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            newPanel.Controls.Add(m_realtimeOnetimeUseForInstance)
            setPanelChartPosition(m_realtimeOnetimeUseForInstance, newPanel, 3)
            m_realtimeOnetimeUseForInstance.StartThreadBackgroundWorker(m_datasourceString)


            AddHandler m_realtimeOnetimeUseForInstance.ChartClicked, AddressOf realtimeOnetimeUseForInstance_ChartClicked
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        Try
            If Not m_realtimeNeedsParametersForInstance Is Nothing Then
                m_realtimeNeedsParametersForInstance.Dispose()
                m_realtimeNeedsParametersForInstance = Nothing
            End If
            Dim newPanel As New Panel
            LayoutHorizontalPanel(m_currentPanel, newPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(newPanel, "", "ServerNeedsParams", 140)

            m_realtimeNeedsParametersForInstance = New RealtimeNeedsParametersForInstance
            m_realtimeNeedsParametersForInstance.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            newPanel.Controls.Add(m_realtimeNeedsParametersForInstance)
            setPanelChartPosition(m_realtimeNeedsParametersForInstance, newPanel, 3)
            m_realtimeNeedsParametersForInstance.StartThreadBackgroundWorker(m_datasourceString)

            AddHandler m_realtimeNeedsParametersForInstance.ChartClicked, AddressOf realtimeNeedsParametersForInstance_ChartClicked
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        Try
            ' Runs only after all the rows above have been attempted, with its own Try so a
            ' failure here is logged like the others.
            StartServerOverviewThread()
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
        ' Reached even when rows failed, because every step above catches and logs its own
        ' exceptions.
        GenericProgressBar.Visible = False
    End Sub

    ''' <summary>
    ''' Matches the two charts by type rather than by Name; TryCast after the TypeOf check gives
    ''' typed access to Width and Left.
    ''' </summary>
    Private Sub realtimePageReadsForInstanceResize(sender As Object, e As EventArgs)
        Dim senderPanel = DirectCast(sender, Panel)

        For Each c In sender.Controls
            If TypeOf c Is RealtimePageReadsForInstance Then
                Dim readsChart = TryCast(c, RealtimePageReadsForInstance)
                readsChart.Width = senderPanel.Width / 2 - 4
                readsChart.Left = senderPanel.Width / 2 + 3
            End If
            If TypeOf c Is RealtimePageWritesForInstance Then
                Dim writesChart = TryCast(c, RealtimePageWritesForInstance)
                writesChart.Width = senderPanel.Width / 2 - 4
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each of these click handlers ignores its arguments and passes a fixed page name and title to
    ''' showLoading.
    ''' </summary>
    Private Sub cpuByDatabase_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        showLoading("CPUByDatabase", "CPU by Database")
    End Sub

    Private Sub realtimeConnectionsForInstance_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        showLoading("ConnectionsByDatabase", "Connections by Database")
    End Sub

    Private Sub realtimePageWritesForInstance_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        showLoading("PageWritesByDatabase", "Page Writes by Database")
    End Sub

    Private Sub realtimePageReadsForInstance_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        showLoading("PageReadsByDatabase", "Page Reads by Database")
    End Sub

    Private Sub realtimeOnetimeUseForInstance_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        showLoading("OneTimeByDatabase", "One Time Use Queries by Database")
    End Sub

    Private Sub realtimeNeedsParametersForInstance_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        showLoading("NeedsParamsByDatabase", "Possible Queries Needing Params By Database")
    End Sub

    ''' <summary>
    ''' Counts the visit in the InstanceReportHistory setting, then switches the screen to a
    ''' please-wait view titled pageTitle and starts the timer with pageName. The history key comes
    ''' from the title, while the timer uses the page name.
    ''' </summary>
    Private Sub showLoading(ByVal pageName As String, ByVal pageTitle As String)
        ' A fresh settings object is read on each call, and the updated history line is written
        ' back through the same object.
        Dim settings As New MyXmlSettingsFile


        Dim dict As Dictionary(Of String, Integer) = GetDict(settings.GetValue("InstanceReportHistory", ""))

        Dim mappedPageName = pageTitle
        ' Strips the last seven characters, which assumes " By Day" ends the title: "Page Reads By
        ' Day" maps to "Page Reads".
        If pageTitle.Contains(" By Day") Then
            mappedPageName = pageTitle.Substring(0, pageTitle.Length - " By Day".Length)
        ElseIf pageTitle.Contains("Last DBCC CheckDB Known Good by Database") Then
            mappedPageName = "DBCC CheckDB"
        End If

        ' Only titles already in the history are counted; a title with no entry is neither added
        ' nor saved.
        If dict.ContainsKey(mappedPageName) Then
            dict(mappedPageName) = dict(mappedPageName) + 1
            settings.SetValue("InstanceReportHistory", GetLine(dict))
            settings.Save()
        End If

        hideAllPanelsShowTitle(pageTitle)

        showPleaseWait(pageTitle)

        goTimer(pageName, 50)
        ' The counter is zeroed right after the timer is started for this page.
        m_timerCount = 0
    End Sub

    ''' <summary>
    ''' Lists the sessions on master.dbo.sysprocesses that are connected to m_databaseName, with the
    ''' oldest last batch first, and replaces the current view with that list plus a pie chart. The
    ''' query and rows are loaded before the screen is touched, so an error or an empty result
    ''' leaves the existing layout in place.
    ''' </summary>
    Private Sub showConnectionsPanel()
        Dim thisQuery As New Query

        ' inititial loading
        startProgressBar()

        ' add listivew to form
        Dim connectionsListView As New EnhancedListView
        ' The list view is recorded as current before any rows are loaded.
        m_currentListView = connectionsListView
        connectionsListView.Name = "Connections"

        connectionsListView.MakeColumnHeaders("Row", 45, HorizontalAlignment.Left,
                        "spid", 45, HorizontalAlignment.Left,
                        "Hostname", 75, HorizontalAlignment.Left,
                        "Program", 230, HorizontalAlignment.Left,
                        "Library", 93, HorizontalAlignment.Center,
                        "Login", 93, HorizontalAlignment.Center,
                        "Login Time", 135, HorizontalAlignment.Center,
                        "Last Batch", 135, HorizontalAlignment.Center)

        Try
            ' The database name is bound as the @dbName parameter, not built into the text; rtrim
            ' trims the padding of the fixed-width text columns before display.
            Dim sqlString As String =
            <code><![CDATA[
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
]]></code>.Value

            ' The shared connection is checked before the command is built on it.
            checkSharedConnection()
            Dim tsql_cmd As New SqlCommand(sqlString, m_sharedConnection)

            ' insert query parameters into sql
            thisQuery.setQueryParamVarchar(tsql_cmd, "@dbName", m_databaseName)

            Dim reader As SqlDataReader
            reader = thisQuery.WrapExecuteReader(tsql_cmd, 90)

            Dim rowIndex As Integer = 0
            While reader.Read

                rowIndex += 1

                ' The row number comes first, then spid and the trimmed columns; program names
                ' have "Microsoft SQL Server Management Studio" shortened to "SSMS", and the
                ' remaining slots are filled with empty strings.
                connectionsListView.AddRow(8, rowIndex.ToString, reader("spid"), reader("hostname"), reader("program_name").Replace("Microsoft SQL Server Management Studio", "SSMS"), reader("net_library"), reader("loginame"), reader("login_time").ToString, reader("last_batch").ToString, "", "", "", "", "")


            End While
            ' The reader is closed before the empty-result check, so the early exit below does not
            ' leave it open on the shared connection.
            reader.Close()

            ' With no rows, a message is shown and the method exits before any existing list views
            ' or charts are removed.
            If rowIndex = 0 Then
                showNoneFoundMessage("There are no connections to this database.", "")
                FinishProgressBar()
                Exit Sub
            End If

            ' Columns 1 to 7 are fitted to their content, while the Row column keeps its fixed
            ' 45-pixel width.
            connectionsListView.resizeColumnBestFit(1)
            connectionsListView.resizeColumnBestFit(2)
            connectionsListView.resizeColumnBestFit(3)
            connectionsListView.resizeColumnBestFit(4)
            connectionsListView.resizeColumnBestFit(5)
            connectionsListView.resizeColumnBestFit(6)
            connectionsListView.resizeColumnBestFit(7)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Exit Sub
        End Try

        ' The backup handler is detached before the combo items are cleared and reselected,
        ' because Items.Clear and setting SelectedIndex both raise SelectedIndexChanged.
        RemoveHandler FilterComboBox.SelectedIndexChanged, AddressOf showBackupPanel_SelectedIndexChanged
        FinishProgressBar()
        removeAllListViewsAndCharts()

        Dim pieChart As New PieChart
        ControlsAddGenericChart(pieChart, 0)

        ' construct screen layout
        hideAllPanelsShowOneListView(connectionsListView, "Connections to " & m_databaseName)

        FilterComboBox.Items.Clear()
        FilterComboBox.Items.Add("Host")
        FilterComboBox.Items.Add("Program")
        FilterComboBox.Items.Add("Library")
        FilterComboBox.Items.Add("Login")
        FilterComboBox.SelectedIndex = 0
        FilterComboBox.Visible = True
        ' The connections handler is attached only after SelectedIndex is set to 0, so that change
        ' does not fire it; instead the chart is filled directly with "Host", which matches index
        ' 0.
        AddHandler FilterComboBox.SelectedIndexChanged, AddressOf showConnectionsPanel_SelectedIndexChanged

        ' populate chart
        fillConnectionsChart("Host")

        ' add doubleclick handler
        AddHandler connectionsListView.DoubleClick, AddressOf showConnectionsListView_DoubleClick
        ' Right clicks on the list open the session context menu handled below.
        AddHandler connectionsListView.MouseClick, AddressOf showConnectionsMouseClick

    End Sub

    ''' <summary>
    ''' On a right click, adds a "Kill Session" item tagged -1 to the list view's popup menu, wires
    ''' it to showConnectionsMouseClickMenuClick, and shows the menu at the click point; other
    ''' buttons are ignored.
    ''' </summary>
    Private Sub showConnectionsMouseClick(sender As EnhancedListView, e As MouseEventArgs)

        If e.Button = MouseButtons.Right Then
            Dim contextMenuStrip = sender.getPopupContextMenuStrip

            Dim newItem = contextMenuStrip.Items.Add("Kill Session")
            newItem.Tag = -1
            AddHandler newItem.Click, AddressOf showConnectionsMouseClickMenuClick

            contextMenuStrip.Show(sender, e.Location)
        End If
    End Sub

#End Region


End Class
