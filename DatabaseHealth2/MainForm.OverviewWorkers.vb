' Feeds three overview screens (server, database and indexing) from background workers. A Start
' routine cancels the worker held in m_lastThread if it is busy, builds a new BackgroundWorker
' with a settings object and runs it. The DoWork handler passes that object to its Display routine
' along with the worker, and CurrentState records come back through ProgressChanged. Each
' ProgressChanged handler switches on the record's type string and writes into charts, labels and
' warnings, found by name under the matching top-level control. Handlers stop quietly when the
' expected control is gone, and errors are logged through DebugMessages rather than raised.
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms.DataVisualization.Charting
Imports DatabaseHealthComponents
Imports System.Net.Mail

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Turns each database-overview record into display changes. The record's type picks the case,
    ''' and each case first checks that its panel still exists, so records that arrive after the
    ''' view is gone are dropped.
    ''' </summary>
    Private Sub DatabaseOverview_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            If Me.Controls("DatabaseOverview") Is Nothing Then Exit Sub

            ' e.UserState holds the CurrentState the worker reported, and its output fields mean
            ' different things per type. For example, outputSingle is the hit-ratio fraction in
            ' the plan cache case, and output1 is the connection count in the connections case.
            Dim currentState As DatabaseOverviewBackground.CurrentState = e.UserState
            Dim theName As String
            'Do not update the display if the database being shown was switched.
            If currentState.databaseName <> m_databaseName Then Exit Sub
            theName = currentState.type
            Select Case theName
                Case "DatabaseOverviewPlanCache"
                    If Me.Controls("DatabaseOverview").Controls("CacheHitRatioPanel") Is Nothing Then Exit Sub
                    Dim chart As Chart
                    Dim label As Label
                    chart = Me.Controls("DatabaseOverview").Controls("CacheHitRatioPanel").Controls("CacheHitRatioChart")
                    label = Me.Controls("DatabaseOverview").Controls("CacheHitRatioPanel").Controls("CacheHitRatioLabel")
                    ' Each report appends one point with outputString1 as the X value, so the
                    ' chart grows by one point per refresh. The label shows the fraction times 100
                    ' to three decimals, so 0.97342 becomes "Hit Ratio: 97.342%".
                    chart.Series("Series1").Points.AddXY(currentState.outputString1, currentState.outputSingle)
                    label.Text = "Hit Ratio: " & Format(currentState.outputSingle * 100, "0.000") & "%"

                    ' m_bufferCacheHitWarning works as a once-only gate. The first sample below
                    ' 0.95 (say 0.93) adds the warning and raises the counter, so later low
                    ' samples add nothing while it stays nonzero. A sample of exactly 0.95 does
                    ' not warn.
                    If m_bufferCacheHitWarning = 0 Then
                        If currentState.outputSingle < 0.95 Then
                            addDatabaseWarningOrError("Warning Cache Hit Ratio is low.", "https://monitor-help.example/Low-Cache-Hit-Ratio")
                            m_bufferCacheHitWarning += 1
                        End If
                    End If
                Case "DatabaseConnectionsPanel"
                    If Me.Controls("DatabaseOverview").Controls("DatabaseConnectionsPanel") Is Nothing Then Exit Sub
                    Dim chart As Chart
                    Dim label As Label
                    chart = Me.Controls("DatabaseOverview").Controls("DatabaseConnectionsPanel").Controls("DatabaseConnectionsChart")
                    label = Me.Controls("DatabaseOverview").Controls("DatabaseConnectionsPanel").Controls("DatabaseConnectionsLabel")
                    chart.Series("Series1").Points.AddXY(currentState.outputString1, currentState.output1)
                    label.Text = "Current Connections: " & currentState.output1.ToString()
                ' outputString1 names the backup type and is trimmed so padded values still match.
                ' Each known type draws two rows: the count in the last 24 hours, then the time of
                ' the last backup.
                Case "DatabaseOverviewBackups"
                    If Me.Controls("DatabaseOverview").Controls("Panel-Backups") Is Nothing Then Exit Sub
                    Dim panelTitle As String
                    panelTitle = currentState.outputString1
                    panelTitle = panelTitle.Trim()
                    Dim thePanel As Panel
                    thePanel = Me.Controls("DatabaseOverview").Controls("Panel-Backups")
                    ' The three types reuse the same two row values (25 and 42) but each has its
                    ' own third argument (0, 230, 450), so full, log and differential entries get
                    ' separate spots. Any other type string is ignored.
                    Select Case panelTitle
                        Case "Full Database"
                            addServerStatToPanel(thePanel, 25, 0, 18, 220, "Full backups in the last 24 hours: " & currentState.output1.ToString(), "FullBackupsLabel", 1)
                            addServerStatToPanel(thePanel, 42, 0, 18, 220, "Last full backup: " & currentState.outputString2.ToString(), "LastFullBackupsLabel", 1)
                        Case "Log"
                            addServerStatToPanel(thePanel, 25, 230, 18, 220, "Log backups in the last 24 hours: " & currentState.output1.ToString(), "", 1)
                            addServerStatToPanel(thePanel, 42, 230, 18, 220, "Last log backup: " & currentState.outputString2.ToString(), "LastLogBackupsLabel", 1)
                        Case "Incremental"
                            addServerStatToPanel(thePanel, 25, 450, 18, 300, "Differential backups in the last 24 hours: " & currentState.output1.ToString(), "", 1)
                            addServerStatToPanel(thePanel, 42, 450, 18, 300, "Last differential backup: " & currentState.outputString2.ToString(), "LastDifferentialBackupsLabel", 1)
                    End Select
                Case "DatabaseOverviewBackupsRecoveryModel"
                    If Me.Controls("DatabaseOverview").Controls("Panel-Backups") Is Nothing Then Exit Sub
                    ' The label name acts as a marker. Once RecoveryModelLabel is on the panel,
                    ' later reports return here without change, so the recovery model is drawn
                    ' once per panel.
                    If Me.Controls("DatabaseOverview").Controls("Panel-Backups").Controls("RecoveryModelLabel") IsNot Nothing Then Exit Sub
                    Dim thePanel As Panel
                    thePanel = Me.Controls("DatabaseOverview").Controls("Panel-Backups")
                    addServerStatToPanel(thePanel, 3, 230, 20, 200, "Recovery Model: " & currentState.outputString1.ToString(), "RecoveryModelLabel", 1)
                Case "DatabaseOverviewBackupsLastFullBackup"
                    If Me.Controls("DatabaseOverview").Controls("Panel-Backups") Is Nothing Then Exit Sub
                    ' Same marker test. If a "Full Database" report already placed
                    ' LastFullBackupsLabel, this case exits before adding the no-full-backup link
                    ' and warning, so the order of the two records decides what is shown.
                    If Me.Controls("DatabaseOverview").Controls("Panel-Backups").Controls("LastFullBackupsLabel") IsNot Nothing Then Exit Sub
                    Dim thePanel As Panel
                    thePanel = Me.Controls("DatabaseOverview").Controls("Panel-Backups")
                    ' An empty outputString1 means there is no last-backup time to show. Only that
                    ' label is skipped; the link and the warning below are still added.
                    If currentState.outputString1.Length > 0 Then
                        addServerStatToPanel(thePanel, 42, 0, 18, 220, "Last full backup: " & currentState.outputString1.ToString(), "LastFullBackupsLabel", 1)
                    End If
                    addWebsiteLinkToPanel(thePanel, 25, 0, 20, 200, "No Full Backups in 24 hours.", "no-full-backups-in-24-hours")

                    addDatabaseOverviewWarnings("No full backup in last 24 hours", "https://monitor-help.example/no-full-backups-in-24-hours")
                ' This case and the next three need no panel and only forward a message and help
                ' link to addDatabaseOverviewWarnings. The generic case takes both the text and
                ' the link from the record itself.
                Case "DatabaseOverviewBackupsSlowBackupset"
                    addDatabaseOverviewWarnings("msdb.dbo.backupset slow", "https://monitor-help.example/msdb.dbo.backupset-slow")
                Case "PageVerifyOption"
                    addDatabaseOverviewWarnings("Obsolete Page Verify Option " & currentState.outputString1, "https://monitor-help.example/obsolete-page-verify-option")
                Case "tsqlAutoShrinkOn"
                    addDatabaseOverviewWarnings("Database Set to AutoShrink", "https://monitor-help.example/autoshrink_on")
                Case "tsqlGenericDatabaseWarning"
                    addDatabaseOverviewWarnings(currentState.outputString1, currentState.outputString2)
            End Select
        Catch ex As Exception
            ' Any exception here, such as a failed cast of e.UserState or a child control missing
            ' from a panel, is logged and dropped, so later reports are still handled.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try

    End Sub
    ''' <summary>
    ''' Applies indexing-overview records to the Panel-Indexes panel, using the same control-exists
    ''' and database-name checks as the database overview.
    ''' </summary>
    Private Sub IndexingOverview_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            If Me.Controls("IndexingOverview") Is Nothing Then Exit Sub

            Dim currentState As IndexingOverviewBackground.CurrentState = e.UserState
            Dim theName As String
            'Do not update the display if the database being shown was switched.
            If currentState.databaseName <> m_databaseName Then Exit Sub
            theName = currentState.type
            Select Case theName
                ' A none-found record writes zero counts as text only and does not touch the
                ' chart. The label names join a backtick and the datasource string.
                Case "IndexingOverviewIndexesPanelNoneFound"
                    If Me.Controls("IndexingOverview").Controls("Panel-Indexes") Is Nothing Then Exit Sub
                    Dim thePanel As Panel
                    thePanel = Me.Controls("IndexingOverview").Controls("Panel-Indexes")
                    addServerStatToPanel(thePanel, 25, 0, 20, 200, "Unused Indexes: 0", "UnusedIndexesOverview`" & m_datasourceString, 1)
                    addServerStatToPanel(thePanel, 43, 0, 20, 200, "Duplicate Indexes: 0", "DuplicateIndexesOverview`" & m_datasourceString, 1)
                Case "IndexingOverviewIndexesPanel"
                    If Me.Controls("IndexingOverview").Controls("Panel-Indexes") Is Nothing Then Exit Sub
                    Dim unusedIndexes As Long
                    Dim duplicateIndexes As Long
                    Dim thePanel As Panel
                    thePanel = Me.Controls("IndexingOverview").Controls("Panel-Indexes")
                    Dim theChart As HorizontalBars
                    theChart = thePanel.Controls("IndexUsageByDatabase")
                    unusedIndexes = currentState.output1
                    duplicateIndexes = currentState.output2
                    ' The counts are summed as Long locals. The text labels are added only when
                    ' the sum is zero (for example, 0 and 0). Nonzero counts, such as 12 unused
                    ' and 3 duplicate, appear only on the bar chart below.
                    If (unusedIndexes + duplicateIndexes) = 0 Then
                        addServerStatToPanel(thePanel, 25, 0, 20, 200, "Unused Indexes: " & currentState.output1.ToString(), "UnusedIndexesOverview`" & m_datasourceString, 1)
                        addServerStatToPanel(thePanel, 43, 0, 20, 200, "Duplicate Indexes: " & currentState.output2.ToString(), "DuplicateIndexesOverview`" & m_datasourceString, 1)
                    End If
                    ' Each count is passed as both the first and second argument with a fixed
                    ' caption. The chart is repainted once after both points are set.
                    theChart.setChartPoint(currentState.output1, currentState.output1, "Unused Indexes")
                    theChart.setChartPoint(currentState.output2, currentState.output2, "Duplicate Indexes")
                    theChart.Refresh()
            End Select
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try

    End Sub
    ''' <summary>
    ''' Server-overview records carry no database-name check, so they are applied whichever database
    ''' is selected. Line charts get one point per report, while the HorizontalBars cases follow a
    ''' reset, point and redraw cycle.
    ''' </summary>
    Private Sub ServerOverview_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            If Me.Controls("ServerOverview") Is Nothing Then Exit Sub

            Dim currentState As ServerOverviewBackground.CurrentState = e.UserState
            Dim theName As String
            theName = currentState.type
            Select Case theName
                Case "ServerOverviewNeedsParams"
                    If Me.Controls("ServerOverview").Controls("NeedsParamsPanel") Is Nothing Then Exit Sub
                    Dim chart As Chart
                    chart = Me.Controls("ServerOverview").Controls("NeedsParamsPanel").Controls("NeedsParamsChart")
                    ' The latest count and its time are kept in form fields as well as plotted, so
                    ' they remain available after this call.
                    m_lastNeedsParamsCount = currentState.output1
                    m_lastNeedsParamsCountTime = currentState.outputString1
                    chart.Series("Series1").Points.AddXY(m_lastNeedsParamsCountTime, m_lastNeedsParamsCount)
                Case "ServerOverviewOneTime"
                    If Me.Controls("ServerOverview").Controls("OneTimePanel") Is Nothing Then Exit Sub
                    Dim chart As Chart
                    chart = Me.Controls("ServerOverview").Controls("OneTimePanel").Controls("OneTimeChart")
                    chart.Series("Series1").Points.AddXY(currentState.outputString1, currentState.output1)
                Case "ServerOverviewPageReads"
                    If Me.Controls("ServerOverview").Controls("PageReadsPanel") Is Nothing Then Exit Sub
                    Dim chart As Chart
                    chart = Me.Controls("ServerOverview").Controls("PageReadsPanel").Controls("PageReadsChart")
                    Dim duration As Integer
                    ' The reported page-read value is turned into a rate: the change since the
                    ' previous reading divided by the seconds since the previous report. The
                    ' duration is floored at 1 so two reports within the same second don't divide
                    ' by zero. Example: previous 10,000, now 12,500, 5 seconds later gives (12,500
                    ' − 10,000) / 5 = 500 per second.
                    duration = DateDiff(DateInterval.Second, m_lastServerOverview4, Now)
                    If duration < 1 Then duration = 1
                    chart.Series("Series1").Points.AddXY(currentState.outputString1, (currentState.output1 - m_lastPageReadsPerSecond) / duration)
                    ' Both fields are updated only after plotting, so the next report measures
                    ' against this reading and this time.
                    m_lastPageReadsPerSecond = currentState.output1
                    m_lastServerOverview4 = Now
                ' The three CPU-by-database cases form one cycle. The reset record clears the bars
                ' and sets a limit of 5, each ServerCpuByDatabase record sets one bar, and the
                ' redraw record repaints.
                Case "ResetServerCpuByDatabase"
                    If Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel")
                    If panel.Controls("CPUByDatabaseChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("CPUByDatabaseChart")
                    chart.ClearPoints()
                    chart.setMaxPoints(5)
                Case "ServerCpuByDatabase"
                    If Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel")
                    If panel.Controls("CPUByDatabaseChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("CPUByDatabaseChart")
                    ' CPU bars are repainted after every point. The waits, size and IO bars are
                    ' repainted only when their redraw record arrives.
                    chart.setChartPoint(currentState.output1, currentState.output1, currentState.outputString1)
                    chart.Refresh()
                Case "RedrawServerCpuByDatabase"
                    If Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel")
                    If panel.Controls("CPUByDatabaseChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("CPUByDatabaseChart")
                    chart.Refresh()
                Case "ResetServerWaits"
                    ' The waits chart sits inside the CPU-by-database panel, so that panel is the
                    ' one checked for all three waits cases.
                    If Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel")
                    If panel.Controls("WaitsChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("WaitsChart")
                    chart.ClearPoints()
                    chart.setMaxPoints(5)
                Case "ServerWaits"
                    If Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel")
                    If panel.Controls("WaitsChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("WaitsChart")
                    ' The wait value is passed once as a number and once converted to text,
                    ' alongside the wait name from outputString1.
                    chart.setChartPoint(currentState.output1, currentState.output1.ToString(), currentState.outputString1)
                Case "RedrawServerWaits"
                    If Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheCpuByDatabasePanel")
                    If panel.Controls("WaitsChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("WaitsChart")
                    chart.Refresh()
                Case "ResetServerDatabaseBySize"
                    If Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel")
                    If panel.Controls("DatabaseBySizeChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("DatabaseBySizeChart")
                    chart.ClearPoints()
                    chart.setMaxPoints(5)
                Case "ServerDatabaseBySize"
                    If Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel")
                    If panel.Controls("DatabaseBySizeChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("DatabaseBySizeChart")
                    ' output1 is multiplied by 1024 × 1024 before formatting, so it is treated as
                    ' megabytes. For example, 2048 becomes 2,147,483,648 bytes for the bar's text
                    ' via BytesAsString, while the raw 2048 sets the bar value.
                    chart.setChartPoint(currentState.output1, NumberFormatter.BytesAsString(currentState.output1 * 1024 * 1024), currentState.outputString1)
                Case "RedrawServerDatabaseBySize"
                    If Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel")
                    If panel.Controls("DatabaseBySizeChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("DatabaseBySizeChart")
                    chart.Refresh()
                Case "ResetServerDatabaseIO"
                    If Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel")
                    If panel.Controls("DatabaseIOChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("DatabaseIOChart")
                    chart.ClearPoints()
                    chart.setMaxPoints(5)
                Case "ServerDatabaseIO"
                    If Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel") Is Nothing Then Exit Sub
                    Dim panel As Panel
                    panel = Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel")
                    If panel.Controls("DatabaseIOChart") Is Nothing Then Exit Sub
                    Dim chart As HorizontalBars
                    chart = panel.Controls("DatabaseIOChart")
                    chart.setChartPoint(currentState.output1, currentState.output1, currentState.outputString1)
                Case "RedrawServerDatabaseIO"
                    ' The nested If form has the same effect as the early exits in the other
                    ' redraw cases: nothing happens unless both the panel and the chart exist.
                    If Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel") IsNot Nothing Then

                        Dim panel As Panel
                        panel = Me.Controls("ServerOverview").Controls("TheDatabaseIOPanel")
                        If panel.Controls("DatabaseIOChart") IsNot Nothing Then
                            Dim chart As HorizontalBars
                            chart = panel.Controls("DatabaseIOChart")
                            chart.Refresh()
                        End If
                    End If
            End Select
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try
    End Sub



    ''' <summary>
    ''' CancelAsync only requests cancellation and does not wait, so the old worker may still send
    ''' reports after m_lastThread points at the new one. Only the most recently started worker is
    ''' tracked.
    ''' </summary>
    Sub StartServerOverviewThread()
        If m_lastThread IsNot Nothing Then
            If m_lastThread.IsBusy Then
                m_lastThread.CancelAsync()
            End If
        End If
        m_lastThread = Nothing
        ' A fresh worker is created on every start, with its DoWork and ProgressChanged handlers
        ' attached here. The completion handler is shared with the other overview workers.
        Dim thread As New System.ComponentModel.BackgroundWorker
        m_lastThread = thread
        thread.WorkerReportsProgress = True
        thread.WorkerSupportsCancellation = True
        AddHandler thread.DoWork, AddressOf ServerOverviewBackgroundWorker_DoWork
        AddHandler thread.ProgressChanged, AddressOf ServerOverview_ProgressChanged
        AddHandler thread.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted

        Dim props As New ServerOverviewBackground

        Dim settings As New MyXmlSettingsFile
        ' The ServerRefreshInterval setting is read as text with a default of "5", converted to an
        ' integer by StringHelper and multiplied by 1000. So "5" becomes 5000 and "10" becomes
        ' 10000.
        Dim temp As String = settings.GetValue("ServerRefreshInterval", "5")
        Dim nos As New StringHelper
        props.m_refreshInterval = nos.NumbersOnlyAsInt32(temp) * 1000

        ' The server worker gets a complete connection string with an application name and the
        ' current database appended. The database and indexing workers instead receive the shared
        ' connection and the datasource string separately.
        props.m_connectString = m_datasourceString & ";App=Database Health Monitor;database=" & m_databaseName
        props.m_databaseName = m_databaseName

        ' props reaches the DoWork handler as e.Argument.
        thread.RunWorkerAsync(props)

    End Sub
    ''' <summary>
    ''' Starts the database-overview worker the same way. Here m_lastThread is assigned only after
    ''' the settings object is filled, just before RunWorkerAsync.
    ''' </summary>
    Sub StartDatabaseOverviewThread()
        If m_lastThread IsNot Nothing Then
            If m_lastThread.IsBusy Then
                m_lastThread.CancelAsync()
            End If
        End If
        m_lastThread = Nothing


        Dim thread As New System.ComponentModel.BackgroundWorker
        thread.WorkerReportsProgress = True
        thread.WorkerSupportsCancellation = True
        AddHandler thread.DoWork, AddressOf DatabaseOverviewBackgroundWorker_DoWork
        AddHandler thread.ProgressChanged, AddressOf DatabaseOverview_ProgressChanged
        AddHandler thread.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted

        Dim props As New DatabaseOverviewBackground

        Dim settings As New MyXmlSettingsFile
        ' This uses the DatabaseRefreshInterval key, which the indexing overview also reads, so
        ' both screens refresh at the same rate.
        Dim temp As String = settings.GetValue("DatabaseRefreshInterval", "5")
        Dim nos As New StringHelper

        props.m_sharedConnection = m_sharedConnection
        props.m_refreshInterval = nos.NumbersOnlyAsInt32(temp) * 1000
        props.m_databaseName = m_databaseName
        props.m_datasourceString = m_datasourceString

        m_lastThread = thread
        thread.RunWorkerAsync(props)

    End Sub
    ''' <summary>
    ''' Starts the indexing-overview worker. Its setup matches the database overview except for the
    ''' DoWork and ProgressChanged handlers and the settings class.
    ''' </summary>
    Sub StartIndexingOverviewThread()
        If m_lastThread IsNot Nothing Then
            If m_lastThread.IsBusy Then
                m_lastThread.CancelAsync()
            End If
        End If
        m_lastThread = Nothing

        Dim thread As New System.ComponentModel.BackgroundWorker
        thread.WorkerReportsProgress = True
        thread.WorkerSupportsCancellation = True
        AddHandler thread.DoWork, AddressOf IndexingOverviewBackgroundWorker_DoWork
        AddHandler thread.ProgressChanged, AddressOf IndexingOverview_ProgressChanged
        AddHandler thread.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted

        Dim props As New IndexingOverviewBackground

        Dim settings As New MyXmlSettingsFile
        Dim temp As String = settings.GetValue("DatabaseRefreshInterval", "5")
        Dim nos As New StringHelper

        props.m_sharedConnection = m_sharedConnection
        props.m_refreshInterval = nos.NumbersOnlyAsInt32(temp) * 1000
        props.m_databaseName = m_databaseName
        props.m_datasourceString = m_datasourceString

        m_lastThread = thread
        thread.RunWorkerAsync(props)

    End Sub

    ''' <summary>
    ''' Does no work if the ServerOverview control is absent. Otherwise it casts e.Argument back to
    ''' the object given to RunWorkerAsync and hands it, along with the worker and e, to
    ''' DisplayServerOverview.
    ''' </summary>
    Private Sub ServerOverviewBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        If Me.Controls("ServerOverview") Is Nothing Then Exit Sub
        Dim props As ServerOverviewBackground = e.Argument
        props.DisplayServerOverview(worker, e)
    End Sub

    ''' <summary>
    ''' Same as the server version, for the IndexingOverview control and DisplayIndexingOverview.
    ''' </summary>
    Private Sub IndexingOverviewBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        If Me.Controls("IndexingOverview") Is Nothing Then Exit Sub
        Dim props As IndexingOverviewBackground = e.Argument
        props.DisplayIndexingOverview(worker, e)
    End Sub


End Class
