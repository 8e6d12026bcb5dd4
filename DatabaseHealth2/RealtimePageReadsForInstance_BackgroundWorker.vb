''' <summary>
''' Polls the server's page-read counter on the BackgroundWorker thread. DoBackground connects
''' through the base class, then repeats Update, a sleep of the refresh interval and a reconnect
''' check until cancellation is requested or m_exceptionCount reaches 30; Update runs the page-reads
''' query on the shared connection and reports one row per pass to the UI.
''' </summary>
Public Class RealtimePageReadsForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        If (Me.ConnectToDatabase(worker, e)) Then

            Try

                While (Not worker.CancellationPending And m_exceptionCount < 30)
                    Update(worker, e)
                    sleepForRefreshInterval(worker, e)
                    ' On a reconnect signal the method returns at once, without reaching
                    ' closeConnection below.
                    If (checkForNeedToReconnect(worker, e)) Then
                        Exit Sub
                    End If
                End While
            Catch ex As Exception

                HandleException(ex, "RealtimePageReadsForInstance_BackgroundWorker:while loop")
            End Try
            closeConnection()
        End If
    End Sub
    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Checked before and after building the command so a stop request skips the query and
        ' marks the run cancelled.
        If (worker.CancellationPending) Then
            e.Cancel = True
            Exit Sub
        End If

        Try

            Dim com As New SqlClient.SqlCommand(My.Resources.tsqlServerPageReadsPerSecond, m_sharedConnection)

            If (worker.CancellationPending) Then
                e.Cancel = True
                Exit Sub
            End If

            Dim query As New Query
            Dim obj As SqlClient.SqlDataReader = query.WrapExecuteReader(com, 90)


            Try
                ' Only the first row is used; the record time and running total go out as strings
                ' for the control to label and difference.
                If (obj.Read() And Not worker.CancellationPending()) Then

                    reportProgress(worker, e, "", CType(obj("RecordTime"), String), CType(obj("Reads"), String), "")
                End If
            Finally
                obj.Close()
            End Try

        Catch ex As Exception

            HandleException(ex, "RealtimePageReadsForInstance_BackgroundWorker:Update")
        End Try

    End Sub
End Class
