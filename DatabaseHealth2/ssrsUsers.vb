' A user control that shows the top report users as horizontal bars, fed by an
' SsrsUsers_BackgroundWorker. StartThreadBackgroundWorker prepares the chart and starts the
' worker, passing the work object as the argument. Background_DoWork runs it off the UI thread,
' and Background_ProgressChanged turns each progress state into a bar, an error panel or a final
' resize. Removing or disposing the control requests cancellation, and chart clicks are re-raised
' to the host.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports Microsoft.SqlServer.Management.Smo

Public Class SsrsUsers

    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String)
    Private worker As New BackgroundWorker
    Private pointCount As Integer = 0
    Public labelStatus As Windows.Forms.Label = Nothing
    ''' <summary>
    ''' Must be set before StartThreadBackgroundWorker, which copies it into the work object.
    ''' </summary>
    Public databaseName As String = ""

    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        Try
            HorizontalBars1.ClearPoints()
            HorizontalBars1.setTitle("Report Users Last 7 Days")
            HorizontalBars1.setMaxPoints(4)
            HorizontalBars1.Visible = True
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
                Dim bw As New SsrsUsers_BackgroundWorker
                ' App is the SqlClient keyword for the application name that SQL Server records
                ' for the session.
                bw.m_connectString = connectString + ";App=Database Health Monitor"
                bw.databaseName = databaseName
                ' The configured work object travels as the DoWork argument and is read back from
                ' e.Argument on the worker thread.
                .RunWorkerAsync(bw)
            End With
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
    End Sub

    '// old Background_Workder_DoWork event handler now runs in a non-UI thread
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            ' e.Argument is the SsrsUsers_BackgroundWorker passed to RunWorkerAsync.
            Dim args As SsrsUsers_BackgroundWorker = e.Argument
            Dim bw As New ServerOverviewBackground
            args.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Dim lastValue As Long = 0
    Private refreshInterval As Integer = 1000
    '// old Background_BackroundWorker_ProgressChanged event handler
    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Try
            ' ProgressChanged runs on the thread that started the worker, so the chart and error
            ' box can be touched here.
            Dim current As BackgroundWorkerBaseClass.CurrentState = e.UserState
            If current.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ' The error box is stretched over the whole control and the chart is hidden.
                ErrorBox1.Text = current.outputString1 + vbCrLf + current.outputString2
                HorizontalBars1.Visible = False
            ElseIf current.type = "DoneLoading" Then
                ' Resizes and repaints once all points have arrived.
                HorizontalBars1.Size = New Size(Me.Width - 3, Me.Height - 2)
                HorizontalBars1.Refresh()
                Application.DoEvents()
            Else
                ' outputString2 must parse as a number, because it serves as both the bar value
                ' and its text; a non-numeric value throws and is logged.
                HorizontalBars1.setChartPoint(CDbl(current.outputString2), current.outputString2, current.outputString1)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        ' Only requests cancellation; the worker stops at its next CancellationPending check.
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub HorizontalBars1_ChartClicked1(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String, ByVal name As String) Handles HorizontalBars1.ChartClicked
        ' Re-raised with this control as sender; the bar name is dropped.
        RaiseEvent ChartClicked(Me, X, tooltip)
    End Sub
End Class
