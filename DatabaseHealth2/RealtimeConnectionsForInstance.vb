' Shows a live bar chart of connection counts across the server, polled on a background thread.
' StartThreadBackgroundWorker builds a RealtimeConnectionsForInstance_BackgroundWorker with the
' connection string and starts a BackgroundWorker on it. DoWork sets the refresh interval from the
' server setting and runs the polling loop. Each report reaches Background_ProgressChanged, which
' plots the time label and the count or, for a "ConnectFailed" state, replaces the chart with an
' error box. Removing a child control or disposing this control requests cancellation.
Option Strict On
Option Explicit On
Imports System.Xml.Serialization
Public Class RealtimeConnectionsForInstance

    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
    Dim worker As New System.ComponentModel.BackgroundWorker() 'used for background threading
    Dim pointCount As Integer = 0 'moniter count of points
    ''' <summary>
    ''' An empty connection string returns without starting the worker. Otherwise the App keyword is
    ''' appended, so SqlClient reports this application name to the server.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        If connectString.Length = 0 Then
            Exit Sub
        End If

        Try
            StackedBarChart1.setTitle("Connections")

            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With
            StackedBarChart1.setSkipperAlwaysOne()
            'setup m_backgroundWorker
            Dim bw As New RealtimeConnectionsForInstance_BackgroundWorker
            bw.m_connectString = connectString & ";App=Database Health Monitor"
            'start worker!
            worker.RunWorkerAsync(bw)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Nothing is done on completion, so after a failed connect the error box simply stays on
    ''' screen.
    ''' </summary>
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub
    ''' <summary>
    ''' Reads ServerRefreshInterval in seconds, with "5" as the default, so 5 becomes 5000 ms. Any
    ''' exception is logged and 0 is returned.
    ''' </summary>
    Private Function getRefreshInterval() As Integer
        Dim retVal As Integer = 0
        Try
            Dim settingsFile As New MyXmlSettingsFile
            Dim valueString As String
            valueString = settingsFile.GetValue("ServerRefreshInterval", "5")
            Dim h As New StringHelper
            retVal = h.NumbersOnlyAsInt32(valueString) * 1000 'return value in milliseconds

        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Runs on the worker thread. The interval is read once before the loop starts, and exceptions
    ''' from DoBackground are only logged.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim worker As System.ComponentModel.BackgroundWorker = _
            CType(sender, System.ComponentModel.BackgroundWorker)
            Dim bw As RealtimeConnectionsForInstance_BackgroundWorker = DirectCast(e.Argument, RealtimeConnectionsForInstance_BackgroundWorker)
            bw.m_refreshInterval = getRefreshInterval() ' in milliseconds
            bw.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub

    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            ' pointCount grows only in the data branch, so this setup runs on every report until
            ' the first point has been plotted.
            If pointCount = 0 Then
                StackedBarChart1.hideStatusBar()
                StackedBarChart1.SetRedGreenMode()
            End If

            Dim state As BackgroundWorkerBaseClass.CurrentState = _
            DirectCast(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            If state.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = state.outputString1 & vbCrLf & state.outputString2
                StackedBarChart1.Visible = False

            Else 'valid data returned

                ' The x label comes from outputString1 and the value from outputString2, parsed
                ' with CLng; both calls pass -1 as the first argument. A non-numeric count throws,
                ' and the outer Catch logs it.
                StackedBarChart1.setXAxisText(-1L, state.outputString1)
                StackedBarChart1.setChartPoint(-1, 0, CLng(state.outputString2), state.outputString2)

                pointCount += 1
                StackedBarChart1.setTitle("Connections " & state.outputString2)
                ' Refresh redraws the chart immediately instead of waiting for the next paint.
                StackedBarChart1.Refresh()
            End If

        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' CancelAsync only sets CancellationPending, and the loop in DoBackground ends at its next
    ''' check.
    ''' </summary>
    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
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
End Class

''' <summary>
''' Polls the server-wide connection count, sharing connection handling and exception counting with
''' BackgroundWorkerBaseClass.
''' </summary>
Public Class RealtimeConnectionsForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Sub New()

    End Sub

    ''' <summary>
    ''' Runs only after ConnectToDatabase succeeds. Each pass queries, sleeps for m_refreshInterval
    ''' and checks for a reconnect, and a reconnect ends the method. Otherwise the loop runs until
    ''' cancellation or 30 counted exceptions and then closes the connection.
    ''' </summary>
    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)


        If Me.ConnectToDatabase(worker, e) = False Then
            Exit Sub
        End If

        'now enter main forever loop
        Try
            While Not worker.CancellationPending And Me.m_exceptionCount < 30

                'Main work loop here


                Update(worker, e)

                sleepForRefreshInterval(worker, e)

                'if connection closed by other thread, attempt to reconnect
                If checkForNeedToReconnect(worker, e) = True Then
                    Exit Sub
                End If

            End While
        Catch ex As Exception
            Me.HandleException(ex, "RealtimeConnectionsForInstance_BackgroundWorker:while loop")
        End Try

        Me.closeConnection()

    End Sub
    ''' <summary>
    ''' A pending cancel here sets e.Cancel, which marks the run as cancelled in
    ''' RunWorkerCompletedEventArgs. The check is made both before and after building the command.
    ''' </summary>
    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim cmd As System.Data.SqlClient.SqlCommand
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        Else
            Try
                cmd = New System.Data.SqlClient.SqlCommand(My.Resources.tsqlCountServerConnections, Me.m_sharedConnection)
                If worker.CancellationPending Then
                    e.Cancel = True
                Else

                    Dim q As New Query()
                    ' Only the first row is used, and its RecordTime and NumDbConnections columns
                    ' are passed to reportProgress. The Finally closes the reader even if a column
                    ' read or the report throws.
                    Dim r As System.Data.SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
                    Try
                        If r.Read() And worker.CancellationPending = False Then
                            Me.reportProgress(worker, e, "", CStr(r("RecordTime")), CStr(r("NumDbConnections")), "")
                        End If
                    Finally
                        r.Close()
                    End Try
                End If

            Catch ex As Exception
                ' Query errors go to HandleException rather than being swallowed.
                Me.HandleException(ex, "RealtimeConnectionsForInstance_BackgroundWorker:Update")
            End Try

        End If
    End Sub
End Class
