' Shows a live line chart of database connection counts that are polled off the UI thread.
' StartThreadBackgroundWorker wires a BackgroundWorker to the handlers here and hands it a
' RealtimeConnectionsForDatabase_BackgroundWorker that carries the connection string. DoWork adds
' the refresh interval and runs that object's polling loop. Each report reaches
' Background_ProgressChanged, which plots the count or, for a "ConnectFailed" state, swaps the
' chart for an error box. Removing a child control or disposing this control requests
' cancellation, and when the worker finishes the control disposes itself unless the error box is
' showing.
Option Strict On
Option Explicit On
Public Class RealtimeConnectionsForDatabase
    
    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)


    Dim worker As New System.ComponentModel.BackgroundWorker() 'used for background threading
    Dim m_backgroundWorker As RealtimeConnectionsForDatabase_BackgroundWorker = Nothing

    Dim pointCount As Integer = 0 'moniter count of points
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        Try
            DbhLineChart1.BackColor = System.Drawing.Color.White
            DbhLineChart1.setTitle("Database Connections")
            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With
            'setup m_backgroundWorker

            m_backgroundWorker = New RealtimeConnectionsForDatabase_BackgroundWorker
            ' Appending the App keyword sets the application name that SqlClient reports to the
            ' server, so the monitor's own sessions carry that label.
            m_backgroundWorker.m_connectString = connectString & ";App=Database Health Monitor"
            'start worker!
            worker.RunWorkerAsync(m_backgroundWorker)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs once DoWork returns. While the error box is visible the control is kept, so the message
    ''' stays on screen; otherwise the control disposes itself.
    ''' </summary>
    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            If ErrorBox1.Visible = False Then
                MyBase.Dispose()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Converts the setting from seconds to milliseconds, with "5" passed as the default, so 5
    ''' gives 5 * 1000 = 5000. If reading or parsing throws, the message goes to DebugMessages and 0
    ''' is returned.
    ''' </summary>
    Private Function getRefreshInterval() As Integer
        Dim retVal As Integer = 0
        Try
            Dim settingsFile As New MyXmlSettingsFile
            Dim valueString As String
            valueString = settingsFile.GetValue("DatabaseRefreshInterval", "5")
            Dim h As New StringHelper
            retVal = h.NumbersOnlyAsInt32(valueString) * 1000 'return value in milliseconds

        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Runs on the worker thread. The interval is read once before the loop starts, so a changed
    ''' setting takes effect only on the next start. Exceptions escaping DoBackground are only
    ''' logged.
    ''' </summary>
    Private Sub Background_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim worker As System.ComponentModel.BackgroundWorker = _
            CType(sender, System.ComponentModel.BackgroundWorker)
            Dim bw As RealtimeConnectionsForDatabase_BackgroundWorker = DirectCast(e.Argument, RealtimeConnectionsForDatabase_BackgroundWorker)
            bw.m_refreshInterval = getRefreshInterval() ' in milliseconds
            bw.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    Private Sub Background_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try

            Dim state As BackgroundWorkerBaseClass.CurrentState = DirectCast(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            ' A failed connection makes the error box cover the whole control and hides the chart.
            ' The box text puts the two state strings on separate lines.
            If state.type = "ConnectFailed" Then
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = state.outputString1 & vbCrLf & state.outputString2
                DbhLineChart1.Visible = False

            Else 'valid data returned

                ' outputString2 holds the connection count as text. If CInt cannot convert it, the
                ' outer Catch logs the message and no point is added.
                DbhLineChart1.AddPoint(CInt(state.outputString2))

                pointCount += 1

                ' An error while setting the title is ignored, because the point has already been
                ' added and counted.
                Try
                    DbhLineChart1.setTitle("Database Connections " & state.outputString2)
                Catch ex As Exception
                End Try
            End If


        Catch ex As Exception
            DebugMessages.Send(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' CancelAsync only sets CancellationPending, and the polling loop stops at its next check.
    ''' </summary>
    Private Sub RealtimeConnectionsForDatabase_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Re-raises a chart click as this control's ChartClicked event, with Me as the sender.
    ''' </summary>
    Private Sub StackedBarChart1_ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)
        RaiseEvent ChartClicked(Me, X, Y, tooltip)
    End Sub
End Class
''' <summary>
''' Polls one database for its connection count on the worker thread, using the shared connection
''' and exception count kept by BackgroundWorkerBaseClass.
''' </summary>
Public Class RealtimeConnectionsForDatabase_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Sub New()

    End Sub

    ''' <summary>
    ''' Nothing more runs if ConnectToDatabase returns False. Each pass queries, sleeps for
    ''' m_refreshInterval and then checks whether to reconnect; a True from that check ends the
    ''' method at once. Otherwise the loop stops on cancellation or when m_exceptionCount reaches
    ''' 30, and the connection is then closed.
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
            Me.HandleException(ex, "RealtimeConnectionsForDatabase_BackgroundWorker:while loop")
        End Try

        Me.closeConnection()
    End Sub

#Region "Update"
    '-------------------------------------------------------------------------------
    '                 update
    '-------------------------------------------------------------------------------
    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Cancellation is tested before building the command and again before running it. When
        ' there is no shared connection, the poll reports nothing.
        If worker.CancellationPending = False Then
            ' Any exception from the query is passed to HandleException, so a failed poll reports
            ' nothing and either counts toward the stop or asks for a reconnect.
            Try

                If (Not m_sharedConnection Is Nothing) Then
                    Dim cmd As New System.Data.SqlClient.SqlCommand(My.Resources.tsqlCountDatabaseConnections, m_sharedConnection)
                    If worker.CancellationPending = False Then

                        Dim q As New Query
                        ' Only the first row is read, and its RecordTime and NumDbConnections
                        ' columns go to reportProgress. The Finally closes the reader even when
                        ' reading a column or reporting throws.
                        Dim r As System.Data.SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
                        Try
                            If r.Read() = True And worker.CancellationPending = False Then
                                Me.reportProgress(worker, e, "", CStr(r("RecordTime")), CStr(r("NumDbConnections")), "")
                            End If
                        Finally
                            r.Close()
                        End Try

                    End If
                End If
            Catch ex As Exception
                Me.HandleException(ex, "RealtimeConnectionsForDatabase_BackgroundWorker:Update")
            End Try
        End If
    End Sub
#End Region


End Class
