' Shows page life expectancy for a database instance over the past week as an hourly bar chart.
' StartThreadBackgroundWorker hands a HistoricPageLifeExpectancyForDatabase_BackgroundWorker job
' to the BackgroundWorker. On the worker thread, that job connects, runs a query kept in the
' project resources with the instance name and a seven-day date range, and reports one progress
' message for each hour it keeps. Background_ProgressChanged turns each message into a bar on the
' UI thread, or covers the control with the error box when the connection fails. Removing or
' disposing the control requests cancellation, which the row loop checks.
Imports System.Data.SqlClient

Public Class HistoricPageLifeExpectancyForDatabase
#Region "Declarations"

    ''' <summary>
    ''' One worker per control. StartThreadBackgroundWorker configures and starts it, and it is
    ''' cancelled when the control is removed or disposed.
    ''' </summary>
    Dim worker As New System.ComponentModel.BackgroundWorker

#Region "EventsDeclarations"

    ''' <summary>
    ''' Re-raised from the chart click with this control as sender, so the host form sees the click
    ''' position and tooltip.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

#End Region

    Dim pointCount As Integer = 0

    ' This member variable provides access to the status label on the primary form,
    ' usable by this user control to change the status label as appropriate.
    Public labelStatus As Label = Nothing

#End Region

#Region "Dispose"


    ''' <summary>
    ''' Only sets CancellationPending. The row loop in the job notices it at its next check.
    ''' </summary>
    Private Sub me_ControlRemoved(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.ControlEventArgs) _
                                 Handles Me.ControlRemoved

        'kill background process
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles Me.Disposed
        Try
            ' Exceptions from the cancel request are swallowed so that disposal continues.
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

#Region "Backgroundworker"

    ''' <summary>
    ''' Handlers are attached on every call, so call this once per control. A second start while the
    ''' worker is busy makes RunWorkerAsync throw into the catch below.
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

            Me.StackedBarChart1.setSkipperAlwaysOne()

            Dim bgw As New HistoricPageLifeExpectancyForDatabase_BackgroundWorker
            bgw.instanceName = instanceName
            bgw.databaseName = databaseName
            ' The application name added here labels these sessions on the server.
            bgw.m_connectString = connectString & ";App=Database Health Monitor"
            ' The job object becomes e.Argument for Background_DoWork on the worker thread.
            worker.RunWorkerAsync(bgw)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, _
                                              ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub

    ''' <summary>
    ''' Runs on a pool thread and does not touch the controls. Chart updates arrive through
    ''' reportProgress instead.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, _
                                  ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try
            Dim bw As System.ComponentModel.BackgroundWorker = _
                         CType(sender, System.ComponentModel.BackgroundWorker)

            Dim je As HistoricPageLifeExpectancyForDatabase_BackgroundWorker = e.Argument


            je.DoBackground(bw, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread for each reported message. "ConnectFailed" brings error text in
    ''' outputString1 and outputString2. Any other state is one hour: the time text is in
    ''' outputString1 and the page life expectancy is in outputString2.
    ''' </summary>
    Private Sub Background_ProgressChanged(ByVal sender As Object, _
                                           ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            Dim stateParam As BackgroundWorkerBaseClass.CurrentState = DirectCast(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            Select Case stateParam.type
                Case "ConnectFailed"
                    'report connection error
                    ErrorBox1.Top = 0
                    ErrorBox1.Left = 0
                    ' The error box fills the control and the chart is hidden, so only the message
                    ' is visible.
                    ErrorBox1.Width = Me.Width
                    ErrorBox1.Height = Me.Height
                    ErrorBox1.Visible = True
                    ErrorBox1.Text = stateParam.outputString1 & vbCrLf & stateParam.outputString2
                    StackedBarChart1.Visible = False

                Case Else
                    'parse the output
                    Dim xText As String = stateParam.outputString1
                    ' Trims the label at the last slash, so text shaped like a/b/c hh:mm becomes
                    ' a/b. The full text stays if the last slash is missing or at index 0 or 1.
                    Dim pos3 As Integer = xText.LastIndexOf("/")
                    If pos3 > 1 Then
                        xText = xText.Substring(0, pos3)
                    End If
                    StackedBarChart1.setXAxisText(-1, xText)
                    ' CLng rounds the value to a whole bar height. The tooltip shows the text as
                    ' reported.
                    StackedBarChart1.setChartPoint(-1, 0, CLng(stateParam.outputString2), stateParam.outputString2)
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
''' Job object for the page life expectancy chart, filled in by the control and run on the worker
''' thread.
''' </summary>
Public Class HistoricPageLifeExpectancyForDatabase_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Without a connection nothing runs. Because Update's exceptions are caught here,
        ' closeConnection is reached either way.
        If Me.ConnectToDatabase(worker, e) Then
            Try
                Update(worker, e)
            Catch ex As Exception
                Me.HandleException(ex, "HistoricPageLifeExpectancyForDatabase_BackgroundWorker:while loop")
            End Try

            Me.closeConnection()
        End If
    End Sub

    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Cancellation is checked here and again before the query executes, so an early cancel
        ' avoids the round trip.
        If worker.CancellationPending Then
            Return
        End If

        Try

            If m_sharedConnection IsNot Nothing Then
                ' The SQL text comes from the project resources. It is given @instanceName,
                ' @strStartDate and @strEndDate, and its rows must have logTime and ple columns.
                Dim command As SqlCommand = New SqlCommand(My.Resources.Resources.tsqlHistoricPageLifeExpectancyByHour, m_sharedConnection)
                If worker.CancellationPending Then
                    Return
                End If

                Dim queryRunner As Query = New Query

                queryRunner.setQueryParamVarchar(command, "@instanceName", Me.instanceName)
                ' MM/dd/yyyy text, from seven days back to today.
                queryRunner.setQueryParamVarchar(command, "@strStartDate", Format(Now.AddDays(-7), "MM/dd/yyyy"))
                queryRunner.setQueryParamVarchar(command, "@strEndDate", Format(Now, "MM/dd/yyyy"))

                Dim dataReader As SqlDataReader = queryRunner.WrapExecuteReader(command, 90)

                Dim ple As Double = 0
                Do While dataReader.Read() And Not worker.CancellationPending
                    ' A row whose ple is not above -1 keeps the previous value, so that hour is
                    ' drawn at the last good height. For rows 0, -1, 300, -1, the first two are
                    ' skipped (ple stays 0), and the last two both report 300.
                    If dataReader.Item("ple") > -1 Then
                        ple = dataReader.Item("ple")
                    End If
                    If ple > 0 Then
                        ' Only positive values become bars, so hours before the first positive
                        ' reading get none.
                        reportProgress(worker, e, "", dataReader("logTime"), ple.ToString, "")
                    End If
                Loop

                dataReader.Close()
            End If


        Catch ex As Exception
            Me.HandleException(ex, "HistoricPageLifeExpectancyForDatabase_BackgroundWorker: Update")
        End Try


    End Sub
End Class
