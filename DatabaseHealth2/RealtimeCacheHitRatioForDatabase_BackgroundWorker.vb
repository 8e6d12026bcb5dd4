' Polls the database cache hit ratio until it is cancelled. DoBackground connects once through the
' base class, then repeats query, sleep and reconnect check. Update runs the ratio query, reports
' the first row's RecordTime and CounterValueRatio, and closes the reader in every case.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class RealtimeCacheHitRatioForDatabase_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs)
        If (ConnectToDatabase(worker, e)) Then
            Try
                ' The loop also stops once m_exceptionCount reaches 30. A True from
                ' checkForNeedToReconnect returns at once, before closeConnection runs.
                While (Not worker.CancellationPending And m_exceptionCount < 30)
                    Update(worker, e)
                    sleepForRefreshInterval(worker, e)
                    If (checkForNeedToReconnect(worker, e)) Then Return
                End While
            Catch ex As Exception
                HandleException(ex, "RealtimeCacheHitRatioForDatabase_BackgroundWorker:while loop")
            End Try

            closeConnection()
        End If
    End Sub
    Private Sub Update(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then Return
        Try
            If m_sharedConnection IsNot Nothing Then
                Dim m_sharedCommand As SqlCommand
                m_sharedCommand = New SqlCommand(My.Resources.tsqlDatabaseCacheHitRatio, m_sharedConnection)
                If worker.CancellationPending Then Return
                Dim myQuery As Query = New Query 'don't have an instance here, for perf
                Dim rdr As SqlDataReader = myQuery.WrapExecuteReader(m_sharedCommand, 90)

                Try
                    ' Only the first row is read for each sample. The Finally closes the reader
                    ' even if Read or the report throws, or cancellation is pending.
                    If ((rdr.Read() = True) And Not worker.CancellationPending) Then
                        'report progress
                        Me.reportProgress(worker, e, "", rdr("RecordTime"), rdr("CounterValueRatio"), "")
                    End If
                Finally
                    rdr.Close()
                End Try

            End If

        Catch ex As Exception
            HandleException(ex, "RealtimeCacheHitRatioForDatabase_BackgroundWorker:Update")
        End Try


    End Sub
End Class
