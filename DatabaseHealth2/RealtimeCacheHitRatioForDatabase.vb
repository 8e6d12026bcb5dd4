' Shows a live buffer cache hit ratio chart for a database connection. StartThreadBackgroundWorker
' configures the chart and starts a BackgroundWorker with a
' RealtimeCacheHitRatioForDatabase_BackgroundWorker. Background_DoWork gives that object the
' refresh interval from the settings file and runs its polling loop. Each sample arrives in
' Background_ProgressChanged, which appends a bar and writes the latest value into the title. When
' the loop ends, the control disposes itself unless an error is on screen.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Threading

Public Class RealtimeCacheHitRatioForDatabase
    Inherits System.Windows.Forms.UserControl
    Public Event ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
    Dim worker As System.ComponentModel.BackgroundWorker = New System.ComponentModel.BackgroundWorker()

    Dim pointCount As Integer = 0

    Public Sub StartThreadBackgroundWorker(connectString As String)

        Try

            Me.StackedBarChart1.setTitle("Buffer Cache Hit Ratio")
            Me.StackedBarChart1.setDecoration("%")
            Me.StackedBarChart1.setFixedMaxHeight(120)
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True

                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With

            StackedBarChart1.setSkipperAlwaysOne()

            Dim instance As New RealtimeCacheHitRatioForDatabase_BackgroundWorker 'always default instance

            instance.m_connectString = connectString & ";App=Database Health Monitor"

            worker.RunWorkerAsync(instance) 'takes the place of interval

        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs after the polling loop exits. Skipping Dispose while ErrorBox1 is visible keeps the
    ''' failure message on screen. Dispose raises Disposed, which calls CancelAsync on the worker
    ''' that has already finished.
    ''' </summary>
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Try
            If (ErrorBox1.Visible = False) Then 'only dispose if no error displayed
                MyBase.Dispose()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Turns the DatabaseRefreshInterval setting, in seconds with a default of 5, into
    ''' milliseconds, so 5 becomes 5000. If anything in the Try throws, the function returns 0.
    ''' </summary>
    Private Function getRefreshInterval() As Integer
        getRefreshInterval = 0
        Try
            Dim xmlSettings As New DatabaseHealth2.MyXmlSettingsFile
            Dim s As String = xmlSettings.GetValue("DatabaseRefreshInterval", 5) 'value in seconds
            Dim strHelper As StringHelper = New StringHelper
            getRefreshInterval = strHelper.NumbersOnlyAsInt32(s) * 1000
        Catch ex As Exception
            DebugMessages.Send(ex.Message)

        End Try

    End Function
    Private Sub Background_DoWork(sender As System.Object, ByVal e As DoWorkEventArgs)
        Try
            Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, BackgroundWorker)

            Dim cd As RealtimeCacheHitRatioForDatabase_BackgroundWorker = CType(e.Argument, RealtimeCacheHitRatioForDatabase_BackgroundWorker)
            ' Read on the worker thread and stored on the worker object before DoBackground starts
            ' its loop.
            cd.m_refreshInterval = getRefreshInterval()
            cd.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)

        End Try

    End Sub
    Private Sub Background_ProgressChanged(sender As System.Object, e As ProgressChangedEventArgs)
        Try
            ' Applies only before the first point is plotted, so the status bar is hidden and
            ' red/green mode is set just once.
            If (pointCount = 0) Then
                StackedBarChart1.hideStatusBar()
                StackedBarChart1.SetRedGreenMode()
            End If
            Dim state As BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            If (state.type = "ConnectFailed") Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Width
                ErrorBox1.Height = Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = state.outputString1 & vbCrLf & state.outputString2
                StackedBarChart1.Visible = False
            Else
                StackedBarChart1.setXAxisText(-1, state.outputString1)
                StackedBarChart1.setChartPoint(-1, 0, state.outputString2, state.outputString2)
                pointCount += 1
                StackedBarChart1.Refresh()
                ' Padding with five spaces keeps Substring(0, 4) from failing on short values. The
                ' title gets at most four characters: "98.7654" gives "98.7", and "100" gives
                ' "100" after RTrim.
                Dim s1 As String = state.outputString2 & "     "
                s1 = RTrim(s1.Substring(0, 4))
                StackedBarChart1.setTitle("Buffer Cache Hit Ratio " & s1 & "%")
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Cancellation is requested whenever a child control is removed. The polling loop checks
    ''' CancellationPending between samples.
    ''' </summary>
    Private Sub me_ControlRemoved(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        worker.CancelAsync()
    End Sub
    Private Sub me_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch

        End Try

    End Sub
    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String) Handles StackedBarChart1.ChartClicked
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub
    Private Sub StackedBarChart1_Load(sender As Object, e As EventArgs) Handles StackedBarChart1.Load

    End Sub
End Class
