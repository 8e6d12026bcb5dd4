' Builds the server overview page of the main form as a stack of horizontal panels. Each builder
' places its panel with LayoutHorizontalPanel at the slot given by m_layoutPanelOffset and then
' increments that offset, so panels appear in the order they are built. showServerOverviewPanel_1
' picks one of four historic-wait views for the connected instance. showServerOverviewPanel_2 adds
' the configuration, logins, instance report links and realtime chart panels, each chart loading
' its own data on a background worker from m_datasourceString. Realtime controls live in form
' fields so they can be disposed before being rebuilt, and chart click handlers route to
' showLoading, showXmlReportLoading or goTimer to open detail views.
Imports System.Data.SqlClient
Imports DatabaseHealthComponents

Partial Public Class MainForm


    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shown when the instance is monitored but has too little wait data. The Database object is
    ''' built from the historic connection with an empty database name only to read the server name
    ''' out of the connect string.
    ''' </summary>
    Private Sub showServerOverviewPanel_1_NotEnoughData(ByRef p As Panel)
        Try
            Dim historicPath As String = getHistoricDatabaseConnection()
            Dim db As New Database(historicPath, "")
            Dim serverName = db.getServerNameFromConnectString

            ' The label returned by addServerStatToPanel gets the same handler as the Test
            ' Connection button, so clicking the server name also opens the test dialog.
            AddHandler addServerStatToPanel(p, 25, 200, 20, 400, "Monitoring DB: " & serverName, "", 1).Click, AddressOf ServerOverviewPanel_1_Click_MonitoringDB

            AddHandler addButtonToPanel(p, 45, 200, 22, 110, "Test Connection", "").Click, AddressOf ServerOverviewPanel_1_Click_MonitoringDB

            addServerStatToPanel(p, 0, 400, 30, 400, "Not enough wait data yet.  Try again later.", "", 1)


        Catch ex As Exception
            ' Errors are reported through DebugMessages and swallowed, so a failure leaves a
            ' partly filled panel instead of stopping the page; the other builders follow the same
            ' pattern.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Used once the instance has enough history: the HistoricWaitsByDayForInstance chart fills the
    ''' panel and loads its own data on a background worker.
    ''' </summary>
    Private Sub showServerOverviewPanel_1_WithData(ByRef p As Panel, ByVal instanceName As String)
        Try

            Dim HistoricWaitsByDayForInstance As New HistoricWaitsByDayForInstance
            HistoricWaitsByDayForInstance.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top
            p.Controls.Add(HistoricWaitsByDayForInstance)
            setPanelChartPosition(HistoricWaitsByDayForInstance, p, 2)
            instanceName = FixupHistoricInstanceNameSelfMonitor(instanceName)
            ' The keys appended to the historic connection string name the application and point
            ' the chart at the DBHealthHistory database.
            HistoricWaitsByDayForInstance.StartThreadBackgroundWorker(getHistoricDatabaseConnection() & ";App=Database Health Monitor;database=DBHealthHistory", instanceName)
            AddHandler HistoricWaitsByDayForInstance.ChartClicked, AddressOf historicWaitsByDayForInstance_ChartClicked
            ' The extra offset step reserves a second layout slot, because the panel height is
            ' doubled on the next line; without it the following panel would land over the chart's
            ' lower half (a panel laid out at 80 becomes 160).
            m_layoutPanelOffset += 1
            p.Height = p.Height * 2

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Resetting the offset to 0 restarts the layout at the top, so the registration panel (if
    ''' needed) and this message are the first panels on the page.
    ''' </summary>
    Private Sub LoadNotLicensedPanel()
        Try
            m_layoutPanelOffset = 0
            layoutRegistrationPanelIfNeeded()
            Dim panel As New Panel
            LayoutHorizontalPanel(m_currentPanel, panel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1

            panel.Name = "NotLicensedPanel"
            addServerStatToPanel(panel, 25, 200, 20, 400, "You are connected to more SQL Servers than you are licensed for.", "", 1)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reserves one named slot in the layout and adds nothing to it.
    ''' </summary>
    Private Sub showAzureOverviewPanel_1()
        Dim panel1 As New Panel
        LayoutHorizontalPanel(m_currentPanel, panel1, m_layoutPanelOffset, 80)
        m_layoutPanelOffset += 1

        panel1.Name = "Azure Panel 1"

    End Sub

    ''' <summary>
    ''' Chooses the historic waits view. The ElseIf chain means each historic query runs only when
    ''' the earlier checks passed: no shared history connection shows the not-configured view, an
    ''' unmonitored instance the not-monitored view, a total wait under 100 the not-enough-data
    ''' view, and anything else the chart.
    ''' </summary>
    Private Sub showServerOverviewPanel_1()
        Try
            layoutRegistrationPanelIfNeeded()

            Dim db As New Database(m_datasourceString, m_databaseName)
            ' The port number is stripped before the instance name is used in the historic lookups
            ' below.
            Dim instanceName As String = db.getServerNameFromConnectStringWithoutPortNumber

            ' Must run before the m_sharedHistoryConnection test below, since that test decides
            ' which branch is taken.
            switchHistoricConnection()

            Dim panel1 As New Panel
            LayoutHorizontalPanel(m_currentPanel, panel1, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1
            panel1.Name = "HistoricWaitsPanel"


            'show the panel 
            If m_sharedHistoryConnection Is Nothing Then
                addTitleToPanel(panel1, "Historic Waits", "HistoricWaits", 140)
                showServerOverviewPanel_1_NotYetConfigured(panel1)


                'register for monitoring not yet setup for this instance
                'Give icon to activate from not activated


            ElseIf Not isInstanceBeingMonitoredHistoric(instanceName) Then
                addTitleToPanel(panel1, "Historic Waits", "HistoricWaits", 140)
                showServerOverviewPanel_1_NotBeingMonitored(panel1)

            ElseIf getTotalInstanceWaitTimeHistoric(instanceName) < 100 Then

                'database is being monitored, but still gathering data.  Wait for there to be some total
                addTitleToPanel(panel1, "Historic Waits", "HistoricWaits", 140)
                showServerOverviewPanel_1_NotEnoughData(panel1)

            Else
                'We have a working panel here already.

                'Actual panel information and updating is done in individual objects.
                showServerOverviewPanel_1_WithData(panel1, instanceName)
            End If


        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the historic database configuration dialog modally, then reloads the server overview
    ''' so the panel reflects the new settings.
    ''' </summary>
    Private Sub ServerOverviewPanel_1_Click(sender As Object, e As MouseEventArgs)

        Dim db As New Database(m_datasourceString, m_databaseName)
        Dim serverName = db.getServerName

        ConfigureHistoricDatabase.ShowDialog(m_datasourceString, m_databaseName, Me, serverName)
        showLoading("showServerOverviewPanel", "Server Overview :")
    End Sub


    ''' <summary>
    ''' Shared by the monitoring database label and the Test Connection button. It passes the
    ''' current data source, not the historic connection path.
    ''' </summary>
    Private Sub ServerOverviewPanel_1_Click_MonitoringDB(sender As Object, e As EventArgs)
        Dim db As New Database(m_datasourceString, m_databaseName)
        Dim serverName = db.getServerName

        TestHistoricMonitoringDB.ShowDialog(m_datasourceString, m_databaseName, Me, serverName)

    End Sub


    Private Sub historicWaitsByDayForInstance_ChartClicked(ByRef sender As Object, X As System.Int32, Y As System.Int32, ByVal tooltip As String)

        ' Control.ModifierKeys is read at click time, so Ctrl+click opens the Historic Viewer and
        ' a plain click opens the 30-day waits view.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            showLoading("ShowHistoricViewer", "Historic Viewer")
        Else

            showLoading("ShowHistoricWaits30Days", "Historic Waits")
        End If

    End Sub

    ''' <summary>
    ''' Creates the next panel in the layout. An empty title skips addTitleToPanel, which the
    ''' realtime chart panels rely on for untitled panels.
    ''' </summary>
    Private Function newServerOverviewPanel(ByVal title As String, ByVal name As String, Optional ByVal titleWidth As Integer = 140) As Panel

        Dim panel As New Panel
        LayoutHorizontalPanel(m_currentPanel, panel, m_layoutPanelOffset, 80)
        m_layoutPanelOffset += 1

        If title.Length > 0 Then
            addTitleToPanel(panel, title, name, titleWidth)
        End If

        Return panel
    End Function

    ''' <summary>
    ''' Disposes each realtime control and sets its field to Nothing, so the builders' Is Nothing
    ''' checks see no previous control when the page is rebuilt.
    ''' </summary>
    Private Sub clearServerOverviewBackgroundThreads()
        If Not m_realtimeConfigurationForInstance Is Nothing Then
            m_realtimeConfigurationForInstance.Dispose()
            m_realtimeConfigurationForInstance = Nothing
        End If

        If Not m_realtimePlanCacheForServer Is Nothing Then
            m_realtimePlanCacheForServer.Dispose()
            m_realtimePlanCacheForServer = Nothing
        End If

        If Not m_realtimeConfigurationForInstance Is Nothing Then
            m_realtimeConfigurationForInstance.Dispose()
            m_realtimeConfigurationForInstance = Nothing
        End If


        If Not m_realtimeConnectionsForInstance Is Nothing Then
            m_realtimeConnectionsForInstance.Dispose()
            m_realtimeConnectionsForInstance = Nothing
        End If

        If Not m_realtimePageWritesForInstance Is Nothing Then
            m_realtimePageWritesForInstance.Dispose()
            m_realtimePageWritesForInstance = Nothing
        End If

        If Not m_realtimePageReadsForInstance Is Nothing Then
            m_realtimePageReadsForInstance.Dispose()
            m_realtimePageReadsForInstance = Nothing
        End If

        If Not m_realtimeOnetimeUseForInstance Is Nothing Then
            m_realtimeOnetimeUseForInstance.Dispose()
            m_realtimeOnetimeUseForInstance = Nothing
        End If

        If Not m_realtimeNeedsParametersForInstance Is Nothing Then
            m_realtimeNeedsParametersForInstance.Dispose()
            m_realtimeNeedsParametersForInstance = Nothing
        End If

        If Not m_SsrsByTimePanel Is Nothing Then
            m_SsrsByTimePanel.Dispose()
            m_SsrsByTimePanel = Nothing
        End If

        If Not m_realtimeBlockingQueriesForInstance Is Nothing Then
            m_realtimeBlockingQueriesForInstance.Dispose()
            m_realtimeBlockingQueriesForInstance = Nothing
        End If

        If Not m_realtimeActiveQueriesForInstance Is Nothing Then
            m_realtimeActiveQueriesForInstance.Dispose()
            m_realtimeActiveQueriesForInstance = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Returns False only when the server-state permission is missing, leaving just the config
    ''' panel. Any exception caught in the first three sections returns True at once and skips the
    ''' sections after it.
    ''' </summary>
    Private Function showServerOverviewPanel_2() As Boolean
        Dim mySettingsFile1 As New MyXmlSettingsFile
        Try
            Dim panel As Panel


            ' The progress bar is stepped to 50, 60 and 70 as the sections are built.
            GenericProgressBar.Value = 50

            'Configuration Panel
            If Not m_realtimeConfigurationForInstance Is Nothing Then
                m_realtimeConfigurationForInstance.Dispose()
                m_realtimeConfigurationForInstance = Nothing
            End If

            panel = newServerOverviewPanel("Server Config", "ServerConfig", 140)
            Dim db As New Database(m_datasourceString, m_databaseName)

            ' The permission result is tested as text; any result containing "False" shows the
            ' permission link instead of the config chart.
            If db.CheckServerStatePermission.Contains("False") Then
                showServerOverviewPanel_2_NotEnoughPermissions(panel)
                Return False
            Else

                m_realtimeConfigurationForInstance = New RealtimeConfigurationForInstance
                m_realtimeConfigurationForInstance.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top
                m_realtimeConfigurationForInstance.BackColor = ColorHelper.getColors("horizontalpanelbackground")
                m_realtimeConfigurationForInstance.ForeColor = ColorHelper.getColors("horizontalpanelforeground")
                panel.Controls.Add(m_realtimeConfigurationForInstance)
                setPanelChartPosition(m_realtimeConfigurationForInstance, panel, 10)
                ' The background worker is started only after the control has been added and
                ' positioned in its panel.
                m_realtimeConfigurationForInstance.StartThreadBackgroundWorker(m_datasourceString)
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Return True
        End Try

        Try

            'Logins Panel
            If Not mySettingsFile1.isRegistrationCodeValid() Then
                ' Unregistered users get a registration prompt panel in place of the logins chart.
                showOnlyAvailbleForRegisteredUsers("Logins Panel and Reports")
            Else

                If Not m_loginsNumbersPanel Is Nothing Then
                    m_loginsNumbersPanel.Dispose()
                    m_loginsNumbersPanel = Nothing
                End If

                ' Built directly rather than with newServerOverviewPanel so the border can be
                ' removed before the chart is placed.
                Dim panel1 As New Panel
                LayoutHorizontalPanel(m_currentPanel, panel1, m_layoutPanelOffset, 80)
                panel1.BorderStyle = BorderStyle.None
                m_layoutPanelOffset += 1
                addTitleToPanel(panel1, "", "LoginsNumbers", 140)
                m_loginsNumbersPanel = New LoginsNumbers()

                'Anchor
                m_loginsNumbersPanel.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top

                'add this after we add its point size to the fixed charts.
                panel1.Controls.Add(m_loginsNumbersPanel)

                m_loginsNumbersPanel.Visible = True
                m_loginsNumbersPanel.Location = New Point(-1, -2)
                ' The chart is sized to fill the panel after it is added, offset slightly up and
                ' left by the location set above.
                m_loginsNumbersPanel.Size = New Size(panel1.Width, panel1.Height)
                m_loginsNumbersPanel.StartThreadBackgroundWorker(m_datasourceString)

                AddHandler m_loginsNumbersPanel.ChartClicked, AddressOf m_LoginsNumbersPanel_ChartClicked


            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Return True
        End Try

        Try


            'added as reports progress bar.
            GenericProgressBar.Value = 60

            'Common Reports
            Dim panel4 As Panel
            panel4 = newServerOverviewPanel("Instance Reports", "InstanceReports", 200)
            Dim i As Integer

            ' Sorting moves Nothing entries to the front of each array; the loops below skip them,
            ' and the named reports come out in alphabetical order.
            Array.Sort(m_instanceReportList)
            Array.Sort(m_recInstanceReportList)

            'm_instanceReportList (instance report files) m_recInstanceReportList  )
            Dim ReportLinkBox As New ComboBox
            ReportLinkBox.DropDownHeight = 240


            ' mydic maps report name to use count, read from the InstanceReportHistory setting.
            ' The descending list is a snapshot, so mydic.Remove inside the loop below does not
            ' disturb the iteration.
            Dim mydic As Dictionary(Of String, Integer) = GetDict(mySettingsFile1.GetValue("InstanceReportHistory", ""))
            Dim numberOfOccurrences2 As List(Of KeyValuePair(Of String, Integer)) = mydic.OrderByDescending(Function(x) x.Value).ToList()
            ' Column width is 120 pixels, or 100 when the panel is narrower than 1250.
            Dim ReportsPerRow As Integer = 120                              'width
            Dim ReportLinkCount As Integer = 0
            If panel4.Width < 1250 Then
                ReportsPerRow = 100
            End If

            ' Despite its name, this is the total number of link slots: three per column, with two
            ' columns' worth held back. Width 1300 gives (10.83 - 2) * 3 = 26.5 slots; width 1000
            ' gives (10 - 2) * 3 = 24.
            Dim RowCount As Double = (panel4.Width / ReportsPerRow - 2) * 3
            '============
            'combobox
            ReportLinkBox.Top = 26
            ' The combo box takes column 0, so links start in column 1.
            ReportLinkBox.Left = 5 + 0 * ReportsPerRow
            ReportLinkBox.DropDownWidth = ReportsPerRow
            ReportLinkBox.Width = ReportsPerRow

            ' Every named report goes into the combo box and gets a zero count in mydic, so it is
            ' kept when the history is saved.
            For i = 0 To m_instanceReportList.Count - 1
                If (Not m_instanceReportList(i) Is Nothing) Then
                    ReportLinkBox.Items.Add(m_instanceReportList(i))
                    If Not mydic.ContainsKey(m_instanceReportList(i)) Then
                        mydic.Add(m_instanceReportList(i), 0)
                    End If
                End If
            Next

            ' The Most Used section appears only if at least one report has been used. Its label
            ' takes the top row of column 1.
            If mydic.Values.Any(Function(x) x > 0) Then
                '========================
                addlabelToPanel(panel4, 2, 30 + ReportsPerRow, 24, ReportsPerRow, "Most Used", "MostUsed")
                'note that the first row is taken for the ReportLinkBox.

                For Each kvp As KeyValuePair(Of String, Integer) In numberOfOccurrences2

                    ' History entries that are no longer instance reports are removed, so they are
                    ' dropped when the history is saved.
                    If m_instanceReportList.Contains(kvp.Key) Then

                        ' Because the list is sorted by count, the first zero count ends the
                        ' section. The section also ends once all slots are used.
                        If kvp.Value >= 1 And ReportLinkCount < RowCount Then
                            ReportLinkCount = ReportLinkCount + 1
                            ' A report shown as most used is removed from the recommended list, so
                            ' it is not listed twice.
                            RemoveValueFromArray(m_recInstanceReportList, kvp.Key)
                            ' Slot n goes to row (n+3) Mod 3 and column (n+3) \ 3. Count 1 is at
                            ' top 26, left 135; count 2 at top 50, left 135; count 3 wraps to top
                            ' 2, left 255 (with 120-pixel columns).
                            addReportLinkToPanel(panel4, 2 + ((ReportLinkCount + 3) Mod 3) * 24, 15 + ((ReportLinkCount + 3) \ 3) * ReportsPerRow, 24, ReportsPerRow, kvp.Key, "TestReport")
                        Else
                            Exit For
                        End If
                    Else
                        'remove them from recent list, if not an instance report
                        mydic.Remove(kvp.Key)

                    End If
                Next
                ' Counts the Most Used label's slot along with its links.
                ReportLinkCount = ReportLinkCount + 1
            End If

            ' Rounds up to a multiple of three so Recommended starts at the top of a new column.
            ' For example, 4 becomes 6, while 3 stays 3 and puts the label at column 2.
            ReportLinkCount = Math.Ceiling(ReportLinkCount / 3) * 3 'the next row
            '========================
            'new reports added on updates

            If ReportLinkCount < RowCount And m_recInstanceReportList.Any(Function(x) x IsNot Nothing) Then
                ' The label takes the slot at the current count without incrementing it; the first
                ' recommended link then moves to the next row.
                addlabelToPanel(panel4, 2 + ((ReportLinkCount + 3) Mod 3) * 24, 15 + ((ReportLinkCount + 3) \ 3) * ReportsPerRow, 24, ReportsPerRow, "Recommended", "Recommended")

                For i = 0 To m_recInstanceReportList.Count - 1

                    ' The capacity check sits inside the loop, so recommended reports beyond the
                    ' slot count are skipped.
                    If (Not m_recInstanceReportList(i) Is Nothing) And (ReportLinkCount < RowCount) Then
                        ReportLinkCount = ReportLinkCount + 1
                        ' Newly recommended reports are recorded with a zero count so they persist
                        ' in the saved history.
                        If Not mydic.ContainsKey(m_recInstanceReportList(i)) Then
                            mydic.Add(m_recInstanceReportList(i), 0)
                        End If
                        addReportLinkToPanel(panel4, 2 + ((ReportLinkCount + 3) Mod 3) * 24, 15 + ((ReportLinkCount + 3) \ 3) * ReportsPerRow, 24, ReportsPerRow, m_recInstanceReportList(i), "TestReport")
                    End If
                Next

            End If
            ' The history is written back on every build, including zero counts just added and
            ' entries removed above.
            mySettingsFile1.SetValue("InstanceReportHistory", GetLine(mydic))
            mySettingsFile1.Save()

            ' Choosing a report in the combo box is handled by ReportLinkBox_Click.
            AddHandler ReportLinkBox.SelectedIndexChanged, AddressOf ReportLinkBox_Click
            panel4.Controls.Add(ReportLinkBox)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            Return True
        End Try

        Try

            'added as reports progress bar.
            GenericProgressBar.Value = 70

            'Plan Cache Panel
            If Not m_realtimePlanCacheForServer Is Nothing Then
                m_realtimePlanCacheForServer.Dispose()
                m_realtimePlanCacheForServer = Nothing
            End If


            Dim panel5 As Panel
            ' The three untitled chart panels are stacked in order: blocking queries, active
            ' queries, then plan cache. Each chart is started on its own background worker and
            ' wired to a click handler.
            panel5 = newServerOverviewPanel("", "Blocking Queries", 140)
            m_realtimeBlockingQueriesForInstance = New RealtimeBlockingQueriesForInstance
            m_realtimeBlockingQueriesForInstance.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top
            setPanelChartPosition(m_realtimeBlockingQueriesForInstance, panel5, 0)
            panel5.Controls.Add(m_realtimeBlockingQueriesForInstance)
            m_realtimeBlockingQueriesForInstance.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler m_realtimeBlockingQueriesForInstance.ChartClicked, AddressOf realtimeBlockingQueriesForInstance_ChartClicked

            Dim panel7 As Panel
            panel7 = newServerOverviewPanel("", "Active Queries", 140)
            m_realtimeActiveQueriesForInstance = New RealtimeActiveQueriesForInstance
            m_realtimeActiveQueriesForInstance.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top
            setPanelChartPosition(m_realtimeActiveQueriesForInstance, panel7, 0)
            panel7.Controls.Add(m_realtimeActiveQueriesForInstance)
            m_realtimeActiveQueriesForInstance.StartThreadBackgroundWorker(m_datasourceString)
            AddHandler m_realtimeActiveQueriesForInstance.ChartClicked, AddressOf realtimeActiveQueriesForInstance_ChartClicked

            Dim panel6 As Panel
            panel6 = newServerOverviewPanel("", "PlanCache", 140)
            m_realtimePlanCacheForServer = New RealtimePlanCacheForInstance
            m_realtimePlanCacheForServer.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top

            setPanelChartPosition(m_realtimePlanCacheForServer, panel6, 0)
            panel6.Controls.Add(m_realtimePlanCacheForServer)
            m_realtimePlanCacheForServer.StartThreadBackgroundWorker(m_datasourceString)

            AddHandler m_realtimePlanCacheForServer.ChartClicked, AddressOf realtimePlanCacheForServer_ChartClicked

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
        Return True
    End Function

    Private Sub showServerOverviewPanel_2_NotEnoughPermissions(ByRef p As Panel)
        Try

            ' Shows a website link pointing at the permissions tip path.
            addWebsiteLinkToPanel(p, 25, 200, 20, 400, "ServerState Permission Missing from configured user", "about/tips/user-permissions/")
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a registration prompt. The picture, each text line and the panel itself open the
    ''' settings dialog through ClickPanelToRegister.
    ''' </summary>
    Private Sub showOnlyAvailbleForRegisteredUsers(ByVal whatsMissing As String)
        Try

            Dim LoginsPanel As New Panel
            LayoutHorizontalPanel(m_currentPanel, LoginsPanel, m_layoutPanelOffset, 80)
            m_layoutPanelOffset += 1

            LoginsPanel.Name = "Need to Register Panel"


            Dim pictureSSRS As New PictureBox
            pictureSSRS.Name = "Register"
            pictureSSRS.Image = My.Resources.Register
            pictureSSRS.BackColor = Color.White

            pictureSSRS.SizeMode = PictureBoxSizeMode.StretchImage
            AddHandler pictureSSRS.Click, AddressOf ClickPanelToRegister
            pictureSSRS.Location = New Point(10, 10)
            pictureSSRS.Visible = True
            pictureSSRS.Width = 160
            pictureSSRS.Height = 50

            AddHandler LoginsPanel.Click, AddressOf Crowdfunding_Click
            LoginsPanel.Controls.Add(pictureSSRS)

            AddHandler addServerStatToPanel(LoginsPanel, 15, 200, 20, 400, "The " & whatsMissing & " is only available to registered users.", "", 1).Click, AddressOf ClickPanelToRegister
            AddHandler addServerStatToPanel(LoginsPanel, 35, 200, 20, 400, "To enable all the latest features and get rid of advertising, please register.", "", 1).Click, AddressOf ClickPanelToRegister
            AddHandler addServerStatToPanel(LoginsPanel, 55, 200, 20, 400, "Register for my newsletter and get a free registration code.", "", 1).Click, AddressOf ClickPanelToRegister
            ' The panel now has two click handlers, Crowdfunding_Click and ClickPanelToRegister,
            ' and both run on a click in the order they were added.
            AddHandler LoginsPanel.Click, AddressOf ClickPanelToRegister


        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' After the settings dialog closes, the tree's selection is cleared and then restored. Setting
    ''' the same node again would not count as a new selection, so clearing it first makes the tree
    ''' handle the selection again for the current node.
    ''' </summary>
    Private Sub ClickPanelToRegister(sender As Object, e As MouseEventArgs)
        SettingsDialog.ShowDialog(Me)
        Dim selectedNode = Tree.SelectedNode
        Tree.SelectedNode = Nothing
        Tree.SelectedNode = selectedNode
    End Sub

    Private Sub m_LoginsNumbersPanel_ChartClicked(ByRef sender As Object, X As Int32, name As String)
        ' The clicked name is stored before showLoading is called, so it is in place when the
        ' logins view is loaded.
        m_timerExtraParam = name
        showLoading("LoginsForInstance", "Logins For Instance")
    End Sub


    Private Sub realtimePlanCacheForServer_ChartClicked(ByRef sender As Object, X As System.Int32, Y As System.Int32, ByVal tooltip As String)

        showLoading("ShowPlanCache", "Plan Cache By Database")

    End Sub

    Private Sub realtimeBlockingQueriesForInstance_ChartClicked(ByRef sender As Object, X As System.Int32, Y As System.Int32, ByVal tooltip As String)
        showXmlReportLoading("Blocking Queries")
    End Sub

    Private Sub realtimeActiveQueriesForInstance_ChartClicked(ByRef sender As Object, X As System.Int32, Y As System.Int32, ByVal tooltip As String)
        showXmlReportLoading("What is Active")
    End Sub

    Private Sub m_SsrsByTimePanel_ChartClicked(ByRef sender As Object, X As System.Int32, Y As System.Int32, ByVal tooltip As String)


        ' Unlike the other chart handlers, this one goes through goTimer rather than showLoading.
        goTimer("SsrsRecentlyRunReports", &HA)

    End Sub


End Class
