' Queries stored wait statistics for a chosen time span and draws the results as charts. Each Show
' routine follows the same path: it loads T-SQL text from the resources, fills placeholders such
' as the skip-waits list and time unit by plain string replacement, and binds the filter values as
' parameters. It then runs the command on the caller's shared connection through
' Query.WrapExecuteReader and turns the rows into chart points. Toolbar state on MainForm supplies
' the database, login, host and range filters and also decides the axis-label format. The two
' scroll-bar routines convert between a bar position and a point in time, and they must use the
' same units and LargeChange for a round trip to land on the intended day.
Imports System.Data.SqlClient
Imports DatabaseHealth2.DebugMessages
Imports System.Windows.Forms.DataVisualization.Charting

Namespace HistoricModule
Public Module HistoricWaitsModule
    ''' <summary>
    ''' Shortens a DateTime string into an axis label. Ranges of a week or wider, and any unlisted
    ''' range, keep the text before the first space and then drop its last five characters, which
    ''' removes a trailing separator and four-digit year. Day, hour and minute ranges keep the text
    ''' after the first space and shorten whole-minute times, so "1:30:00 PM" becomes "1:30PM".
    ''' Input without a space, or a date part shorter than five characters, makes Substring throw.
    ''' </summary>
    Private Function formatDateTimeBasedOnRange(ByVal strInput As String, ByVal historicRange As String) As String
        Dim strOutput As String = strInput
        Select Case historicRange
            Case "Zoom1Year"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom6Months"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom3Months"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom2Months"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom1Month"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom2Weeks"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom1Week"
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
            Case "Zoom1Day"
                strOutput = strOutput.Substring(strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Replace(":00 PM", "PM")
                strOutput = strOutput.Replace(":00 AM", "AM")
            Case "Zoom1Hour"
                strOutput = strOutput.Substring(strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Replace(":00 PM", "PM")
                strOutput = strOutput.Replace(":00 AM", "AM")
            Case "Zoom1Minute"
                strOutput = strOutput.Substring(strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Replace(":00 PM", "PM")
                strOutput = strOutput.Replace(":00 AM", "AM")
            Case Else
                strOutput = strOutput.Substring(0, strOutput.IndexOf(" ")).Trim
                strOutput = strOutput.Substring(0, strOutput.Length - 5)
        End Select
        Return strOutput
    End Function

    ''' <summary>
    ''' Draws the top wait rows for the period as a stacked bar chart in c. The first reader column
    ''' becomes both the full tooltip text and the shortened label, the second is the bar value, and
    ''' the third starts the tooltip. At most 20 rows are read. Any error, including a SQL failure,
    ''' is only reported through Send and leaves whatever points were already added.
    ''' </summary>
    Public Sub ShowHistoricWaitsByQuery(ByRef c As Chart, ByVal instanceName As String, ByVal startDate As String, ByVal endDate As String, ByRef sharedHistoryConnection As SqlConnection, ByVal skipWaits As String)
        'Showing historic waits across the entire time frame of the historical data collection period.
        Try
            Dim q As New Query
            MainForm.configureStackedBarChart(c, "", "", False)
            Dim pointCount As Integer
            Dim strSQL As String = My.Resources.tsqlHistoricWaitsForTimeRange
            ' The SQL text is passed to Send before placeholder substitution and is then reloaded
            ' from the resource for the actual command.
            Send(strSQL, 1, "", Nothing)
            strSQL = My.Resources.tsqlHistoricWaitsForTimeRange
            ' skipWaits is spliced into the SQL text, not bound as a parameter, so it must already
            ' be valid T-SQL at the placeholder's position.
            strSQL = strSQL.Replace("%%SKIP_WAITS_LIST%%", skipWaits)
            Dim sqlCmdWaits As SqlCommand = New SqlCommand(strSQL, sharedHistoryConnection)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "instanceName", instanceName)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "dbName", MainForm.m_toolbarHistoricDatabase)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "loginName", MainForm.m_toolbarHistoricLogin)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "hostName", MainForm.m_toolbarHistoricHost)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "strStartDate", startDate)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "strEndDate", endDate)
            Dim dataRdr As SqlDataReader = q.WrapExecuteReader(sqlCmdWaits, 90)
            Dim i As Integer = 0
            ' Only the first 20 rows and the first four columns of this 101 by 7 array are ever
            ' filled.
            Dim strResults(100, 6) As String
            While dataRdr.Read And i < 20
                Dim resultText As String = dataRdr(0).ToString
                ' Line breaks become spaces and the text is cut to 100 characters plus "..." for
                ' the label, while the untouched value stays in column 0 for the tooltip.
                resultText = resultText.Replace(Chr(13), " ")
                resultText = resultText.Replace(Chr(10), " ")
                resultText = resultText.Trim
                If resultText.Length > 100 Then
                    resultText = resultText.Substring(0, 100)
                    resultText = resultText + "..."
                End If
                strResults(i, 0) = dataRdr(0)
                strResults(i, 1) = dataRdr(1)
                strResults(i, 2) = dataRdr(2)
                strResults(i, 3) = resultText
                i += 1
            End While
            dataRdr.Close()

            ' "N0" labels the value axis with group separators and no decimals.
            c.ChartAreas.Item(0).AxisY.LabelStyle.Format = "N0"

            ' Rows are added in reverse, and i - pointCount - 1 is the index of the point just
            ' added: with i = 3, rows 2, 1 and 0 become points 0, 1 and 2. This holds only if
            ' Series1 starts with no points.
            For pointCount = i - 1 To 0 Step -1
                c.Series("Series1").Points.AddY(strResults(pointCount, 1))
                c.Series("Series1").Points.Item(i - pointCount - 1).Label = strResults(pointCount, 3)
                c.Series("Series1").Points.Item(i - pointCount - 1).ToolTip = strResults(pointCount, 2) & " : " & strResults(pointCount, 0)
            Next
        Catch ex As Exception
            Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub historicWaitsReportSetParamVarChar(ByRef command As SqlCommand, ByVal paramName As String, ByVal paramValue As String)
        command.Parameters.Add("@" & paramName, SqlDbType.VarChar)
        If paramValue.Length > 0 Then
            command.Parameters("@" & paramName).Value = paramValue
        Else
            command.Parameters("@" & paramName).Value = DBNull.Value
        End If
    End Sub

    ''' <summary>
    ''' Draws wait totals per time bucket as a stacked column chart. historicGranularity picks the
    ''' unit written into %%TIMEFRAME%%, with day used for unknown values. The axis labels are
    ''' formatted from MainForm.m_toolbarHistoricRange, not from the granularity.
    ''' </summary>
    Public Sub ShowHistoricWaitsByDay(ByRef c As Chart, ByVal instanceName As String, ByVal startDate As String, ByVal endDate As String, ByVal historicGranularity As String, ByRef sharedHistoryConnection As SqlConnection, ByVal skipWaits As String)
        'Simply default to breaking the wait times down by day. Eventually, when the zoom becomes smaller we will continue to go down until we are at the second level.
        Dim q As New Query
        Try
            MainForm.configureStackedColumnChart(c, "", "", False)
            Dim strSQL As String = My.Resources.tsqlHistoricWaitsByTimeSpan
            Select Case historicGranularity
                Case "GranularityMonth"
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "month")
                Case "GranularityDay"
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "day")
                Case "GranularityWeek"
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "week")
                Case "GranularityHour"
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "hour")
                Case "GranularityMinute"
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "minute")
                Case "GranularitySecond"
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "second")
                Case Else
                    strSQL = strSQL.Replace("%%TIMEFRAME%%", "day")
            End Select
            strSQL = strSQL.Replace("%%SKIP_WAITS_LIST%%", skipWaits)
            ' Rewrites the literal text "second, 1, CalendarDate" wherever the resource contains
            ' it, turning a step of 1 into 10. Nothing changes when that exact text is absent.
            strSQL = strSQL.Replace("second, 1, CalendarDate", "second, 10, CalendarDate")
            Dim sqlCmdWaits As SqlCommand = New SqlCommand(strSQL, sharedHistoryConnection)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "instanceName", instanceName)
            ' Only this query receives @Zoom, which carries the raw toolbar range string.
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "Zoom", MainForm.m_toolbarHistoricRange)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "dbName", MainForm.m_toolbarHistoricDatabase)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "loginName", MainForm.m_toolbarHistoricLogin)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "hostName", MainForm.m_toolbarHistoricHost)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "strStartDate", startDate)
            historicWaitsReportSetParamVarChar(sqlCmdWaits, "strEndDate", endDate)

            Dim dataRdr As SqlDataReader = q.WrapExecuteReader(sqlCmdWaits, 90)
            Dim i As Integer = 0
            ' realizedPointCount never changes, so the index is simply i. That addresses the point
            ' just added only when Series1 starts empty.
            Dim realizedPointCount As Integer = 0
            While dataRdr.Read()
                c.Series("Series1").Points.AddY(dataRdr(1))
                ' The axis label uses the shortened form, while the tooltip below keeps the full
                ' column text.
                Dim labelText As String = formatDateTimeBasedOnRange(dataRdr(0).ToString, MainForm.m_toolbarHistoricRange)
                c.Series("Series1").Points.Item(i - realizedPointCount).AxisLabel = labelText
                c.Series("Series1").Points.Item(i - realizedPointCount).ToolTip = dataRdr(0).ToString
                i += 1
            End While
            dataRdr.Close()
        Catch ex As Exception
            Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a pie chart of wait totals per host from at most 20 rows. Column 0 is the slice name,
    ''' and column 1 supplies both remaining arguments of setChartPoint. The chart is handed to
    ''' MainForm at position 0, and its click handler is attached afterwards. Parameters come from
    ''' MainForm.historicWaitsSetParams rather than the local VarChar helper.
    ''' </summary>
    Public Sub ShowHistoricWaitsByHost(ByVal instanceName As String, ByVal startDate As String, ByVal endDate As String, ByRef sharedHistoryConnection As SqlConnection, ByVal skipWaits As String)
        'This query summarizes the wait days for each host that accessed the SQL Server instance for the time span selected.
        Dim q As New Query
        Try
            Dim p As New PieChart
            Dim strSQL As String = My.Resources.tsqlHistoricWaitsByHostForTimeSpan
            strSQL = strSQL.Replace("%%SKIP_WAITS_LIST%%", skipWaits)

            Dim sqlCmdHostWaits As SqlCommand = New SqlCommand(strSQL, sharedHistoryConnection)
            MainForm.historicWaitsSetParams(sqlCmdHostWaits, instanceName, startDate, endDate)

            Dim dataRdr As SqlDataReader = q.WrapExecuteReader(sqlCmdHostWaits, 90)
            Dim i As Integer = 0
            While dataRdr.Read And i < 20
                p.setChartPoint(dataRdr(0), dataRdr(1), dataRdr(1))
                i += 1
            End While
            dataRdr.Close()

            MainForm.ControlsAddGenericChart(p, 0)
            AddHandler p.ChartClicked, AddressOf MainForm.ShowHistoricWaitsHostChart_Click
        Catch ex As Exception
            Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as the host pie chart, using the login query and wiring the login
    ''' click handler.
    ''' </summary>
    Public Sub ShowHistoricWaitsByLogin(ByVal instanceName As String, ByVal startDate As String, ByVal endDate As String, ByRef sharedHistoryConnection As SqlConnection, ByVal skipWaits As String)
        'This query summarizes the wait days for each login that accessed the SQL Server instance for the time span selected.
        Try
            Dim q As New Query
            Dim p As New PieChart
            Dim strSQL As String = My.Resources.tsqlHistoricWaitsByLoginForTimeSpan
            strSQL = strSQL.Replace("%%SKIP_WAITS_LIST%%", skipWaits)

            Dim sqlCmdLoginWaits As SqlCommand = New SqlCommand(strSQL, sharedHistoryConnection)
            MainForm.historicWaitsSetParams(sqlCmdLoginWaits, instanceName, startDate, endDate)

            Dim dataRdr As SqlDataReader = q.WrapExecuteReader(sqlCmdLoginWaits, 90)
            Dim i As Integer = 0
            While dataRdr.Read And i < 20
                p.setChartPoint(dataRdr(0), dataRdr(1), dataRdr(1))
                i += 1
            End While
            dataRdr.Close()

            MainForm.ControlsAddGenericChart(p, 0)
            AddHandler p.ChartClicked, AddressOf MainForm.ShowHistoricWaitsLoginChart_Click
        Catch ex As Exception
            Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as the host pie chart, using the database query and wiring the
    ''' database click handler.
    ''' </summary>
    Public Sub ShowHistoricWaitsByDatabase(ByVal instanceName As String, ByVal startDate As String, ByVal endDate As String, ByRef sharedHistoryConnection As SqlConnection, ByVal skipWaits As String)
        'This query summarizes the wait days for each SQL database for the time span selected.
        Try
            Dim q As New Query
            Dim p As New PieChart
            Dim strSQL As String = My.Resources.tsqlHistoricWaitsByDatabaseForTimeSpan
            strSQL = strSQL.Replace("%%SKIP_WAITS_LIST%%", skipWaits)

            Dim sqlCmdDatabaseWaits As SqlCommand = New SqlCommand(strSQL, sharedHistoryConnection)
            MainForm.historicWaitsSetParams(sqlCmdDatabaseWaits, instanceName, startDate, endDate)

            Dim dataRdr As SqlDataReader = q.WrapExecuteReader(sqlCmdDatabaseWaits, 90)
            Dim i As Integer = 0
            While dataRdr.Read And i < 20
                p.setChartPoint(dataRdr(0), dataRdr(1), dataRdr(1))
                i += 1
            End While
            dataRdr.Close()

            MainForm.ControlsAddGenericChart(p, 0)
            AddHandler p.ChartClicked, AddressOf MainForm.ShowHistoricWaitsDatabaseChart_Click
        Catch ex As Exception
            Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves the instance name used by history queries in two ordered steps. If the name equals
    ''' the server named in strHistoricConnection, it is replaced by getHistoricMonitoringName. Then
    ''' m_actualServerNames can remap the result, so a replaced self-monitoring name can be remapped
    ''' again.
    ''' </summary>
    Public Function fixupHistoricInstanceNameSelfMonitor(ByVal instanceName As String, ByVal strHistoricConnection As String) As String
        Dim dbCheckSelfSQLInstance As New Database(strHistoricConnection, "")
        'For self monitoring things and testing the SQL instance name may be different. Using this code in the historic Waits module 
        'makes it so it is consistent and allows everything to run properly
        If instanceName = dbCheckSelfSQLInstance.getServerNameFromConnectString Then
            instanceName = dbCheckSelfSQLInstance.getHistoricMonitoringName
        End If
        If MainForm.m_actualServerNames.ContainsKey(instanceName) Then
            instanceName = MainForm.m_actualServerNames(instanceName)
        End If
        Return instanceName
    End Function


    ''' <summary>
    ''' Turns a scroll position into a time: the start day plus Value + LargeChange - 1 units. For
    ''' Zoom1Hour with Value 5 and LargeChange 1, the result is 05:00 on the start day, because
    ''' counting begins at midnight of startTime.
    ''' </summary>
    Public Function historicScrollBarChanged(ByVal sb As HScrollBar, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal historicDateTime As DateTime, ByVal historicRange As String) As DateTime
        'determine where the scroll bar was
        Dim dateStartofTimeFrame As DateTime = startTime.Date
        Dim dateEndOfTimeFrame As DateTime = DateAdd(DateInterval.Day, 1, endTime.Date)
        Dim durationPeriod As DateInterval
        ' Zoom1Year and any unlisted range leave durationPeriod at its default, DateInterval.Year,
        ' which matches the year-level fallback in setScrollPosition.
        Select Case historicRange
            Case "Zoom6Months"
                durationPeriod = DateInterval.Month
            Case "Zoom3Months"
                durationPeriod = DateInterval.Month
            Case "Zoom2Months"
                durationPeriod = DateInterval.Month
            Case "Zoom1Month"
                durationPeriod = DateInterval.Day
            Case "Zoom2Weeks"
                durationPeriod = DateInterval.Day
            Case "Zoom1Week"
                durationPeriod = DateInterval.Day
            Case "Zoom1Day"
                durationPeriod = DateInterval.Day
            Case "Zoom1Hour"
                durationPeriod = DateInterval.Hour
            Case "Zoom1Minute"
                durationPeriod = DateInterval.Minute
        End Select

        Return DateAdd(durationPeriod, sb.Value + sb.LargeChange - 1, dateStartofTimeFrame)
    End Function

    ''' <summary>
    ''' Positions the bar so that historicScrollBarChanged maps its value back to the day after
    ''' historicDateTime. For Zoom1Week with historicDateTime 20 days after the start day, scrollValue is
    ''' 14 and Value is 15, and 15 + 7 - 1 gives 21 days past the start day.
    ''' </summary>
    Public Sub setScrollPosition(sb As HScrollBar, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal historicDateTime As DateTime, ByVal historicRange As String)
        Dim largeChange As Integer
        Dim timeGranularity As DateInterval
        Dim dateStartofTimeFrame As DateTime = startTime.Date
        Dim dateEndOfTimeFrame As DateTime = DateAdd(DateInterval.Day, 1, endTime.Date)
        ' Uses the same unit table as historicScrollBarChanged. An unlisted range such as
        ' Zoom1Year keeps DateInterval.Year and a largeChange of 0.
        Select Case historicRange
            Case "Zoom6Months"
                timeGranularity = DateInterval.Month
                largeChange = 6
            Case "Zoom3Months"
                timeGranularity = DateInterval.Month
                largeChange = 3
            Case "Zoom2Months"
                timeGranularity = DateInterval.Month
                largeChange = 2
            Case "Zoom1Month"
                timeGranularity = DateInterval.Day
                largeChange = 30
            Case "Zoom2Weeks"
                timeGranularity = DateInterval.Day
                largeChange = 14
            Case "Zoom1Week"
                timeGranularity = DateInterval.Day
                largeChange = 7
            Case "Zoom1Day"
                timeGranularity = DateInterval.Day
                largeChange = 1
            Case "Zoom1Hour"
                timeGranularity = DateInterval.Hour
                largeChange = 1
            Case "Zoom1Minute"
                timeGranularity = DateInterval.Minute
                largeChange = 1
        End Select
        'set the maximum depending on the timegranularity & range

        Dim scrollMax As Integer = CInt(DateDiff(timeGranularity, dateStartofTimeFrame, dateEndOfTimeFrame) - 1)
        'set the value to the width - latest record
        Dim scrollValue As Integer = CInt(DateDiff(timeGranularity, DateAdd(timeGranularity, largeChange, dateStartofTimeFrame), DateAdd(DateInterval.Day, 1, historicDateTime.Date)))
        ' scrollMax counts whole units from the start day to the day after endTime, less one, so a
        ' 30-day span gives 29. A scroll bar can only be moved by the user up to Maximum -
        ' LargeChange + 1, and never past Maximum, so capping scrollValue at scrollMax - largeChange,
        ' or at scrollMax - 1 for the year's largeChange of 0, keeps scrollValue + 1 within that reach.
        If scrollValue > (scrollMax - Math.Max(largeChange, 1)) Then
            scrollValue = scrollMax - Math.Max(largeChange, 1)
        End If
        ' A historicDateTime earlier than the end of the first full window gives a negative
        ' difference, which becomes 0, so Value is set to 1.
        If scrollValue < 0 Then
            scrollValue = 0
        End If
        'set the minimum
        sb.Visible = False
        sb.Minimum = 0
        ' Maximum is assigned before Value because a ScrollBar throws when Value falls outside
        ' Minimum to Maximum.
        sb.Maximum = scrollMax
        sb.LargeChange = largeChange
        ' A span of a single unit gives a scrollMax of 0, and Value is then left as it was.
        If scrollMax > 0 Then
            sb.Value = scrollValue + 1
        End If
        sb.Visible = True
    End Sub


End Module
End Namespace
