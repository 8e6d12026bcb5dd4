' Builds the historic waits screen from stored wait history: a chart or module-driven view for the
' chosen mode, plus a list of queries and their waits. The screen state lives in shared form
' fields: toolbar mode, range, granularity, filters and the centre time m_historicDateTime. The
' chart, scroll bar and click handlers change these fields and call ShowHistoricWaits30Days again
' to redraw. That method turns the centre time and range into date strings with
' calculateTimeRange, adds the wait-exclusion list from getSkipWaits, and binds empty filters as
' SQL NULL.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization.Charting
Imports DatabaseHealth2.HistoricModule

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the zoom range and a centre time into the start and end strings passed to the history
    ''' query. Most ranges end at dt and reach back, so Zoom2Weeks on 03/20 gives 03/06 to 03/20.
    ''' Zoom1Day runs from dt's day to the next day. Zoom1Hour rounds to whole hours, so 14:37 gives
    ''' 14:00 to 15:00. An unknown range falls back to one month.
    ''' </summary>
    Private Sub calculateTimeRange(ByRef startDate As String, ByRef endDate As String, ByVal dt As DateTime)
        Select Case m_toolbarHistoricRange
            Case "Zoom1Year"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddMonths(-12), "MM/dd/yyyy")
            Case "Zoom6Months"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddMonths(-6), "MM/dd/yyyy")
            Case "Zoom3Months"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddMonths(-3), "MM/dd/yyyy")
            Case "Zoom2Months"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddMonths(-2), "MM/dd/yyyy")
            Case "Zoom1Month"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddMonths(-1), "MM/dd/yyyy")
            Case "Zoom2Weeks"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddDays(-14), "MM/dd/yyyy")
            Case "Zoom1Week"
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddDays(-7), "MM/dd/yyyy")
            Case "Zoom1Day"
                endDate = Format(dt.AddDays(1), "MM/dd/yyyy")
                startDate = Format(dt, "MM/dd/yyyy")
            Case "Zoom1Hour"
                endDate = Format(dt.AddHours(1), "MM/dd/yyyy HH:00")
                startDate = Format(dt, "MM/dd/yyyy HH:00")
            ' A ten-minute window that ends one minute after dt: 14:37 gives 14:28 to 14:38.
            Case "Zoom1Minute"
                endDate = Format(dt.AddMinutes(1), "MM/dd/yyyy HH:mm")
                startDate = Format(dt.AddMinutes(-9), "MM/dd/yyyy HH:mm")
            Case Else
                endDate = Format(dt, "MM/dd/yyyy")
                startDate = Format(dt.AddMonths(-1), "MM/dd/yyyy")
        End Select
    End Sub

    ''' <summary>
    ''' Builds the quoted list that replaces %%SKIP_WAITS_LIST%% in the query text. The result
    ''' always holds at least one quoted literal: '' when nothing is hidden, 'CXPACKET',
    ''' 'TRACEWRITE', or 'CXPACKET', 'TRACEWRITE' when both are hidden.
    ''' </summary>
    Public Function getSkipWaits() As String
        Dim txt = "''"
        If m_toolbarHistoricHideCXPacket.Length > 0 Then
            txt = "'CXPACKET'"
        End If
        If m_toolbarHistoricHideTracewrite.Length > 0 Then
            ' A length of 2 means txt still holds the empty placeholder '', which is dropped
            ' rather than followed by a comma.
            If txt.Length > 2 Then
                txt = txt & ", "
            Else
                txt = ""
            End If
            txt = txt & "'TRACEWRITE'"
        End If
        getSkipWaits = txt
    End Function

    Public Sub ShowHistoricWaitsDatabaseChart_Click(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        ' An empty tooltip means no item was hit, so nothing changes. Otherwise the filter is set
        ' and the day view is redrawn with the current range and granularity. The reload takes the
        ' filter from m_databaseName, so the clicked database is selected too.
        If tooltip.Length > 0 Then
            m_toolbarHistoricType = "ViewByDay"
            m_toolbarHistoricDatabase = tooltip
            m_databaseName = tooltip
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
        End If
    End Sub

    ''' <summary>
    ''' Adds a VarChar parameter named with an @ prefix. An empty value is bound as DBNull, so the
    ''' query sees NULL for a filter that is not set. paramValue must not be Nothing, since its
    ''' Length is read.
    ''' </summary>
    Private Sub historicWaitsReportSetParamVarChar(ByRef command As SqlCommand, paramName As String, paramValue As String)
        command.Parameters.Add("@" & paramName, SqlDbType.VarChar)
        If paramValue.Length > 0 Then
            command.Parameters("@" & paramName).Value = paramValue
        Else
            command.Parameters("@" & paramName).Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' A click on a login bar sets the login filter and redraws the day view. The database filter
    ''' is left to whatever m_databaseName holds, because the reload copies it from there.
    ''' </summary>
    Public Sub ShowHistoricWaitsLoginChart_Click(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        If tooltip.Length > 0 Then
            m_toolbarHistoricType = "ViewByDay"
            m_toolbarHistoricLogin = tooltip
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
        End If
    End Sub

    ''' <summary>
    ''' Fills the seven VarChar parameters of a history query. The range and the database, login and
    ''' host filters come from the toolbar fields, and each empty one becomes NULL.
    ''' </summary>
    Public Sub historicWaitsSetParams(ByRef command As SqlCommand, ByVal instanceName As String, ByVal startDate As String, ByVal endDate As String)
        historicWaitsReportSetParamVarChar(command, "instanceName", instanceName)
        historicWaitsReportSetParamVarChar(command, "Zoom", m_toolbarHistoricRange)
        historicWaitsReportSetParamVarChar(command, "dbName", m_toolbarHistoricDatabase)
        historicWaitsReportSetParamVarChar(command, "loginName", m_toolbarHistoricLogin)
        historicWaitsReportSetParamVarChar(command, "hostName", m_toolbarHistoricHost)
        historicWaitsReportSetParamVarChar(command, "strStartDate", startDate)
        historicWaitsReportSetParamVarChar(command, "strEndDate", endDate)
    End Sub

    ''' <summary>
    ''' Same as the login handler, but sets the host filter.
    ''' </summary>
    Public Sub ShowHistoricWaitsHostChart_Click(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        If tooltip.Length > 0 Then
            m_toolbarHistoricType = "ViewByDay"
            m_toolbarHistoricHost = tooltip
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
        End If
    End Sub

    ''' <summary>
    ''' Passes the instance name, with the history database connection, to the module's self-monitor
    ''' fixup, and returns its result.
    ''' </summary>
    Public Function FixupHistoricInstanceNameSelfMonitor(ByVal instanceName As String)
        FixupHistoricInstanceNameSelfMonitor = HistoricWaitsModule.fixupHistoricInstanceNameSelfMonitor(instanceName, getHistoricDatabaseConnection())
    End Function

    ''' <summary>
    ''' Replaces the current view with a panel holding a HistoricViewer that fills the panel. The
    ''' list view reference is cleared because no list view remains on screen.
    ''' </summary>
    Private Sub ShowHistoricViewer()
        removeAllListViewsAndCharts()
        Dim p As New Panel
        p.Name = "HistoricViewerPanel"
        m_currentListView = Nothing
        hideAllPanelsShowOne(p, "Database Health Monitor - Historic Viewer")

        ' The viewer is handed the shared history connection on the next line, so it is connected
        ' first.
        connectSharedHistoryConnectionIfNotConnected()

        Dim hv As New HistoricViewer
        hv.setSharedHistoryConnection(m_sharedHistoryConnection)
        hv.Width = p.Width - 4
        hv.Height = p.Height - 4
        ' Anchored on all four sides, the viewer grows and shrinks with the panel. It starts 4
        ' pixels smaller in each direction.
        hv.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
        hv.initializeHistoric()
        p.Controls.Add(hv)
    End Sub


    ' ################################################################################################################
    ' This displays historic waits grouped by interval.
    ' ################################################################################################################
    Private Sub ShowHistoricWaits30Days(Optional ByVal reloadMode As String = "", Optional ByVal reloadRange As String = "", Optional ByVal reloadGranularity As String = "", Optional ByVal skip_scrollbar As Boolean = False)
        ' Called with all three mode arguments empty, this is a first load: it resets the time and
        ' picks default zoom settings. With arguments it is a reload that reuses the existing list
        ' view and toolbar.
        Dim q As New Query

        ' Modify the toolbar if this is first load.
        m_toolbarHistoricType = reloadMode
        m_toolbarHistoricRange = reloadRange
        m_toolbarHistoricGranularity = reloadGranularity
        ' m_databaseName wins whenever it is set. The nested tests leave the database filter equal
        ' to it, and an empty m_databaseName clears the filter. This is why the click handlers
        ' that set m_databaseName also change what gets reloaded.
        If m_databaseName.Length > 0 Then
            If m_toolbarHistoricDatabase.Length = 0 Then
                m_toolbarHistoricDatabase = m_databaseName
            Else
                If m_databaseName <> m_toolbarHistoricDatabase Then
                    m_toolbarHistoricDatabase = m_databaseName
                End If
            End If
        Else
            m_toolbarHistoricDatabase = ""
        End If
        Tree.SelectedNode = Nothing
        ' Refreshes the toolbar filter lists after a short delay rather than inline.
        goTimer("setToolBarFilterListValues", 100)

        ' First load: centre on now. Use a week of daily bars when the instance has more than 3
        ' days of waits, otherwise a day of hourly bars.
        If reloadMode & reloadRange & reloadGranularity = "" Then
            m_historicDateTime = Now()
            removeAllListViewsAndCharts()

            m_toolbarHistoricType = "ViewByDay"
            If getDaysOfWaitsForInstance() > 3 Then
                m_toolbarHistoricRange = "Zoom1Week"
                m_toolbarHistoricGranularity = "GranularityDay"
            Else
                m_toolbarHistoricRange = "Zoom1Day"
                m_toolbarHistoricGranularity = "GranularityHour"
            End If
        End If

        startProgressBar()

        connectSharedHistoryConnectionIfNotConnected()

        ' A friendly server name.
        Dim dd As New Database(m_datasourceString)
        Dim full_server_name As String = dd.getServerNameFromConnectStringWithoutPortNumber()
        Dim trimmed_server_name As String = full_server_name
        ' The fixed-up name is used for the queries. The trimmed original is kept for the window
        ' title.
        full_server_name = FixupHistoricInstanceNameSelfMonitor(full_server_name)

        ' A friendly start and end time for the scroll bar.
        Dim startDate, endDate As String
        startDate = ""
        endDate = ""

        enableDisableGranularity()
        ' startDate and endDate are filled in here by reference. They feed the range label, the
        ' chart and the list query alike.
        calculateTimeRange(startDate, endDate, m_historicDateTime)
        setToolBarLabelText("DateRange", startDate + " to " + endDate)

        Dim viewMode As String = reloadMode
        If viewMode = "" Then
            viewMode = "ViewByDay"
        End If

        ' Only the day and query views build a chart here, and each wires both Click and
        ' DoubleClick to one handler, so a single click already drills in. The database, login and
        ' host views are drawn entirely by the module.
        Select Case viewMode
            Case "ViewByDay"
                Dim webChart As New System.Windows.Forms.DataVisualization.Charting.Chart
                HistoricWaitsModule.ShowHistoricWaitsByDay(webChart, full_server_name, startDate, endDate, m_toolbarHistoricGranularity, m_sharedHistoryConnection, getSkipWaits())
                AddHandler webChart.DoubleClick, AddressOf ShowHistoricWaitsChart_DoubleClick
                AddHandler webChart.Click, AddressOf ShowHistoricWaitsChart_DoubleClick
                ControlsAddChart(webChart)
            Case "ViewByQuery"
                Dim webChart As New System.Windows.Forms.DataVisualization.Charting.Chart
                HistoricWaitsModule.ShowHistoricWaitsByQuery(webChart, full_server_name, startDate, endDate, m_sharedHistoryConnection, getSkipWaits())
                AddHandler webChart.DoubleClick, AddressOf ShowHistoricWaits30DaysQueryChart_DoubleClick
                AddHandler webChart.Click, AddressOf ShowHistoricWaits30DaysQueryChart_DoubleClick
                ControlsAddChart(webChart)
            Case "ViewByDatabase"
                HistoricWaitsModule.ShowHistoricWaitsByDatabase(full_server_name, startDate, endDate, m_sharedHistoryConnection, getSkipWaits())
            Case "ViewByLogin"
                HistoricWaitsModule.ShowHistoricWaitsByLogin(full_server_name, startDate, endDate, m_sharedHistoryConnection, getSkipWaits())
            Case "ViewByHost"
                HistoricWaitsModule.ShowHistoricWaitsByHost(full_server_name, startDate, endDate, m_sharedHistoryConnection, getSkipWaits())
        End Select
        Me.GenericProgressBar.Value = 50
        Me.GenericProgressBar.Visible = False

        Dim iv As New EnhancedListView

        ' A reload finds the existing list by its control name in Me.Controls and clears it. It
        ' therefore expects an earlier first load to have placed a control with that name there.
        If reloadMode & reloadRange & reloadGranularity = "" Then
            iv.Name = "HistoricWaitsListView"
        Else
            ' Reloading this listview.
            iv = Me.Controls("HistoricWaitsListView")
            iv.Clear()
        End If
        iv.MakeColumnHeaders("Waits", 100, HorizontalAlignment.Center, _
                                 "Database", 100, HorizontalAlignment.Left, _
                                 "Query", 1000, HorizontalAlignment.Left)

        Dim count As Integer
        Try
            count = 0
            Dim query_text As String = My.Resources.tsqlHistoricWaitsForTimeRange
            ' The skip list is spliced into the text, while every filter value goes in as a
            ' parameter.
            query_text = query_text.Replace("%%SKIP_WAITS_LIST%%", getSkipWaits())
            Dim command As New SqlCommand(query_text, m_sharedHistoryConnection)

            ' Unlike historicWaitsSetParams, no Zoom parameter is added here.
            historicWaitsReportSetParamVarChar(command, "instanceName", full_server_name)
            historicWaitsReportSetParamVarChar(command, "dbName", m_toolbarHistoricDatabase)
            historicWaitsReportSetParamVarChar(command, "loginName", m_toolbarHistoricLogin)
            historicWaitsReportSetParamVarChar(command, "hostName", m_toolbarHistoricHost)
            historicWaitsReportSetParamVarChar(command, "strStartDate", startDate)
            historicWaitsReportSetParamVarChar(command, "strEndDate", endDate)

            Dim Reader As SqlDataReader = q.WrapExecuteReader(command, 90)
            count = 0
            While Reader.Read
                count = count + 1
                Dim item As New ListViewItem
                ' Reader column 1 goes to Waits, column 2 trimmed to Database, and column 0 to
                ' Query. The list double-click handler depends on this order.
                item.Text = Reader.Item(1).ToString()
                item.SubItems.Add(Reader.Item(2).ToString().Trim())
                item.SubItems.Add(Reader.Item(0))

                iv.Items.Add(item)
            End While
            Reader.Close()
        Catch exception As System.Exception
            Dim text As String
            text = exception.Message
            DebugMessages.Send(text, DebugMessages.MessageTypes.MSG_ERROR)
            Return
        End Try

        iv.resizeColumnBestFit(0)
        iv.resizeColumnBestFit(1)
        iv.resizeColumnBestFit(2)
        ' Handlers and panel setup run only on first load, so repeated reloads of the same list
        ' view don't attach the double-click handler again. The range label is written once more
        ' after the toolbar is built.
        If reloadMode & reloadRange & reloadGranularity = "" Then
            AddHandler iv.DoubleClick, AddressOf ShowHistoricWaitsListView_DoubleClick
            If m_databaseName.Length > 0 Then
                hideAllPanelsShowOneListView(iv, "Historic Waits for " + m_databaseName)
            Else
                hideAllPanelsShowOneListView(iv, "Historic Waits for " + trimmed_server_name)
            End If
            SetupHistoricWaitsToolbar()
            setToolBarLabelText("DateRange", startDate + " to " + endDate)
        End If
        If viewMode = "ViewByDay" Then
            m_scrollBar.Visible = True
            ' The scroll bar handler passes True, so a reload it starts does not reposition the
            ' bar that raised it.
            If skip_scrollbar = False Then
                SetScrollPosition()
            End If
        End If
        setCurrentPanelSize()
        FinishProgressBar()
    End Sub


    ''' <summary>
    ''' Opens the query advisor for the first selected row: sub-item 1 is the database, sub-item 2
    ''' the query text. At least one row must be selected.
    ''' </summary>
    Public Sub ShowHistoricWaitsListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim d As New Database(m_datasourceString)
        HistoricQueryWaitsAdvisor.ShowDialog(m_datasourceString, m_currentListView.SelectedItems(0).SubItems(1).Text, Me, m_currentListView.SelectedItems(0).SubItems(2).Text, d.getServerName())
    End Sub


    ''' <summary>
    ''' Drills one level deeper on the clicked bar and recentres the view on that bar's time, which
    ''' is taken from its tooltip.
    ''' </summary>
    Public Sub ShowHistoricWaitsChart_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim hrt As HitTestResult = m_currentChart.HitTest(e.X, e.Y)
        Dim i As Integer = 1

        Try
            ' A click in the empty space above a column misses it, so the hit test steps down one
            ' pixel at a time, for up to 999 pixels. It stops at the first data point or at the
            ' axis labels. Any exception ends the search and keeps the last result.
            Do While hrt.PointIndex < 0 And i < 1000 And hrt.ChartElementType <> ChartElementType.AxisLabels
                hrt = m_currentChart.HitTest(e.X, e.Y + i, True)
                i = i + 1
            Loop
        Catch ex As Exception
        End Try

        If hrt.ChartElementType = ChartElementType.DataPoint Or _
            hrt.ChartElementType = ChartElementType.DataPointLabel Then
            Dim point As DataPoint = m_currentChart.Series(0).Points(hrt.PointIndex)
            m_historicTime = point.ToolTip
            ' The tooltip must hold a date-time string, because it becomes the new centre time for
            ' calculateTimeRange.
            m_historicDateTime = Convert.ToDateTime(point.ToolTip)

            ' Each granularity steps one level finer with a matching range. For example, Hour
            ' becomes Minute with Zoom1Hour, so a bar at 14:00 reloads 14:00 to 15:00. Minute and
            ' Second switch to the per-query view over a ten-minute window, and Second stays at
            ' Second.
            Select Case m_toolbarHistoricGranularity
                Case "GranularityMonth"
                    m_toolbarHistoricGranularity = "GranularityDay"
                    m_toolbarHistoricRange = "Zoom1Month"
                    ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
                Case "GranularityWeek"
                    m_toolbarHistoricGranularity = "GranularityDay"
                    m_toolbarHistoricRange = "Zoom1Week"
                    ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
                Case "GranularityDay"
                    m_toolbarHistoricGranularity = "GranularityHour"
                    m_toolbarHistoricRange = "Zoom1Day"
                    ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
                Case "GranularityHour"
                    m_toolbarHistoricGranularity = "GranularityMinute"
                    m_toolbarHistoricRange = "Zoom1Hour"
                    ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
                Case "GranularityMinute"
                    m_toolbarHistoricGranularity = "GranularitySecond"
                    m_toolbarHistoricRange = "Zoom1Minute"
                    m_toolbarHistoricType = "ViewByQuery"
                    ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
                Case "GranularitySecond"
                    m_toolbarHistoricGranularity = "GranularitySecond"
                    m_toolbarHistoricRange = "Zoom1Minute"
                    m_toolbarHistoricType = "ViewByQuery"
                    ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity)
            End Select

            ' Every granularity button is greyed first, then the active one, found by its control
            ' name, is shown white.
            Me.grayToolbarItem("GranularityMonth")
            Me.grayToolbarItem("GranularityWeek")
            Me.grayToolbarItem("GranularityDay")
            Me.grayToolbarItem("GranularityHour")
            Me.grayToolbarItem("GranularityMinute")
            Me.grayToolbarItem("GranularitySecond")
            If m_toolbarPanel IsNot Nothing Then
                If Me.m_toolbarPanel.Controls.Item(m_toolbarHistoricGranularity) IsNot Nothing Then
                    Me.m_toolbarPanel.Controls.Item(m_toolbarHistoricGranularity).BackColor = Color.White
                End If
            End If
            enableDisableGranularity()
            enableDisableZoom(m_toolbarHistoricRange)

        End If
    End Sub

    ''' <summary>
    ''' In the query view each point's tooltip is "database : query". It is split at the first " :
    ''' ", so "Sales : SELECT 1" opens the advisor for database Sales and query SELECT 1. A tooltip
    ''' without the separator, or with nothing before it, is ignored.
    ''' </summary>
    Private Sub ShowHistoricWaits30DaysQueryChart_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim hrt As HitTestResult = m_currentChart.HitTest(e.X, e.Y)
        If hrt.ChartElementType = ChartElementType.DataPoint Or _
            hrt.ChartElementType = ChartElementType.DataPointLabel Then
            Dim point As DataPoint = m_currentChart.Series(0).Points(hrt.PointIndex)
            Dim sep As Integer = point.ToolTip.IndexOf(" : ")
            If sep > 0 Then
                Dim dbname As String = point.ToolTip.Substring(0, sep)
                Dim querystring As String = point.ToolTip.Substring(sep + 3)
                Dim db As New Database(m_datasourceString, dbname)
                HistoricQueryWaitsAdvisor.ShowDialog(m_datasourceString, dbname, Me, querystring, db.getServerNameFromConnectString())
            End If
        End If
    End Sub

    Private Sub SettingsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim node As TreeNode

        ' Setting the selected node to Nothing and back makes the tree see a new selection, so the
        ' current view reloads with any changed settings.
        SettingsDialog.ShowDialog(Me)
        node = Tree.SelectedNode
        Tree.SelectedNode = Nothing
        Tree.SelectedNode = node

    End Sub

    ' ################################################################################################################
    ' Set the historic scroll bar.
    ' ################################################################################################################
    Private Sub SetScrollPosition()
        ' Positions the bar within the instance's known history span, using the current centre
        ' time and zoom range.
        HistoricWaitsModule.setScrollPosition(m_scrollBar, m_historicStartTimeForInstance, m_historicEndTimeForInstance, m_historicDateTime, m_toolbarHistoricRange)
    End Sub

    ' ################################################################################################################
    ' Historic scroll bar moved.
    ' ################################################################################################################
    Private Sub hScrollBar_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only acts while the bar is visible, which ShowHistoricWaits30Days arranges for the day
        ' view. It takes the new centre time from the bar and redraws without moving the bar
        ' again.
        If m_scrollBar.Visible = True Then
            m_historicDateTime = HistoricWaitsModule.historicScrollBarChanged(m_scrollBar, m_historicStartTimeForInstance, m_historicEndTimeForInstance, m_historicDateTime, m_toolbarHistoricRange)
            ShowHistoricWaits30Days(m_toolbarHistoricType, m_toolbarHistoricRange, m_toolbarHistoricGranularity, True)
        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
    End Sub

End Class
