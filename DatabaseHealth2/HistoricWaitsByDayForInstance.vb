' Shows a stacked bar chart of total wait time per day for one instance.
' StartThreadBackgroundWorker wires a BackgroundWorker to three handlers and hands it a
' HistoricWaitsByDayForInstance_BackgroundWorker carrying the instance name and connection string.
' Background_DoWork runs that object's query off the UI thread, and each reported row comes back
' through Background_ProgressChanged, which adds one bar or, for a ConnectFailed state, covers the
' control with ErrorBox1.
Imports System
Imports System.ComponentModel
Imports System.Threading

Public Class HistoricWaitsByDayForInstance
    Inherits System.Windows.Forms.UserControl
    Public Event ChartClicked(ByRef sender As Object, X As Integer, Y As Integer, tooltip As String)
    Dim worker As System.ComponentModel.BackgroundWorker = New System.ComponentModel.BackgroundWorker()

    Dim pointCount As Long = 0

    Public labelStatus As Label = Nothing 'used if placed on stacked bar chart

    ''' <summary>
    ''' Call this once per control. The handlers are attached again on every call, and
    ''' RunWorkerAsync throws while the worker is still busy, which the Catch only logs.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(connectString As String, instanceName As String)

        Try

            Me.StackedBarChart1.setTitle("Historic Waits")
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True

                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With

            StackedBarChart1.setSkipperAlwaysOne()

            Dim instance As New HistoricWaitsByDayForInstance_BackgroundWorker
            instance.instanceName = instanceName
            ' App= is the SqlClient alias for Application Name, so server sessions opened for this
            ' chart carry that name.
            instance.m_connectString = connectString & ";App=Database Health Monitor"

            worker.RunWorkerAsync(instance) 'takes the place of interval

        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        'nothing
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. The sender is the worker field, the only object these handlers
    ''' are attached to, and e.Argument is the object passed to RunWorkerAsync.
    ''' </summary>
    Private Sub Background_DoWork(sender As System.Object, ByVal e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            Dim instance As HistoricWaitsByDayForInstance_BackgroundWorker = CType(e.Argument, HistoricWaitsByDayForInstance_BackgroundWorker)

            instance.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' When the worker was started from the UI thread, this runs there, so the chart and ErrorBox1
    ''' can be changed directly. outputString1 becomes the x-axis label and outputString2 the bar
    ''' value.
    ''' </summary>
    Private Sub Background_ProgressChanged(sender As System.Object, e As ProgressChangedEventArgs)
        Try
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
                Dim outString As String = state.outputString1
                ' Cuts the label at its last slash: "a/bc/def" has it at index 4 and becomes
                ' "a/bc". With no slash, or a slash at index 0 or 1, the label is kept whole.
                Dim idx As Integer = outString.LastIndexOf("/")
                If idx > 1 Then outString = outString.Substring(0, idx)
                StackedBarChart1.setXAxisText(-1, outString)
                StackedBarChart1.setChartPoint(-1, 0, state.outputString2, state.outputString2)
                pointCount += 1
                StackedBarChart1.Refresh()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)

        End Try
    End Sub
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
End Class
