' Shows total wait time per day for one database as a bar chart that is filled from a
' BackgroundWorker, so the query runs off the UI thread. StartThreadBackgroundWorker sets up the
' chart and passes the worker a HistoricWaitsByDayForDatabase_BackgroundWorker holding the
' instance, database and connection string. Every state the worker reports lands in
' Background_ProgressChanged. That handler either replaces the chart with an error box or adds one
' labeled point. Removing a child control or disposing this one requests cancellation, and chart
' clicks are re-raised as this control's ChartClicked.
Imports System.ComponentModel.BackgroundWorker
Imports System.Threading
Public Class HistoricWaitsByDayForDatabase

    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    Dim worker As New System.ComponentModel.BackgroundWorker
    Dim pointCount As Integer = 0
    Public labelStatus As Label = Nothing

    ''' <summary>
    ''' Start getting the waits using a thread
    ''' </summary>
    ''' <param name="connectString"></param>
    ''' <param name="instanceName"></param>
    ''' <param name="databaseName"></param>
    ''' <remarks></remarks>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String, ByVal instanceName As String, ByVal databaseName As String)

        Try

            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Me.Background_DoWork
                AddHandler .ProgressChanged, AddressOf Me.Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Me.Background_RunWorkerCompleted

                ' Unlike the plan cache chart, no fixed maximum height or '%' decoration is set
                ' here, so the chart keeps its own scaling for wait totals.
                StackedBarChart1.setSkipperAlwaysOne()

                Dim aWork = New HistoricWaitsByDayForDatabase_BackgroundWorker
                aWork.instanceName = instanceName
                aWork.databaseName = databaseName
                ' The App keyword sets the SqlClient application name, so these sessions can be
                ' told apart on the server.
                aWork.m_connectString = connectString & ";App=Database Health Monitor"
                worker.RunWorkerAsync(aWork)
            End With
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        'Not used, just for information
        'sender finished
    End Sub

    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try
            'Call thread to do background processing
            Dim workerThread As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)

            ' The work object, not this control, carries every input, so the background thread
            ' reads no UI members; passing e on lets DoBackground report progress for this run.
            Dim bw As HistoricWaitsByDayForDatabase_BackgroundWorker = CType(e.Argument, HistoricWaitsByDayForDatabase_BackgroundWorker)
            bw.DoBackground(workerThread, e)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        'Top Call This is used to report progress and complete events.

        'The sender is the object that invoked the background worker,
        'and the e is a reference to an object that contains user state data.
        Try

            ' ProgressChanged comes through the context captured by RunWorkerAsync, which lets
            ' this handler change ErrorBox1 and the chart directly when started from the UI
            ' thread.
            Dim userState As BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            ' On a failed connection the error box covers the whole control, shows both message
            ' strings on separate lines and hides the chart.
            If userState.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = userState.outputString1 & vbCrLf & userState.outputString2
                StackedBarChart1.Visible = False
            Else
                Dim modifieddataItem As String = userState.outputString1
                Dim modifieddatePart1 As String = modifieddataItem
                Dim modstartPosOfAt As Integer = modifieddatePart1.LastIndexOf("/")
                ' The text before the last slash is kept, so 'ab/cd/ef' becomes 'ab/cd'; when
                ' there is no slash or it sits at index 0 or 1, the whole string stays.
                If modstartPosOfAt > 1 Then modifieddatePart1 = modifieddatePart1.Substring(0, modstartPosOfAt)
                StackedBarChart1.setXAxisText(-1, modifieddatePart1)

                ' CLng rounds half to even, so a total of '12.5' plots as 12 while the tooltip
                ' shows '12.5' with no unit; unconvertible text throws and that point is skipped.
                StackedBarChart1.setChartPoint(-1, 0, CLng(userState.outputString2), userState.outputString2)
                pointCount += 1
                Me.StackedBarChart1.Refresh()
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub


    'Force the worker to terminate 
    Private Sub me_ControlRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' CancelAsync throws if cancellation support was never turned on, which is the case
            ' when StartThreadBackgroundWorker was not called.
            worker.CancelAsync()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub

End Class
