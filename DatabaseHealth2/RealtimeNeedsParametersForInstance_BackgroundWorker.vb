Imports System.Data.SqlClient
Imports System.ComponentModel
Public Class RealtimeNeedsParametersForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass
    ''' <summary>
    ''' Returns at once if the first connect fails. Otherwise the loop runs until cancellation or
    ''' until m_exceptionCount reaches 30.
    ''' </summary>
    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If ConnectToDatabase(worker, e) = False Then
            Return
        End If

        Try
            Dim iteration As Integer = 0
            While worker.CancellationPending = False And m_exceptionCount < 30
                'keep the refresh interval from being too fast
                If iteration = 0 Then
                    ' The interval doubles once, at iteration 0, so even the first wait is twice
                    ' the setting. For example, 5000 ms becomes 10000 and stays there.
                    m_refreshInterval = m_refreshInterval * 2
                End If
                Update(worker, e)
                sleepForRefreshInterval(worker, e)

                ' Returning here for a reconnect skips closeConnection below.
                If checkForNeedToReconnect(worker, e) Then
                    Return
                End If

                iteration += 1
            End While
        Catch ex As Exception
            HandleException(ex, "RealtimeNeedsParametersForInstance_BackgroundWorker:while loop")
        End Try
        closeConnection()
    End Sub
    Private Sub Update(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        ' lastWord holds the last step reached, so a logged error shows where Update stopped.
        Dim lastWord As String = "start"
        If worker.CancellationPending = True Then
            e.Cancel = True
            Return
        End If
        Dim reader As SqlDataReader = Nothing
        Try
            lastWord = "start of try"
            Dim recordCountCommand As SqlClient.SqlCommand = New SqlCommand(My.Resources.tsqlNeedsParamsCount, m_sharedConnection)
            If worker.CancellationPending = True Then
                e.Cancel = True
            Else
                Dim Q As New Query
                lastWord = "before WrapExecuteReader"
                reader = Q.WrapExecuteReader(recordCountCommand, 90)
                lastWord = "after WrapExecuteReader"
                ' Only the first row is reported, and an empty result plots nothing. Read still
                ' runs when cancellation is pending.
                If reader.Read And Not worker.CancellationPending Then
                    reportProgress(worker, e, "", reader("RecordTime"), reader("numNeedingParams"), "")
                End If
                lastWord = "before reader.close"
                reader.Close()
            End If
        Catch ex As Exception
            ' A permission-denied error is not passed to HandleException, and polling carries on.
            If ex.Message.IndexOf("VIEW SERVER STATE permission was denied") = -1 Then
                'if you go to singleuser mode via sp_server then online via alter database 
                'it may be a while until the database comes back online
                'by that time we should have already reconnected to a master to check 
                'the state
                'but if we see the error, lets just try again
                If ex.Message.IndexOf("is in transition. Try the statement later.") > 0 Then
                    ' This count is far past the loop's limit of 30.
                    m_exceptionCount = 9999999  'this will force a redo
                Else
                    HandleException(ex, "RealtimeNeedsParametersForInstance_BackgroundWorker:Update: " + lastWord)
                End If
                If reader IsNot Nothing Then reader.Close()
            End If
        End Try

    End Sub
End Class
