' Builds the historic-reporting part of the main window: splitter and resize handling, helpers
' that add one chart area and one series to a chart, and a single shared connection to the
' DBHealthHistory database. connectSharedHistoryConnectionIfNotConnected owns
' m_sharedHistoryConnection, and most other methods here read it directly. It skips reconnecting
' when the same connection string failed within the last 300 seconds, using
' m_lastFailedHistoricConnection and m_lastFailedHistoricTime. The overview page is built in
' steps: showHistoricDatabaseOverviewPanel clears the view and schedules
' showHistoricDatabaseOverviewPanel_1 by name, and the _1 and _2 steps each add titled panels
' whose grids load on background workers. Each panel takes the next slot given by
' m_layoutPanelOffset.
Imports System.Data.SqlClient


Imports System.Math
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    'works around setups where the connected name differs from the reported server name.  It maps eg 'global' to the actual server name, so that data collected against an internal IP can be associated
    'with the server name that is reported for display.

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Recomputes the layout from the new form size; the sizer drag below calls the same method
        ' after changing m_treeWidth.
        setCurrentPanelSize()
    End Sub


    ''' <summary>
    ''' Adds a new ChartArea and Series named "ChartArea1" and "Series1" to the chart and binds them
    ''' to data-source columns, so the chart should not already hold an area or series with those
    ''' names.
    ''' </summary>
    Public Sub configureStackedColumnChart(ByRef c As Chart, ByVal xMember As String, ByVal yMember As String,
                                              Optional ByVal b3dEnabled As Boolean = True)
        Dim chartArea1 As New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim series1 As New System.Windows.Forms.DataVisualization.Charting.Series()

        chartArea1.Name = "ChartArea1"
        ' When the flag is false, Enable3D is not touched and the area keeps its default flat
        ' style.
        If b3dEnabled Then
            chartArea1.Area3DStyle.Enable3D = True
        End If
        chartArea1.AxisX.Enabled = AxisEnabled.True
        ' VariableCount lets the chart choose the label interval from the space available, so long
        ' date ranges don't crowd the axis.
        chartArea1.AxisX.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.VariableCount
        c.ChartAreas.Add(chartArea1)
        c.Location = New System.Drawing.Point(1, 1)
        c.Name = ("Chart1")
        series1.ChartArea = "ChartArea1"
        series1.ChartType = SeriesChartType.StackedColumn
        series1.Name = "Series1"
        c.Series.Add(series1)
        ' Height is set again at the end, so the final size is 2000 by 600.
        c.Size = New System.Drawing.Size(2000, 1000)
        c.TabIndex = 0
        c.Text = "Chart1"

        ' XValueMember and YValueMembers name columns of the chart's DataSource, and points are
        ' created only when that source is bound.
        c.Series("Series1").XValueMember = xMember

        c.Series("Series1").YValueMembers = yMember

        c.Visible = True
        c.Height = 600
    End Sub
    ''' <summary>
    ''' Same setup as the column chart but with stacked bars, a hidden X axis and a final size of
    ''' 800 by 300.
    ''' </summary>
    Public Sub configureStackedBarChart(ByRef c As Chart, ByVal xMember As String, ByVal yMember As String,
                                              Optional ByVal b3dEnabled As Boolean = True)
        Dim chartArea1 As New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim series1 As New System.Windows.Forms.DataVisualization.Charting.Series()

        chartArea1.Name = "ChartArea1"
        If b3dEnabled Then
            chartArea1.Area3DStyle.Enable3D = True
        End If
        ' In a bar chart the X axis is the vertical category axis, so disabling it removes the
        ' category labels beside the bars.
        chartArea1.AxisX.Enabled = AxisEnabled.False
        c.ChartAreas.Add(chartArea1)
        c.Location = New System.Drawing.Point(13, 13)
        c.Name = "Chart1"
        series1.ChartArea = "ChartArea1"
        series1.ChartType = SeriesChartType.StackedBar
        series1.Name = "Series1"
        c.Series.Add(series1)
        c.Size = New System.Drawing.Size(800, 400)
        c.TabIndex = 0
        c.Text = "Chart1"

        c.Series("Series1").XValueMember = xMember
        c.Series("Series1").YValueMembers = yMember
        c.Visible = True
        c.Height = 300
    End Sub


    ''' <summary>
    ''' Sets up a flat single-series line chart bound to the given columns, with a final size of 800
    ''' by 300.
    ''' </summary>
    Public Sub configureLineChart(ByRef c As Chart, ByVal xMember As String, ByVal yMember As String,
                                              Optional ByVal gridlines As Boolean = True)
        Dim chartArea1 As New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim series1 As New System.Windows.Forms.DataVisualization.Charting.Series()

        chartArea1.Name = "ChartArea1"
        chartArea1.Area3DStyle.Enable3D = False
        c.ChartAreas.Add(chartArea1)
        c.Location = New System.Drawing.Point(13, 13)
        c.Name = "Chart1"
        series1.ChartArea = "ChartArea1"
        series1.ChartType = SeriesChartType.Line
        series1.Name = "Series1"
        c.Series.Add(series1)
        c.Size = New System.Drawing.Size(800, 400)
        c.TabIndex = 0
        c.Text = "Chart1"

        c.Series("Series1").XValueMember = xMember
        c.Series("Series1").YValueMembers = yMember
        c.Visible = True
        c.Height = 300

    End Sub


    ''' <summary>
    ''' Builds a Database only to read the server name from the current connect string, then opens
    ''' help for the page title, database and server.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Dim hlp As New HelpLinks

        Dim db As New Database(m_datasourceString, m_databaseName)
        Dim strServer As String = db.getServerNameFromConnectString
        hlp.OpenPageHelpLink(GenericPageTitle.Text, m_databaseName, strServer)
    End Sub

    ''' <summary>
    ''' The flag is set only when the tree has no selected node; a selected node leaves it
    ''' unchanged.
    ''' </summary>
    Private Sub Tree_LostFocus(sender As Object, e As EventArgs) Handles Tree.LostFocus
        If sender.SelectedNode Is Nothing Then
            m_bSkipSelectOnFocus = True
        End If

    End Sub

    ''' <summary>
    ''' Holding Ctrl and Alt together while clicking opens the tests dialog instead of the about
    ''' box.
    ''' </summary>
    Private Sub AboutButton_Click(sender As Object, e As EventArgs)
        If My.Computer.Keyboard.CtrlKeyDown And My.Computer.Keyboard.AltKeyDown Then
            DisplayTestsDialog.ShowDialog()
        Else
            AboutBox1.ShowDialog()
        End If
    End Sub

    Private Sub SizerPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles SizerPanel.MouseDown
        ' Records the sizer's left edge when the drag starts. Mouse X in MouseMove is relative to
        ' the sizer, so adding this start edge gives a form-relative width.
        m_mouseDragStartX = SizerPanel.Left
    End Sub

    Private Sub SizerPanel_MouseMove(sender As Object, e As MouseEventArgs) Handles SizerPanel.MouseMove
        ' Capture is true while the button stays down after a MouseDown on the panel, so plain
        ' hovering does not resize.
        If SizerPanel.Capture Then
            ' Only widths strictly between 50 and 400 are accepted. With Left 200, e.X -30 gives
            ' 170 and resizes, while e.X 250 gives 450 and leaves the width unchanged.
            If e.X + m_mouseDragStartX > 50 And e.X + m_mouseDragStartX < 400 Then
                m_treeWidth = e.X + m_mouseDragStartX
                setCurrentPanelSize()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty datasource returns False and shows nothing. When the tree reports the instance
    ''' offline, it replaces the view with the title "&lt;report&gt; for &lt;server&gt;" and the
    ''' not-connected message.
    ''' </summary>
    Public Function isDatabaseOnlineForInstanceReport(strDatasource As String, reportName As String) As Boolean
        isDatabaseOnlineForInstanceReport = False
        If strDatasource.Length > 0 Then
            isDatabaseOnlineForInstanceReport = isDatabaseOnline(strDatasource)

            If Not isDatabaseOnlineForInstanceReport Then
                Dim db As New Database(strDatasource, "")
                Me.hideAllPanelsShowTitle(reportName & " for " & db.getServerNameFromConnectString())
                Me.showNotConnected(reportName)

            End If

        End If
    End Function
    ''' <summary>
    ''' Reads the state from the text of the ServerHealth tree child keyed by the datasource string;
    ''' the suffixes " (Disconnected)" and " (connecting...)" mean offline. True is returned
    ''' untouched when m_datasourceString is empty.
    ''' </summary>
    Public Function isDatabaseOnline(strDatasource As String) As Boolean
        isDatabaseOnline = True
        Try
            If m_datasourceString.Length > 0 Then
                Dim thisNodeText As String = Tree.Nodes("ServerHealth").Nodes.Item(strDatasource).Text


                If thisNodeText.IndexOf(" (Disconnected)") > -1 Then
                    isDatabaseOnline = False
                ElseIf thisNodeText.IndexOf(" (connecting...)") > -1 Then
                    isDatabaseOnline = False
                End If

            End If
        Catch ex As Exception
            ' A missing ServerHealth node or child gives Nothing from the key lookup, and reading
            ' .Text then throws, so an unknown instance counts as offline.
            isDatabaseOnline = False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the configured historic connection string first by the server's reported name, then
    ''' by the name in the connect string. It runs the schema version check once per connection
    ''' string per session.
    ''' </summary>
    Public Function getHistoricDatabaseConnection() As String
        Dim myFile As New MyXmlSettingsFile


        Dim db As New Database(m_datasourceString, m_databaseName)

        Dim conn As String = ""
        conn = myFile.getHistoricDatabaseConnectionStringForInstance(db.getServerName())

        ' The empty branch means the second lookup runs only when the first one found nothing.
        If Not conn = "" Then
        Else
            conn = myFile.getHistoricDatabaseConnectionStringForInstance(db.getServerNameFromConnectString())
        End If
        If conn.Length > 0 Then
            ' m_upgradedHistoricAlready is a comma-joined string and membership is a substring
            ' test. The string is appended only after checkVersionAndUpgrade returns, so an
            ' exception leaves it unrecorded.
            If Not m_upgradedHistoricAlready.IndexOf(conn) > -1 Then 'dont do it again after failure.
                Dim upgrader As New HistoricDBVersionUpgrader(conn)
                upgrader.checkVersionAndUpgrade()
                m_upgradedHistoricAlready = m_upgradedHistoricAlready & "," & conn
            End If
        End If
        Return conn

    End Function


    'prevents multiple 
    Public Function connectSharedHistoryConnectionIfNotConnected()
        ' A Closed connection is dropped and a Broken one is closed and dropped, so a new one is
        ' built below. Any error while reading State also drops it.
        Try
            If Not m_sharedHistoryConnection Is Nothing Then
                Select Case m_sharedHistoryConnection.State
                    Case ConnectionState.Closed
                        m_sharedHistoryConnection = Nothing
                    Case ConnectionState.Broken
                        m_sharedHistoryConnection.Close()
                        m_sharedHistoryConnection = Nothing
                End Select
            End If
        Catch ex As Exception
            m_sharedHistoryConnection = Nothing
        End Try

        If m_sharedHistoryConnection Is Nothing Then
            Dim strConfigHistoricDbConStr As String = getHistoricDatabaseConnection()

            ' This is the retry backoff. If the string failed at 10:00:00, a call at 10:03:00
            ' skips connecting and returns Nothing, while a call at 10:05:01 retries. A different
            ' connection string retries at once.
            If Not (m_lastFailedHistoricTime > DateTime.Now.AddSeconds(-300) And m_lastFailedHistoricConnection = strConfigHistoricDbConStr) Then

                If strConfigHistoricDbConStr.Length > 0 Then
                    Dim sdr As SqlDataReader = Nothing
                    Try
                        'need to check if this is the historic db.
                        m_sharedHistoryConnection = New SqlConnection(strConfigHistoricDbConStr & ";App=Database Health Monitor;database=DBHealthHistory;Pooling=false;")


                        ' The stored string gets an application name, is forced to the
                        ' DBHealthHistory database and has pooling off, so Dispose closes the
                        ' physical connection instead of returning it to a pool.
                        m_sharedHistoryConnection.Open()
                        Dim qDb As New Query
                        Dim sqlDbState As String =
                            "SELECT DATABASEPROPERTYEX(name,'status') as DbStatus FROM master.sys.sysdatabases WHERE name = 'DBHealthHistory'; -- DatabaseHealth"

                        Dim command As New SqlCommand(sqlDbState, m_sharedHistoryConnection)
                        ' Checks that DBHealthHistory exists and reads its status from master on
                        ' the server just opened. A returned row proves the connection works.
                        sdr = qDb.WrapExecuteReader(command, 90)
                        ' A row clears the failure record. The time is pushed 300000 seconds back
                        ' so the 300-second window test is false on the next call.
                        If sdr.Read Then
                            m_lastFailedHistoricConnection = ""
                            m_lastFailedHistoricTime = DateTime.Now.AddSeconds(-300000)
                            ' The upgrade runs only for an ONLINE database. Without a row the
                            ' opened connection is still kept and returned.
                            If sdr("DbStatus") = "ONLINE" Then
                                Dim upgrader As New HistoricDBVersionUpgrader(strConfigHistoricDbConStr)
                                upgrader.checkVersionAndUpgrade()
                            End If
                        End If


                        sdr.Close()



                    Catch ex As Exception
                        ' Any failure closes the reader and disposes the connection, swallowing
                        ' their own errors. It then records the string and time that start the
                        ' 300-second backoff, and the caller gets Nothing.
                        Try
                            If Not sdr Is Nothing Then
                                sdr.Close()
                            End If
                        Catch exReader As Exception
                        End Try
                        Try
                            If Not m_sharedHistoryConnection Is Nothing Then
                                m_sharedHistoryConnection.Dispose()
                            End If
                        Catch exConn As Exception
                        End Try
                        m_sharedHistoryConnection = Nothing
                        m_lastFailedHistoricConnection = strConfigHistoricDbConStr
                        m_lastFailedHistoricTime = DateTime.Now
                    End Try
                End If
            End If
        End If
        ' Callers may use either this return value or the field itself, since they are the same
        ' object.
        Return m_sharedHistoryConnection
    End Function


    ''' <summary>
    ''' First step of the historic overview page: clears existing lists and charts, shows an empty
    ''' named panel with the title and resets the layout slot counter.
    ''' </summary>
    Private Sub showHistoricDatabaseOverviewPanel()
        removeAllListViewsAndCharts()

        ' Extra top space is 40 and the panel offset starts at 0, so the first added panel takes
        ' the first slot.
        m_extraTopSpace = 40
        Dim OverviewPanel As New Panel
        OverviewPanel.Name = "HistoricOverview"

        m_currentListView = Nothing
        hideAllPanelsShowOne(OverviewPanel, "Historic Overview: " & m_databaseName)

        m_layoutPanelOffset = 0


        startProgressBar()
        ' The rest of the page is built by showHistoricDatabaseOverviewPanel_1, scheduled by name
        ' through goTimer with 500.
        Me.goTimer("showHistoricDatabaseOverviewPanel_1", 500)

    End Sub

    ''' <summary>
    ''' Rebuilds the shared connection first, so each visit picks up the current configuration. It
    ''' then chooses one of four messages or the waits grid for the Historic Waits panel.
    ''' </summary>
    Private Sub showHistoricDatabaseOverviewPanel_1()
        switchHistoricConnection()
        Dim q As New Query
        Dim DiskSpacePanel As New Panel
        ' Each panel is laid out at the current m_layoutPanelOffset, and the offset then moves on
        ' for the next panel.
        Me.LayoutHorizontalPanel(m_currentPanel, DiskSpacePanel, m_layoutPanelOffset, 80)
        m_layoutPanelOffset += 1
        Me.GenericProgressBar.Value = 30
        addTitleToPanel(DiskSpacePanel, "Historic Waits", "HistoricWaits", 140)
        DiskSpacePanel.Name = "HistoricWaitsPanel"


        ' If the reconnect inside switchHistoricConnection just failed, the same string is inside
        ' the 300-second window here, so this returns without connecting and the field stays
        ' Nothing.
        connectSharedHistoryConnectionIfNotConnected()
        Dim dboServerName As New Database(m_datasourceString, "")

        Dim monitoredServerName As String = dboServerName.getServerNameFromConnectString
        ' The "Monitored by" label uses the historic server's name without port, taken from its
        ' connection string, not the monitored instance's name.
        Dim monitoredServerNameCustomerText As New Database(getHistoricDatabaseConnection, "")

        Dim monitoredServerNameCustomerFriendly As String = monitoredServerNameCustomerText.getServerNameFromConnectStringWithoutPortNumber

        ' The cases are tested in order: no historic connection, instance not registered, under
        ' 100 from the wait total, and otherwise the grid.
        If m_sharedHistoryConnection Is Nothing Then
            ' Both message labels and the panel open the configuration dialog when clicked.
            AddHandler addServerStatToPanel(DiskSpacePanel, 25, 200, 20, 400, "Historic Reporting Not Yet Configured.", "", 1).Click, AddressOf HistoricDatabaseOverviewPanel_1_Click
            AddHandler addServerStatToPanel(DiskSpacePanel, 50, 200, 20, 400, "Click here to configure or for more details.", "", 1).Click, AddressOf HistoricDatabaseOverviewPanel_1_Click
            AddHandler DiskSpacePanel.Click, AddressOf HistoricDatabaseOverviewPanel_1_Click

        ElseIf Not isInstanceBeingMonitoredHistoric(monitoredServerName) Then
            AddHandler addServerStatToPanel(DiskSpacePanel, 25, 200, 20, 400, "This instance is not being monitored.", "", 1).Click, AddressOf HistoricDatabaseOverviewPanel_1_Click
            AddHandler addServerStatToPanel(DiskSpacePanel, 50, 200, 20, 400, "Click here to configure monitoring.", "", 1).Click, AddressOf HistoricDatabaseOverviewPanel_1_Click
            AddHandler DiskSpacePanel.Click, AddressOf HistoricDatabaseOverviewPanel_1_Click

        ElseIf getTotalInstanceWaitTimeHistoric(monitoredServerName) < 100 Then
            addServerStatToPanel(DiskSpacePanel, 25, 200, 20, 400, "Not enough wait data yet.  Try again later.", "", 1)

        Else
            addServerStatToPanel(DiskSpacePanel, 50, 0, 40, 140, "Monitored by " & monitoredServerNameCustomerFriendly, "", 1)

            Dim waitsGrid As New HistoricWaitsByDayForDatabase
            waitsGrid.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom) Or (AnchorStyles.Right Or AnchorStyles.Left)
            DiskSpacePanel.Controls.Add(waitsGrid)
            setPanelChartPosition(waitsGrid, DiskSpacePanel, 140)
            ' The grid gets the historic connection string aimed at DBHealthHistory and loads on
            ' its own background worker. Pooling is left at its default here, unlike the shared
            ' connection.
            waitsGrid.StartThreadBackgroundWorker(getHistoricDatabaseConnection() & ";App=Database Health Monitor;database=DBHealthHistory", monitoredServerName, m_databaseName)
            ' Doubling the height comes with a second offset increment, so this panel advances
            ' m_layoutPanelOffset by two in all.
            DiskSpacePanel.Height *= 2
            m_layoutPanelOffset += 1
            AddHandler waitsGrid.ChartClicked, AddressOf historicWaitsByDayForDatabase_ChartClicked


        End If

        Me.GenericProgressBar.Value = 50
    End Sub


    ''' <summary>
    ''' After the configuration dialog closes, the overview page is reloaded through showLoading so
    ''' the new settings take effect.
    ''' </summary>
    Private Sub HistoricDatabaseOverviewPanel_1_Click(sender As Object, e As MouseEventArgs)
        Dim db As New Database(m_datasourceString, m_databaseName)
        Dim strServer As String = db.getServerNameFromConnectString

        ConfigureHistoricDatabase.ShowDialog(m_datasourceString, m_databaseName, Me, strServer)

        showLoading("showHistoricDatabaseOverviewPanel", "Server Overview :")
    End Sub

    ''' <summary>
    ''' The click position and tooltip are ignored; any click opens the 30-day waits report.
    ''' </summary>
    Public Sub historicWaitsByDayForDatabase_ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
        showLoading("ShowHistoricWaits30Days", "Historic Waits")
    End Sub


    ''' <summary>
    ''' Adds the plan cache, page life expectancy and CPU panels in separate Try blocks, so an error
    ''' in one is sent to DebugMessages and the others still appear.
    ''' </summary>
    Private Sub showHistoricDatabaseOverviewPanel_2()
        Try
            Dim q As New Query

            Dim PlanCacheHitRatio As New Panel
            Me.LayoutHorizontalPanel(m_currentPanel, PlanCacheHitRatio, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(PlanCacheHitRatio, "Plan Cache Hit Ratio", "HistoricCacheHitRatio", 140)

            PlanCacheHitRatio.Name = "HistoricCacheHitRatioPanel"


            Dim dboServerName As New Database(m_datasourceString, "")
            Dim ServerName As String = dboServerName.getServerNameFromConnectString

            Dim grid As New HistoricPlanCacheHitRatioForDatabase
            grid.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom) Or (AnchorStyles.Right Or AnchorStyles.Left)
            PlanCacheHitRatio.Controls.Add(grid)
            setPanelChartPosition(grid, PlanCacheHitRatio, 140)
            ' These grids get the server name from the monitored connect string, not the name that
            ' isInstanceBeingMonitoredHistoric may have resolved.
            grid.StartThreadBackgroundWorker(getHistoricDatabaseConnection() & ";App=Database Health Monitor;database=DBHealthHistory", ServerName, m_databaseName)

            m_layoutPanelOffset += 1
            PlanCacheHitRatio.Height *= 2


        Catch exp As Exception
            DebugMessages.Send(exp.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try


        Try
            Dim q As New Query
            Dim pageLifeExpectancy As New Panel
            Me.LayoutHorizontalPanel(m_currentPanel, pageLifeExpectancy, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(pageLifeExpectancy, "Page Life Expectancy", "HistoricPageLifeExpectancy", 140)

            Dim dboServerName As New Database(m_datasourceString, "")
            Dim ServerName As String = dboServerName.getServerNameFromConnectString

            Dim PageLifeExpectancyGrid As New HistoricPageLifeExpectancyForDatabase
            PageLifeExpectancyGrid.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom) Or (AnchorStyles.Right Or AnchorStyles.Left)
            pageLifeExpectancy.Controls.Add(PageLifeExpectancyGrid)
            setPanelChartPosition(PageLifeExpectancyGrid, pageLifeExpectancy, 140)
            PageLifeExpectancyGrid.StartThreadBackgroundWorker(getHistoricDatabaseConnection() & ";App=Database Health Monitor;database=DBHealthHistory", ServerName, m_databaseName)
            m_layoutPanelOffset += 1
            pageLifeExpectancy.Height *= 2
        Catch excp As Exception
            DebugMessages.Send(excp.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try


        Try
            Dim q As New Query
            Dim CpuLoadPanel As New Panel
            Me.LayoutHorizontalPanel(m_currentPanel, CpuLoadPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            addTitleToPanel(CpuLoadPanel, "CPU Load", "HistoricCPU", 140)

            Dim dboServerName As New Database(m_datasourceString, "")
            Dim ServerName As String = dboServerName.getServerNameFromConnectString

            Dim grid As New HistoricCPUForDatabase
            grid.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom) Or (AnchorStyles.Right Or AnchorStyles.Left)
            CpuLoadPanel.Controls.Add(grid)
            setPanelChartPosition(grid, CpuLoadPanel, 140)
            grid.StartThreadBackgroundWorker(getHistoricDatabaseConnection() & ";App=Database Health Monitor;database=DBHealthHistory", ServerName, m_databaseName)
            ' The two labels at 60 and 80 form a two-line caption under the title.
            addServerStatToPanel(CpuLoadPanel, 60, 0, 20, 140, "SQL CPU usage and", "CpuLabel", 1)
            addServerStatToPanel(CpuLoadPanel, 80, 0, 20, 140, "other CPU", "CpuLabel", 1)
            AddHandler grid.ChartClicked, AddressOf historicCPU_ChartClicked
            ' FinishProgressBar ends the progress started in showHistoricDatabaseOverviewPanel.
            FinishProgressBar()
            m_layoutPanelOffset += 1
            CpuLoadPanel.Height *= 2
        Catch excp As Exception
            DebugMessages.Send(excp.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' The CPU heat map reads history, so it is refused while there is no shared connection.
    ''' </summary>
    Public Sub historicCPU_ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
        If m_sharedHistoryConnection Is Nothing Then
            MsgBox("This report requires historic reporting to be enabled.")
            Return
        End If
        showLoading("CpuHeatMap", "CPU Load by Hour By Day")
    End Sub


    ''' <summary>
    ''' Returns whether instanceName has a row in instanceMonitor of the historic database. If
    ''' nothing matches and the server's reported name differs, it tries once more with that name.
    ''' </summary>
    Public Function isInstanceBeingMonitoredHistoric(instanceName As String) As Boolean
        Dim strSql As String = ""

        Dim configStringHistory As String = getHistoricDatabaseConnection()

        Dim dboServerName As New Database(configStringHistory, "")


        ' When the monitored instance is the historic server itself, the row is found by that
        ' server's @@SERVERNAME.
        If instanceName = dboServerName.getServerNameFromConnectString Then
            strSql =
                <code><![CDATA[
DECLARE @newInstance AS VARCHAR(1000);
SET @newInstance = @instanceName;

SELECT [iMonitorID] FROM [dbo].[instanceMonitor] WHERE LOWER([InstanceName]) = LOWER(@@SERVERNAME);
            ]]></code>.Value
        Else
            ' For a name with a comma, such as "db01,1433", it matches either the whole name or
            ' "db01". A name with no match that equals this connection's local address means the
            ' historic server was reached by IP, so @@SERVERNAME is used.
            strSql =
                <code><![CDATA[
DECLARE @newInstance AS VARCHAR(1000);
SET @newInstance = @instanceName;

IF CHARINDEX(',', @newInstance) > 0
BEGIN
	DECLARE @trimInstance AS VARCHAR(1000);
	SET @trimInstance = SUBSTRING(@instanceName, 0, CHARINDEX(',', @newInstance));

	SELECT [iMonitorID] FROM [dbo].[instanceMonitor] WHERE LOWER([InstanceName]) = LOWER(@newInstance) OR LOWER([InstanceName]) = LOWER(@trimInstance);
END
ELSE
BEGIN
	IF NOT EXISTS(SELECT [iMonitorID] FROM [dbo].[instanceMonitor] WHERE LOWER([InstanceName]) = LOWER(@newInstance))
	  AND EXISTS (SELECT local_net_address FROM sys.dm_exec_connections WHERE session_id = @@SPID and local_net_address = @newInstance)
	BEGIN
		SELECT [iMonitorID] FROM [dbo].[instanceMonitor] WHERE LOWER([InstanceName]) = LOWER(@@SERVERNAME);
	END
	ELSE
	BEGIN
		SELECT [iMonitorID] FROM [dbo].[instanceMonitor] WHERE LOWER([InstanceName]) = LOWER(@newInstance);
	END
END
            ]]></code>.Value
        End If

        Dim q As New Query
        Dim iMonitorID As Integer = 0

        connectSharedHistoryConnectionIfNotConnected()
        Dim command As New SqlCommand(strSql, m_sharedHistoryConnection)
        q.setQueryParamVarchar(command, "@instanceName", instanceName)

        Dim sdr As SqlDataReader = q.WrapExecuteReader(command, 90)
        ' The first column of the first row is the monitor id; no row leaves 0, which means not
        ' monitored.
        If sdr.HasRows Then
            If sdr.Read Then
                iMonitorID = sdr(0)
            End If
        End If
        sdr.Close()

        ' The retry uses the name the server reports. In the nested call the reported name equals
        ' instanceName, so at most one extra call is made.
        If iMonitorID <= 0 Then
            Dim dboMonitoredServer As New Database(m_datasourceString, m_databaseName)
            Dim strMonitorServerName As String = dboMonitoredServer.getServerName

            'Because of port forwarding the servername we connect to is actually the IP
            'so we do the comparison above - but actually, if we use the actual servername
            'here, then the monitoring works, but only for itself.
            If strMonitorServerName <> instanceName Then 'avoid infinite recursion.
                ' The dictionary is recreated each time, so it holds only the latest
                ' connected-name to reported-name pair.
                m_actualServerNames = New Dictionary(Of String, String)
                m_actualServerNames.Add(instanceName, strMonitorServerName) 'rememebr for the future steps.
                Return isInstanceBeingMonitoredHistoric(strMonitorServerName) 'recurse.
            End If

        End If

        Return iMonitorID > 0

    End Function


    ''' <summary>
    ''' Disposes the current shared connection and connects again, swallowing errors. The 300-second
    ''' backoff still applies unless the caller cleared m_lastFailedHistoricConnection first.
    ''' </summary>
    Public Sub switchHistoricConnection()
        Try
            If Not m_sharedHistoryConnection Is Nothing Then
                m_sharedHistoryConnection.Dispose()
            End If
        Catch ex As Exception
        End Try

        Try
            m_sharedHistoryConnection = Nothing
            connectSharedHistoryConnectionIfNotConnected()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub addInstanceToMonitorHistoric(instanceName As String, connectString As String)
        ' Clearing the failed string makes the backoff test false, so the reconnect below always
        ' tries.
        m_lastFailedHistoricConnection = ""
        switchHistoricConnection()
        Dim strSql As String = "INSERT INTO [dbo].[instanceMonitor] ([InstanceName], [ConnectString]) VALUES (@instanceName, @connectString)"

        Dim cmd As New SqlCommand(strSql)
        Dim q As New Query
        q.setQueryParamVarchar(cmd, "@instanceName", instanceName)
        q.setQueryParamVarchar(cmd, "@connectString", connectString)

        cmd.Connection = m_sharedHistoryConnection 'use a single connection to avoid leaks.

        ' Errors from the insert, including a missing connection, are not caught here and reach
        ' the caller.
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub addInstanceToMonitorHistoricSelf(connectString As String)
        m_lastFailedHistoricConnection = ""
        switchHistoricConnection()
        Dim strSql As String = "INSERT INTO [dbo].[instanceMonitor] ([InstanceName], [ConnectString]) VALUES (@@SERVERNAME, @connectString)"

        Dim cmd As New SqlCommand(strSql)
        Dim q As New Query
        q.setQueryParamVarchar(cmd, "@connectString", connectString)

        cmd.Connection = m_sharedHistoryConnection 'use a single connection to avoid leaks.

        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' If no historic connection exists, it asks for the history database and retries. If the
    ''' current instance is then not registered, it asks for that instance's connection string and
    ''' stores it through addInstanceToMonitorHistoric.
    ''' </summary>
    Private Sub ConnectToHistoricDB_Click(sender As Object, e As EventArgs)
        connectSharedHistoryConnectionIfNotConnected()
        If m_sharedHistoryConnection Is Nothing Then
            If ConnectToDatabase.ShowDialog("HistoryDB", "") = DialogResult.OK Then
                connectSharedHistoryConnectionIfNotConnected()
            Else
                ' Cancelling the first dialog ends the handler without any message.
                Exit Sub
            End If
        End If
        If m_sharedHistoryConnection Is Nothing Then
            MsgBox("Error.....")
            Return
        End If

        Dim monitorDB As New Database(m_datasourceString, "")
        Dim monitorServerName As String = monitorDB.getServerNameFromConnectString

        If Not isInstanceBeingMonitoredHistoric(monitorServerName) Then

            Dim frmConnectToDB As New ConnectToDatabase
            Dim res As DialogResult = frmConnectToDB.ShowDialog("HistoryToDbConnection", "")
            If res = Windows.Forms.DialogResult.OK Then
                Dim instanceConnectString As String = frmConnectToDB.m_returnVal

                addInstanceToMonitorHistoric(monitorServerName, instanceConnectString)
            End If
            ' The second dialog is disposed whether or not the user confirmed.
            frmConnectToDB.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' The instance name is taken from m_datasourceString without its port and passed through
    ''' FixupHistoricInstanceNameSelfMonitor before it is used as the query parameter.
    ''' </summary>
    Private Function getTotalInstanceWaitTimeHistoric(instanceName) As Long

        Dim server As New Database(m_datasourceString, "")
        Dim serverInstanceName As String = server.getServerNameFromConnectStringWithoutPortNumber
        serverInstanceName = FixupHistoricInstanceNameSelfMonitor(serverInstanceName)

        Dim q As New Query
        Dim waitTimeTotalMs As Long = 0
        ' The query text comes from the tsqlHistoricTotalWaitsForInstance resource and runs on the
        ' shared connection.
        Dim command As New SqlCommand(My.Resources.tsqlHistoricTotalWaitsForInstance, m_sharedHistoryConnection)
        q.setQueryParamVarchar(command, "@instanceName", serverInstanceName)
        Dim sdr As SqlDataReader = q.WrapExecuteReader(command, 90)
        If sdr.HasRows Then
            If sdr.Read Then
                ' The first column of the first row is the total; with no rows the result is 0,
                ' which the overview treats as too little data.
                waitTimeTotalMs = sdr(0)
            End If
        End If
        sdr.Close()

        Return waitTimeTotalMs
    End Function

  End Class
