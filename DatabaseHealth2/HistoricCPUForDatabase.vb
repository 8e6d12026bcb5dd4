' Shows a database instance's CPU use over the past week as an hourly stacked bar chart of SQL CPU
' and other CPU. StartThreadBackgroundWorker puts the instance, database and connection string
' into a HistoricCPUForDatabase_BackgroundWorker and hands it to the BackgroundWorker. On the
' worker thread, that job connects, runs the hourly query and reports one progress message for
' each hour that has data. Background_ProgressChanged receives those messages on the UI thread and
' adds a bar for each, or replaces the chart with the error box when the connection fails.
' Removing or disposing the control requests cancellation, which the query loop checks between
' rows.
Imports System.Data.SqlClient

Public Class HistoricCPUForDatabase
#Region "EventsDeclarations"

    ''' <summary>
    ''' Re-raised from the chart's own click, so the hosting form gets this control as sender,
    ''' together with the click position and the bar's tooltip text.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

#End Region

#Region "Declarations"

    ''' <summary>
    ''' One worker per control. StartThreadBackgroundWorker configures and starts it, and it is
    ''' cancelled when the control is removed or disposed.
    ''' </summary>
    Dim worker As New System.ComponentModel.BackgroundWorker

    Dim pointCount As Integer = 0

    ' This member variable provides access to the status label on the primary form,
    ' usable by this user control to change the status label as appropriate.
    Public labelStatus As Label = Nothing

#End Region

#Region "Dispose"

    ''' <summary>
    ''' CancelAsync only sets CancellationPending, so the background job stops at its next check
    ''' rather than at once.
    ''' </summary>
    Private Sub objectControlRemoved(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.ControlEventArgs) _
                                 Handles Me.ControlRemoved

        'kill background process
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles Me.Disposed
        Try
            ' Any exception from the cancel request is swallowed so that disposal carries on.
            worker.CancelAsync()

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Mouse Clicks"

    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked

        RaiseEvent ChartClicked(Me, X, Y, tooltip)

    End Sub

#End Region

#Region "BackgroundWorker"

    ''' <summary>
    ''' Every call attaches the three handlers again, so call this once per control. While the
    ''' worker is still busy, RunWorkerAsync throws and the catch below takes it.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String, ByVal instanceName As String, ByVal databaseName As String)

        Try
            'create background worker
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler worker.DoWork, AddressOf Background_DoWork
                AddHandler worker.ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler worker.RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With

            ' The bars are percentages, so the chart labels values with a percent sign.
            Me.StackedBarChart1.setDecoration("%")
            Me.StackedBarChart1.setSkipperAlwaysOne()


            Dim bgw As New HistoricCPUForDatabase_BackgroundWorker
            bgw.instanceName = instanceName
            bgw.databaseName = databaseName
            ' Adds an application name to the connection so these sessions can be told apart on
            ' the server.
            bgw.m_connectString = connectString & ";App=Database Health Monitor"
            ' The job object travels as e.Argument and is unpacked in Background_DoWork on the
            ' worker thread.
            worker.RunWorkerAsync(bgw)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, _
                                              ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub

    ''' <summary>
    ''' Runs on a pool thread and must not touch the controls. Results reach the chart only through
    ''' reportProgress and Background_ProgressChanged.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, _
                                  ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try
            Dim bw As System.ComponentModel.BackgroundWorker = _
                         CType(sender, System.ComponentModel.BackgroundWorker)

            Dim je As HistoricCPUForDatabase_BackgroundWorker = e.Argument

            je.DoBackground(bw, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread for each reported message. A "ConnectFailed" state carries its error
    ''' text in outputString1 and outputString2. Any other state is one hour of data: the time text
    ''' is in outputString1, idle CPU in outputString2 and SQL CPU in outputString3.
    ''' </summary>
    Private Sub Background_ProgressChanged(ByVal sender As Object, _
                                           ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            Dim stateParam As BackgroundWorkerBaseClass.CurrentState = DirectCast(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            Select Case stateParam.type
                Case "ConnectFailed"
                    'report connection error
                    ErrorBox1.Top = 0
                    ' The error box is stretched over the whole control and the chart is hidden,
                    ' so only the message shows.
                    ErrorBox1.Left = 0
                    ErrorBox1.Width = Me.Width
                    ErrorBox1.Height = Me.Height
                    ErrorBox1.Visible = True
                    ErrorBox1.Text = stateParam.outputString1 & vbCrLf & stateParam.outputString2
                    StackedBarChart1.Visible = False

                Case Else
                    'parse the output
                    Dim xText As String = stateParam.outputString1
                    ' Keeps the label up to the last slash, so time text shaped like a/b/c hh:mm
                    ' becomes a/b. If there is no slash, or the last slash is at index 0 or 1, the
                    ' full text stays.
                    Dim pos3 As Integer = xText.LastIndexOf("/")
                    If pos3 > 1 Then
                        xText = xText.Substring(0, pos3)
                    End If
                    StackedBarChart1.setXAxisText(-1, xText)
                    ' CLng rounds the SQL CPU text to a whole number for the bar height, while the
                    ' tooltip keeps the unrounded text.
                    StackedBarChart1.setChartPoint(-1, 0, CLng(stateParam.outputString3), stateParam.outputString3 & "% SQL cpu usage")
                    Dim other1 As Decimal = CDec(stateParam.outputString2)
                    Dim other2 As Decimal = CDec(stateParam.outputString3)

                    ' Other CPU is whatever is neither idle nor SQL. With idle 70 and SQL 20 it is
                    ' 100 - 70 - 20 = 10, drawn as the second segment of the same bar.
                    Dim other As Decimal = 100 - other1 - other2
                    StackedBarChart1.setChartPoint(-1, 1, Convert.ToInt64(other), other.ToString & "% other cpu usage")
                    pointCount += 1

                    StackedBarChart1.Refresh()


            End Select

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

#End Region

End Class

''' <summary>
''' Job object for the CPU chart. It holds the instance, database and connection string that the
''' control sets, and it runs on the worker thread.
''' </summary>
Public Class HistoricCPUForDatabase_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Nothing is queried if the connection fails. closeConnection still runs when Update
        ' throws, because the exception is caught just above it.
        If Me.ConnectToDatabase(worker, e) Then
            Try
                Update(worker, e)
            Catch ex As Exception
                Me.HandleException(ex, "HistoricCPUForDatabase_BackgroundWorker:while loop")
            End Try

            Me.closeConnection()
        End If
    End Sub

    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Cancellation is checked here and again before the query runs, so an early cancel skips
        ' the database round trip.
        If worker.CancellationPending Then
            Return
        End If

        Dim xmlStr As XElement

        Try

            If m_sharedConnection IsNot Nothing Then
                ' Buckets the last week into hours. DatesCTE steps one hour at a time from
                ' @StartDate to @EndDate, which is the end date plus one day so that today's hours
                ' are included. GrouperCTE adds an empty row for each of those hours before now
                ' and unions in the real samples truncated to the hour, so GROUP BY yields one row
                ' per hour. AVG ignores the NULLs, so hours with no samples come back NULL.
                ' Roughly eight days of hourly steps (about 192) pass the default recursion limit
                ' of 100, hence MAXRECURSION 0. An unknown instance name leaves @iMonitorID NULL,
                ' so every hour comes back empty.
                xmlStr = <code><![CDATA[
declare @iMonitorID as int;
set @iMonitorID = null
select @iMonitorID = i.iMonitorID FROM [dbo].[instanceMonitor] i where i.InstanceName = @instanceName;

DECLARE @EndDate as datetime;
DECLARE @StartDate as datetime;
set @StartDate = cast(Convert(datetime,@strStartDate, 101)as datetime);
set @EndDate = dateadd(DAY, 1, cast(Convert(datetime,@strEndDate, 101)as datetime));


;WITH CpuCTE AS
(
SELECT  DATEADD(hour, DATEDIFF(hour, 0, [logTime]), 0) as logTime
      ,[IdleCpu]
      ,[SqlCpu]
  FROM [dbo].[CPU]
 WHERE [iMonitorID] = @iMonitorID
   AND logTime BETWEEN @StartDate AND @EndDate
),
DatesCTE AS
(	SELECT @StartDate as logTime
	UNION ALL
	SELECT dateadd(minute, 60, logTime) as LogTime
	  FROM DatesCTE
	  WHERE logTime < @EndDate
),
GrouperCTE AS
(
    SELECT DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTime, NULL as IdleCpu, NULL as SqlCpu
	  FROM DatesCTE
	 WHERE logTime < getdate()
	 UNION ALL
	SELECT [logTime], [IdleCpu], [SqlCpu]
	  FROM CpuCTE
)
SELECT logTime, AVG(IdleCpu) as IdleCpu, AVG(SqlCpu) as SqlCpu
  FROM GrouperCTE
GROUP BY logTime
ORDER BY logTime ASC
OPTION (MAXRECURSION 0); -- DatabaseHealth
]]></code>

                Dim xmlStr2 As String = xmlStr.Value

                Dim command As SqlCommand = New SqlCommand(xmlStr2, m_sharedConnection)

                If worker.CancellationPending Then
                    Return
                End If

                Dim queryRunner As Query = New Query

                queryRunner.setQueryParamVarchar(command, "@instanceName", Me.instanceName)
                queryRunner.setQueryParamVarchar(command, "@dbName", Me.databaseName)
                ' Both dates are sent as MM/dd/yyyy text, matching style 101 that the query uses
                ' to convert them. The start is seven days back and the end is today.
                queryRunner.setQueryParamVarchar(command, "@strStartDate", Format(Now.AddDays(-7), "MM/dd/yyyy"))
                queryRunner.setQueryParamVarchar(command, "@strEndDate", Format(Now, "MM/dd/yyyy"))

                Dim dataReader As SqlDataReader = queryRunner.WrapExecuteReader(command, 90)

                Dim sqlCpu As Decimal = -1
                Dim idleCpu As Decimal
                ' Stops after the last row or once cancellation has been requested.
                Do While dataReader.Read() And Not worker.CancellationPending

                    ' Item(1) is the IdleCpu column and Item(2) is SqlCpu. The control reads the last
                    ' output string as SQL CPU. Rows with a NULL average are empty hours and get
                    ' no bar.
                    If dataReader.Item(1) IsNot DBNull.Value Then
                        idleCpu = dataReader.Item(1)
                        sqlCpu = dataReader.Item(2)
                        reportProgress(worker, e, "", dataReader("logTime"), idleCpu.ToString, sqlCpu.ToString)
                    End If
                Loop

                dataReader.Close()
            End If


        Catch ex As Exception
            Me.HandleException(ex, "HistoricCPUForDatabase_BackgroundWorker:Update")
        End Try


    End Sub
End Class
