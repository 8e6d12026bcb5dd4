' Shows a stacked bar chart of reports run over the last 24 hours, filled by a BackgroundWorker
' whose work is done by an SsrsByTime_BackgroundWorker built from the caller's connection string.
' StartThreadBackgroundWorker wires the worker events and starts the job.
' Background_ProgressChanged turns each reported state into a chart bar, a final refresh, or an
' error panel after a failed connection. Removing a child control or disposing this one requests
' cancellation, and chart clicks are re-raised with this control as the sender.
Imports System.ComponentModel

Public Class SsrsByTime

    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
    Dim worker As New BackgroundWorker
    Dim pointCount As Integer = 0
    Public labelStatus As Label = Nothing
    Public databaseName As String = ""

    Dim lastValue As Int64 = 0
    Dim refreshInterval As Integer = 1000

    ''' <summary>
    ''' Set databaseName before calling this, because it is copied into the background object here.
    ''' The App entry added to the connection string names this client to the server.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        Try

            StackedBarChart1.setTitle("Reports Run Last 24 Hours")
            StackedBarChart1.hideStatusBar()

            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With

            Dim background As New SsrsByTime_BackgroundWorker()
            background.m_connectString = connectString + ";App=Database Health Monitor"


            background.databaseName = databaseName
            ' RunWorkerAsync throws if the worker is still busy, so a second call during loading
            ' only gets logged by the catch.
            worker.RunWorkerAsync(background)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Nothing to do here...
    End Sub

    ''' <summary>
    ''' DoWork runs on a thread-pool thread, so it must not touch controls; chart updates arrive
    ''' through ProgressChanged instead.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Try
            Dim bw As BackgroundWorker = DirectCast(sender, BackgroundWorker)
            Dim background As SsrsByTime_BackgroundWorker = e.Argument
            Dim bandwidth As New ServerOverviewBackground()

            background.DoBackground(bw, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

        Try
            ' ProgressChanged runs on the thread that started the worker, so controls can be
            ' updated here. UserState must be a CurrentState, or the cast throws and the error is
            ' logged.
            Dim state As BackgroundWorkerBaseClass.CurrentState = DirectCast(e.UserState, BackgroundWorkerBaseClass.CurrentState)


            ' A failed connection stretches the error box over the whole control and hides the
            ' chart, with the two output strings on separate lines.
            If state.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = state.outputString1 & vbNewLine & state.outputString2
                StackedBarChart1.Visible = False
            ElseIf state.type = "DoneLoading" Then
                Application.DoEvents()
                StackedBarChart1.Refresh()

            Else
                ' Any other state adds one bar: outputString1 is the x-axis label, and
                ' outputString2 is both the bar's label and, through CLng, its value. A
                ' non-numeric value throws and is logged, and that bar is skipped.
                StackedBarChart1.setXAxisText(-1, state.outputString1)
                StackedBarChart1.setChartPoint(-1, 0, CLng(state.outputString2), state.outputString2)
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End Try

    End Sub

    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        ' CancelAsync only sets CancellationPending, so the job stops early only if DoBackground
        ' checks that flag.
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub

    Private Sub StackedBarChart1_Load(sender As Object, e As EventArgs) Handles StackedBarChart1.Load

    End Sub
End Class
