' Hosts a live plan cache chart for an instance and feeds it from a BackgroundWorker.
' StartThreadBackgroundWorker wires the worker's events and starts it with a
' RealtimePlanCacheForInstance_BackgroundWorker that carries the connection string.
' Background_DoWork runs on the worker thread, reads the refresh interval and hands control to
' that object's polling loop. Each reported state comes back through Background_ProgressChanged,
' which either appends a chart point or, for a failed connection, covers the control with an error
' box. Removing a child control or disposing the control requests cancellation, which the polling
' loop checks.
Option Explicit On

Imports System.ComponentModel
Imports System.Threading

Public Class RealtimePlanCacheForInstance
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
    Private worker As New BackgroundWorker
    ''' <summary>
    ''' Counts the points added to the chart. While it is 0, the first report also hides the status
    ''' bar and switches the colouring.
    ''' </summary>
    Private pointCount As Integer = 0

    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        Try
            StackedBarChart1.setTitle("Plan Cache")
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With
            StackedBarChart1.setSkipperAlwaysOne()
            Dim planCacheWorker As New RealtimePlanCacheForInstance_BackgroundWorker
            ' The App keyword sets the application name that the server sees for this connection.
            planCacheWorker.m_connectString = connectString & ";App=Database Health Monitor"
            ' The worker object travels as the DoWork argument, so Background_DoWork gets it back
            ' through e.Argument.
            worker.RunWorkerAsync(planCacheWorker)
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            DebugMessages.Send(errorMessage, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub Background_RunWorkerCompleted( _
        ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
    End Sub

    Private Function getRefreshInterval() As Integer
        ' Stays 0 if reading the setting fails, so the caller gets 0 rather than an exception.
        Dim refreshInterval As Integer = 0

        Try
            Dim myXmlSettingsFile As New MyXmlSettingsFile
            Dim refreshIntervalText As String = myXmlSettingsFile.GetValue("ServerRefreshInterval", "5")
            Dim strHelper As New StringHelper
            ' With the default setting of "5", the interval comes out as 5000.
            refreshInterval = strHelper.NumbersOnlyAsInt32(refreshIntervalText) * 1000 'refresh interval is in seconds in the config file.. but we need it in milliseconds for the sleep command.
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            DebugMessages.Send(errorMessage, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

        Return refreshInterval

    End Function

    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            Dim planCacheWorker As RealtimePlanCacheForInstance_BackgroundWorker = CType(e.Argument, RealtimePlanCacheForInstance_BackgroundWorker)

            Dim s As New ServerOverviewBackground 'this only contains common routines we can borrow
            ' The interval is read and stored on the worker object before DoBackground starts its
            ' loop.
            planCacheWorker.m_refreshInterval = getRefreshInterval()
            planCacheWorker.DoBackground(worker, e)
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            DebugMessages.Send(errorMessage, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub Background_ProgressChanged( _
        ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Try

            If pointCount = 0 Then
                StackedBarChart1.hideStatusBar()
                StackedBarChart1.SetRedGreenMode() 'change recolor to red and green
            End If

            ' BackgroundWorker raises ProgressChanged on the thread that started it, so the chart
            ' and error box can be updated directly here.
            Dim aState As BackgroundWorkerBaseClass.CurrentState
            aState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            If aState.type = "ConnectFailed" Then 'if there was a connection error, write it in the ProgressChanged event so that the error shows up on the screen rather than in the console.

                ' The error box is sized to fill the whole control and the chart is hidden, so
                ' only the error stays visible.
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = aState.outputString1 & ControlChars.NewLine & aState.outputString2
                StackedBarChart1.Visible = False

            Else

                ' For plan cache updates, outputString1 is the record time used as the x-axis
                ' label and outputString2 is the hit ratio. CLng rounds a fractional ratio to a
                ' whole number.
                StackedBarChart1.setXAxisText(-1, aState.outputString1)
                StackedBarChart1.setChartPoint(-1, 0, CLng(aState.outputString2), aState.outputString2)
                pointCount += 1
                StackedBarChart1.Refresh()
            End If
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            DebugMessages.Send(errorMessage, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        ' CancelAsync only sets CancellationPending, and the worker's loop stops at its next
        ' check.
        worker.CancelAsync()
    End Sub

    Private Sub RealtimePlanCacheForServer_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked
        ' The click is re-raised with this control as sender, so a parent sees it as coming from
        ' here.
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub

End Class
