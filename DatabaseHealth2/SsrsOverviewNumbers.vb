' Hosts a chart titled "Reports Run By Time Period" and fills it from a BackgroundWorker.
' StartThreadBackgroundWorker prepares the chart, wires the worker's events and starts
' SsrsOverviewNumbers_BackgroundWorker on a pool thread with the connection string and database
' name. That object's DoBackground does the querying and sends CurrentState objects back through
' progress reports. Background_ProgressChanged turns each state into an error panel, a chart point
' or a final redraw. Removing a child control or disposing this control asks the worker to cancel.
Imports System.ComponentModel
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms.VisualStyles

Public Class SsrsOverviewNumbers
    Public Delegate Sub ChartClickedEventHandler(ByRef sender As Object, ByVal X As Integer, ByVal tooltip As String)

    Public Event ChartClicked As ChartClickedEventHandler

    Private worker As New BackgroundWorker
    Private pointCount As Int32 = 0
    Public labelStatus As Label = Nothing

    Public databaseName As String = ""
    Private lastValue As Long = 0.0

    Private refreshInterval As Integer = 1000
    ''' <summary>
    ''' Meant to be called once: a second call would add the three handlers again, and
    ''' RunWorkerAsync throws InvalidOperationException while the worker is still busy, which the
    ''' Catch only logs.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)

        Try
            NumbersWithLabels1.ClearPoints()
            NumbersWithLabels1.setTitle("Reports Run By Time Period")
            NumbersWithLabels1.setMaxPoints(5)
            NumbersWithLabels1.Visible = True 'so user can see error
            NumbersWithLabels1.Size = New System.Drawing.Size(Me.Width, Me.Height) 'used for displaying errors

            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With

            'setup background information objects and add to here
            Dim bgInfo As New SsrsOverviewNumbers_BackgroundWorker
            ' App= is a SqlClient synonym for Application Name, so the worker's sessions carry
            ' this program's name on the server.
            bgInfo.m_connectString = connectString & ";App=Database Health Monitor"
            bgInfo.databaseName = databaseName

            ' bgInfo reaches Background_DoWork as e.Argument.
            worker.RunWorkerAsync(bgInfo)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        Finally
        End Try
    End Sub
    Private Sub Background_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so it must not touch controls; every chart update goes through
    ''' progress reports to Background_ProgressChanged.
    ''' </summary>
    Private Sub Background_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            Dim bgWorker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
            Dim argument = DirectCast(e.Argument, SsrsOverviewNumbers_BackgroundWorker)

            Dim bg As New ServerOverviewBackground
            argument.DoBackground(bgWorker, e)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' BackgroundWorker raises this through the synchronization context captured by RunWorkerAsync,
    ''' the UI thread when started from this control, so controls can be changed directly. Any state
    ''' type other than ConnectFailed and DoneLoading is taken as a data point, with outputString2
    ''' as its numeric value and outputString1 as its label. A non-numeric outputString2 makes CDbl
    ''' throw, and the Catch logs it and drops the point.
    ''' </summary>
    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Try
            Dim currentState As BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            If currentState.type = "ConnectFailed" Then
                'so user can see error
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ' The panel is stretched over the whole control and the chart is hidden, so the
                ' two connection-failure strings take the chart's place.
                ErrorBox1.Text = currentState.outputString1 + vbNewLine + currentState.outputString2
                NumbersWithLabels1.Visible = False 'don't draw chart
            ElseIf currentState.type = "DoneLoading" Then
                ' DoEvents lets queued window messages, such as pending progress callbacks, run
                ' before the final redraw.
                System.Windows.Forms.Application.DoEvents()
                NumbersWithLabels1.Refresh()
            Else
                'now load information from loop into chart    
                NumbersWithLabels1.setChartPoint(CDbl(currentState.outputString2), currentState.outputString2, currentState.outputString1)
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        Finally
        End Try
    End Sub
    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        ' CancelAsync only sets CancellationPending; the worker stops when DoBackground next
        ' checks it.
        worker.CancelAsync()
    End Sub
    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception
        End Try
    End Sub

    'this is the pass through event
    Private Sub NumbersWithLabels1_ChartClicked(ByRef sender As Object, ByVal X As Int32, ByVal tooltip As String, ByVal name As String) Handles NumbersWithLabels1.ChartClicked
        ' The chart's name argument is dropped; listeners receive this control as sender plus the
        ' X and tooltip values.
        RaiseEvent ChartClicked(Me, X, tooltip)
    End Sub

    Private Sub SsrsOverviewNumbers_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Redraws after a resize; the chart's Size was set to this control's size at start-up and
        ' is not changed here.
        NumbersWithLabels1.Refresh()
    End Sub
End Class
