''' <summary>
''' Displays a live bar chart of page writes per second for a server instance. A single call to
''' StartThreadBackgroundWorker attaches the worker's handlers and launches a
''' RealtimePageWritesForInstance_BackgroundWorker; Background_DoWork fetches the refresh interval
''' from settings and then hands the worker thread to its polling loop. Samples come back to
''' Background_ProgressChanged on the UI thread, where each running total is differenced with the
''' previous one and divided by the interval in seconds, or a failed connection replaces the chart
''' with an error box. The worker is asked to stop when a child control is removed or this control
''' is disposed.
''' </summary>
Public Class RealtimePageWritesForInstance

    ''' <summary>
    ''' Re-raised from the inner chart with this control as sender, so a container can handle clicks
    ''' without reaching into the chart.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    Dim worker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Points plotted so far; the first plot, at zero, also hides the status bar and sets the
    ''' colour mode.
    ''' </summary>
    Dim pointCount As Integer = 0

    Public labelStatus As Label = Nothing

    ''' <summary>
    ''' Last running total seen; until it is positive nothing is plotted, so the first sample only
    ''' sets the baseline.
    ''' </summary>
    Dim lastValue As Int64 = 0

    ''' <summary>
    ''' Interval in milliseconds, written on the worker thread by getRefreshInterval and used on the
    ''' UI thread to turn differences into per-second rates.
    ''' </summary>
    Dim refreshInterval As Int32 = 1000

    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)

        Try
            StackedBarChart1.setTitle("Page Writes/Second")
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler worker.DoWork, AddressOf Background_DoWork
                AddHandler worker.ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler worker.RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With

            StackedBarChart1.setSkipperAlwaysOne()

            Dim bw As New RealtimePageWritesForInstance_BackgroundWorker

            ' App= gives the server an application name for these connections.
            bw.m_connectString = connectString & ";App=Database Health Monitor"

            worker.RunWorkerAsync(bw)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub

    Private Function getRefreshInterval() As Int32
        Try
            Dim xmlSettings As New MyXmlSettingsFile()
            Dim s As String = xmlSettings.GetValue("ServerRefreshInterval", "5")
            Dim h As New StringHelper()
            ' Seconds from settings times 1000: "5", the default, becomes 5000; on any exception
            ' the previous value, initially 1000, is returned.
            refreshInterval = h.NumbersOnlyAsInt32(s) * 1000
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
        Return refreshInterval
    End Function

    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
            Dim bw As RealtimePageWritesForInstance_BackgroundWorker = DirectCast(e.Argument, RealtimePageWritesForInstance_BackgroundWorker)
            Dim ob As New ServerOverviewBackground
            bw.m_refreshInterval = getRefreshInterval()

            bw.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    ' This event handler updates the progress.
    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            Dim CS As BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            ' A failed connection covers the whole control with the error box and hides the chart,
            ' showing both message strings.
            If CS.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = CS.outputString1 & vbCrLf & CS.outputString2
                StackedBarChart1.Visible = False

            Else
                Dim value As Int64 = CLng(CS.outputString2)
                If lastValue > 0 Then
                    ' Runs only before the first plotted point, setting the chart's display mode
                    ' once.
                    If pointCount = 0 Then
                        StackedBarChart1.hideStatusBar()
                        StackedBarChart1.SetRedGreenMode()
                    End If
                    StackedBarChart1.setXAxisText(-1, CS.outputString1)
                    ' Difference over seconds per sample: at 5000 ms, totals 200,000 then 230,000
                    ' give 30,000 / 5 = 6,000 per second; Math.Max stops a zero interval from
                    ' dividing by zero.
                    StackedBarChart1.setChartPoint(-1, 0, CLng((value - lastValue) / (Math.Max(1, refreshInterval / 1000))), "")
                    pointCount += 1
                    StackedBarChart1.Refresh()
                End If
                ' Updated on every sample, plotted or not, so the next difference has a baseline.
                lastValue = value
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    Private Sub objectControlRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        ' Only requests cancellation; the loop notices it at its next CancellationPending check.
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' Any exception is ignored so disposal cannot fail here.
            worker.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub

    Private Sub StackedBarChart1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles StackedBarChart1.Load

    End Sub
End Class
