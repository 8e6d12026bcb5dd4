' Runs the plan cache polling loop on the background thread. After connecting, it repeatedly
' queries the plan cache hit ratio, reports it and sleeps for the refresh interval. The loop ends
' on cancellation, once 30 exceptions have been counted, or when a reconnect is needed.
Imports System.ComponentModel

Public Class RealtimePlanCacheForInstance_BackgroundWorker

    Inherits BackgroundWorkerBaseClass
    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        'our first time through, if there was a connection error, we return.  In any loops, we simply try to reconnect and keep trying

        If ConnectToDatabase(worker, e) = True Then

            Try

                ' VB's And evaluates both conditions on every pass. The loop stops once
                ' m_exceptionCount reaches 30.
                While worker.CancellationPending = False And m_exceptionCount < 30
                    ' Perform a time consuming operation and report progress.
                    Update(worker, e)
                    sleepForRefreshInterval(worker, e)

                    If checkForNeedToReconnect(worker, e) = True Then
                        Return 'exit the background worker thread so we can reconnect.
                    End If

                End While

            Catch ex As Exception
                HandleException(ex, "RealtimePlanCacheForInstance_BackgroundWorker:while loop")

            End Try

            closeConnection()
        End If
    End Sub

    Private Sub Update(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Cancellation is checked both before and after building the command, so a pending cancel
        ' skips the query. Setting e.Cancel marks the work result as cancelled.
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try

            Dim dataReader As SqlClient.SqlDataReader

            Dim Updatecmd As New SqlClient.SqlCommand(My.Resources.tsqlPlanCacheForInstance, m_sharedConnection)
            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            Dim query As New Query
            dataReader = query.WrapExecuteReader(Updatecmd, 90)

            Try
                ' Only the first row is used. Its RecordTime and PlanCacheHitRatio become the two
                ' output strings that the chart reads in ProgressChanged.
                If dataReader.Read = True And worker.CancellationPending = False Then
                    reportProgress(worker, e, "UpdatePlanCache", CStr(dataReader("RecordTime")), CStr(dataReader("PlanCacheHitRatio")), "")
                End If
            Finally
                ' The Finally block closes the reader even if reporting throws.
                dataReader.Close()
            End Try
        Catch ex As Exception
            HandleException(ex, "RealtimePlanCacheForInstance_BackgroundWorker:Update")
        End Try

    End Sub

End Class
