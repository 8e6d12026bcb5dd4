''' <summary>
''' Shows a live bar chart titled Blocking Queries for one SQL Server instance, fed by a
''' RealtimeBlockingQueriesForInstance_BackgroundWorker on a BackgroundWorker.
''' StartThreadBackgroundWorker sets up and launches the worker, and Background_DoWork runs the
''' polling loop off the UI thread. Background_ProgressChanged turns each report into one bar or an
''' error display. Removing a child control or disposing this control cancels the loop, and chart
''' clicks are passed up to the parent.
''' </summary>
Public Class RealtimeBlockingQueriesForInstance

    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    Dim worker As New ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Counts plotted bars. Only zero triggers the one-time chart setup in the progress handler.
    ''' </summary>
    Dim pointCount As Integer = 0
    ''' <summary>
    ''' Meant to run once. Repeat calls add duplicate handlers, and calling while busy makes
    ''' RunWorkerAsync throw, which is caught and logged.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)

        Try
            StackedBarChart1.setTitle("Blocking Queries")


            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Me.Background_DoWork
                AddHandler .ProgressChanged, AddressOf Me.Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Me.Background_RunWorkerCompleted
            End With

            StackedBarChart1.setSkipperAlwaysOne()

            ' Gets the connection string plus an App= application name and is handed to the worker
            ' as its argument.
            Dim bgwimp As New RealtimeBlockingQueriesForInstance_BackgroundWorker

            '****************************
            ' ***Set database connection string here
            ' ***and application name
            bgwimp.m_connectString = connectString + ";App=Database Health Monitor"


            '****************************

            worker.RunWorkerAsync(bgwimp)

        Catch ex As Exception
            Dim debugComment As String = ""
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, debugComment, Nothing)
        End Try


    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)


    End Sub
    ''' <summary>
    ''' Converts the ServerRefreshInterval seconds setting to milliseconds, for example "10" gives
    ''' 10000. It returns 0 if reading or parsing throws.
    ''' </summary>
    Private Function getRefreshInterval() As Integer
        Dim refreshInterval As Integer = 0
        Try
            Dim mySettingsFile As New MyXmlSettingsFile
            Dim intervalString As String = mySettingsFile.GetValue("ServerRefreshInterval", "5")
            Dim stringHelper As New StringHelper
            refreshInterval = stringHelper.NumbersOnlyAsInt32(intervalString) * 1000
        Catch ex As Exception
            Dim debugComment As String = ""
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, debugComment, Nothing)
        End Try
        getRefreshInterval = refreshInterval

    End Function
    ''' <summary>
    ''' Runs on the worker thread. The interval is set on the worker object before DoBackground
    ''' starts its loop, and any failure is logged rather than surfaced.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try
            Dim worker As ComponentModel.BackgroundWorker = CType(sender, ComponentModel.BackgroundWorker)
            Dim bgwimp As RealtimeBlockingQueriesForInstance_BackgroundWorker = CType(e.Argument, RealtimeBlockingQueriesForInstance_BackgroundWorker)
            Dim overview As New ServerOverviewBackground
            bgwimp.m_refreshInterval = getRefreshInterval()
            bgwimp.DoBackground(worker, e)
        Catch ex As Exception
            Dim debugComment As String = ""
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, debugComment, Nothing)
        End Try

    End Sub
    Private Sub Background_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            'Callback to here after RunWorkerAsync is fired

            'Call appropriate routine based on Type

            If pointCount = 0 Then
                ' Before the first bar, hides the status bar and sets red-green mode. This repeats
                ' on each ConnectFailed report, since those add no bar.
                StackedBarChart1.hideStatusBar()
                StackedBarChart1.SetRedGreenMode()
            End If

            Dim state As DatabaseHealth2.BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, DatabaseHealth2.BackgroundWorkerBaseClass.CurrentState)

            ' On a connect failure the error box covers the whole control and the chart is hidden.
            If state.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = state.outputString1 + vbCrLf + state.outputString2
                StackedBarChart1.Visible = False
            Else

                StackedBarChart1.setXAxisText(-1, state.outputString1)

                ' outputString2 must convert with CLng. A non-numeric value throws into the Catch,
                ' so no bar is added and pointCount is unchanged.
                StackedBarChart1.setChartPoint(-1, 0, CLng(state.outputString2), state.outputString2)
                pointCount += 1
                StackedBarChart1.Refresh()
            End If

        Catch ex As Exception
            Dim debugComment As String = ""
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, debugComment, Nothing)
        End Try

    End Sub

    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved

        ' Sets CancellationPending, which the polling loop checks before its next pass.
        worker.CancelAsync()
    End Sub

    Private Sub RealtimeBlockingQueriesForInstance_Disposed(sender As System.Object, e As System.EventArgs) Handles Me.Disposed

        Try
            ' Exceptions here are swallowed so disposal continues.
            worker.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked

        ' Re-raises with this control as sender.
        RaiseEvent ChartClicked(Me, X, Y, tooltip)

    End Sub
End Class
