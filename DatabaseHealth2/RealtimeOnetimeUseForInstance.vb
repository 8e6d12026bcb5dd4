' Charts, live, the number of single-use cached query plans on one SQL Server instance.
' StartThreadBackgroundWorker titles the chart, hooks the worker events and starts a
' RealtimeOnetimeUseForInstance_BackgroundWorker holding the connection string. Background_DoWork
' supplies the refresh interval from settings and runs that object's polling loop off the UI
' thread. Each reported reading reaches Background_ProgressChanged, which appends a bar, or shows
' the error box when the connect fails. Cancellation is requested when a child control is removed
' or this control is disposed, and chart clicks are re-raised as ChartClicked.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Xml.Linq
Public Class RealtimeOnetimeUseForInstance
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
    Dim worker As New BackgroundWorker
    Dim pointCount As Integer = 0
    Public labelStatus As Label = Nothing
    Dim refreshInterval As Integer = 1000

    ''' <summary>
    ''' Handlers are added on every call, so this is meant to run once; a repeat call while the
    ''' worker is busy makes RunWorkerAsync throw, and the Catch only logs it.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        Try
            Me.StackedBarChart1.setTitle("One Time Use Queries")
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, New DoWorkEventHandler(AddressOf Background_DoWork)
                AddHandler .ProgressChanged, New ProgressChangedEventHandler(AddressOf Background_ProgressChanged)
                AddHandler .RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf Background_RunWorkerCompleted)
            End With
            Me.StackedBarChart1.setSkipperAlwaysOne()
            Dim parameterStruct As New RealtimeOnetimeUseForInstance_BackgroundWorker()
            ' App sets the application name that SQL Server stores for this connection.
            parameterStruct.m_connectString = connectString + ";App=Database Health Monitor"
            worker.RunWorkerAsync(parameterStruct)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object,
         ByVal e As RunWorkerCompletedEventArgs)
    End Sub
    ''' <summary>
    ''' Seconds from the settings file become milliseconds: "5" gives 5000. On any exception the
    ''' field is left as it was, 1000 before the first successful read.
    ''' </summary>
    Private Function getRefreshInterval() As Integer
        Try
            Dim xmlSettingsFile As New MyXmlSettingsFile
            Dim interval As String = xmlSettingsFile.GetValue("ServerRefreshInterval", "5")
            Dim SH As New StringHelper
            refreshInterval = (SH.NumbersOnlyAsInt32(interval)) * 1000
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
        Return refreshInterval
    End Function
    ''' <summary>
    ''' Executes on a pool thread for the worker's whole life. Any exception from setup or from
    ''' DoBackground is logged and the handler returns.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
            Dim parameters As RealtimeOnetimeUseForInstance_BackgroundWorker = CType(e.Argument, RealtimeOnetimeUseForInstance_BackgroundWorker)
            Dim SOB As ServerOverviewBackground = New ServerOverviewBackground()
            parameters.m_refreshInterval = getRefreshInterval()
            parameters.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    Private Sub Background_ProgressChanged(ByVal sender As Object,
            ByVal e As ProgressChangedEventArgs)
        Try
            ' This handler runs on the UI thread that called RunWorkerAsync, which makes it safe
            ' to touch ErrorBox1 and the chart here.
            Dim theState As BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)
            ' On a connect failure, the error box is stretched over the control, the chart is
            ' hidden and nothing is plotted.
            If theState.type = "ConnectFailed" Then
                Me.ErrorBox1.Top = 0
                Me.ErrorBox1.Left = 0
                Me.ErrorBox1.Width = Me.Width
                Me.ErrorBox1.Height = Me.Height
                Me.ErrorBox1.Visible = True
                Me.ErrorBox1.Text = theState.outputString1 + vbCrLf + theState.outputString2
                Me.StackedBarChart1.Visible = False
                Return
            End If
            ' outputString1 = recordtime
            ' outputString2 = number of one time use queries       
            Dim oneTimeuseQueries As Long = CLng(theState.outputString2)

            ' The status bar is hidden and the colour mode is set only before the first plotted
            ' point. A count that CLng rejects throws above and is logged without counting as a
            ' point.
            If pointCount = 0 Then
                Me.StackedBarChart1.hideStatusBar()
                Me.StackedBarChart1.SetRedGreenMode()
            End If
            Me.StackedBarChart1.setXAxisText(-1, theState.outputString1) 'change the labels on the chart
            Me.StackedBarChart1.setChartPoint(-1, 0, oneTimeuseQueries, "")
            pointCount += 1
            Me.StackedBarChart1.Refresh()
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fires on removal of any child control. It only requests cancellation, and the worker loop
    ''' stops at its next CancellationPending check.
    ''' </summary>
    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        worker.CancelAsync()
    End Sub
    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' Before StartThreadBackgroundWorker runs, WorkerSupportsCancellation is False and
            ' CancelAsync throws InvalidOperationException; the empty Catch lets disposal
            ' continue.
            worker.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The event is re-raised with Me as the sender, so parent pages see this control and not the
    ''' inner chart.
    ''' </summary>
    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String) Handles StackedBarChart1.ChartClicked
        'raise to higher levels (such as server level page) as an indicator that 
        'someone clicked the chart on this control
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub
End Class
