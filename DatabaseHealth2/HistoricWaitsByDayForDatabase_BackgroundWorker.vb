''' <summary>
''' Runs on the BackgroundWorker thread. DoBackground connects through the base class and, only if
''' that succeeds, runs Update and then closes the connection. Update reads daily wait totals for
''' one instance and database over the last seven days and reports each row as progress for the
''' control to chart.
''' </summary>
Public Class HistoricWaitsByDayForDatabase_BackgroundWorker
    Inherits BackgroundWorkerBaseClass


    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Connect and if that works, load the waits by day for the specified database.  Report progress along the way
        If ConnectToDatabase(worker, e) Then
            Try
                Update(worker, e)
            Catch ex As Exception
                HandleException(ex, "HistoricWaitsByDayForDatabase_BackgroundWorker:while loop")
            End Try
            closeConnection()
        End If
    End Sub

    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then Exit Sub

        Try
            If Not m_sharedConnection Is Nothing Then

                Dim command As New SqlClient.SqlCommand(My.Resources.tsqlHistoricWaitsByDay, m_sharedConnection)

                If Not worker.CancellationPending Then

                    Dim theQuery As New Query
                    theQuery.setQueryParamVarchar(command, "@instanceName", instanceName)
                    theQuery.setQueryParamVarchar(command, "@dbName", databaseName)
                    ' Both bounds are sent as MM/dd/yyyy text with no time part: seven days before
                    ' today, and today.
                    Dim parameterDate As String = Format(Now.AddDays(-7), "MM/dd/yyyy") 'graph to compare current day to prior week (as opposed to prior month)
                    theQuery.setQueryParamVarchar(command, "@strStartDate", parameterDate)
                    parameterDate = Format(Now, "MM/dd/yyyy")
                    theQuery.setQueryParamVarchar(command, "@strEndDate", parameterDate)
                    Dim dr As SqlClient.SqlDataReader = theQuery.WrapExecuteReader(command, 90)

                    'Report results
                    While dr.Read And Not worker.CancellationPending
                        ' VB's And evaluates both sides, so Read still runs once cancellation is
                        ' pending; that row is consumed but not reported, and the loop then ends.
                        reportProgress(worker, e, "", dr.Item("TheDay"), dr.Item("TotalWaitTime"), "")
                    End While
                    'Close the reader when done.
                    dr.Close()

                End If
            End If
        Catch ex As Exception
            ' Because errors are caught here, DoBackground still reaches closeConnection after a
            ' failed query.
            HandleException(ex, "HistoricWaitsByDayForDatabase_BackgroundWorker:Update")
        End Try

    End Sub
End Class
