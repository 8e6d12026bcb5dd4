' Polls SQL Server for the count of cached plans that have been used only once, and reports each
' reading with its time to the UI through reportProgress. Connecting, sleeping between polls,
' reconnecting and exception counting all come from BackgroundWorkerBaseClass, which shares
' m_sharedConnection with Update.
Imports System.Data.SqlClient
Imports System.ComponentModel
Public Class RealtimeOnetimeUseForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass
    ''' <summary>
    ''' Returns at once if the first connect fails. Unlike the parameters worker, the interval here
    ''' is never doubled.
    ''' </summary>
    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If ConnectToDatabase(worker, e) = False Then
            Return
        End If

        Try
            ' Polling stops when cancellation is requested or when m_exceptionCount reaches 30.
            While worker.CancellationPending = False And m_exceptionCount < 30
                Update(worker, e)
                sleepForRefreshInterval(worker, e)

                ' A True result returns at once, so closeConnection below is skipped on that path.
                If checkForNeedToReconnect(worker, e) = True Then Return
            End While
        Catch ex As Exception
            HandleException(ex, "RealtimeOnetimeUseForInstance_BackgroundWorker:while loop")
        End Try
        closeConnection()
    End Sub
    Private Sub Update(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        If worker.CancellationPending = True Then
            e.Cancel = True
            Return
        End If
        ' Errors in this block are passed to HandleException.
        Try
            ' Trigger and Proc plans are excluded. Style 108 gives hh:mi:ss, and CHAR(5) keeps
            ' hh:mi, so 14:07:33 becomes "14:07".
            Dim selectString As String = <code><![CDATA[
SELECT CONVERT(CHAR(5), GETDATE(), 108) RecordTime,  
       COUNT(1) AS NumOneTimeUseQueries  
  FROM sys.dm_exec_cached_plans cp WITH ( NOLOCK )  
 WHERE cp.objtype <> 'Trigger'  
   AND cp.objtype <> 'Proc'  
   AND cp.usecounts = 1 ; -- DatabaseHealth 
]]></code>.Value
            Dim recordCountCommand As SqlClient.SqlCommand = New SqlCommand(selectString, m_sharedConnection)
            If worker.CancellationPending = True Then
                e.Cancel = True
            Else
                Dim Q As New Query
                Dim reader As SqlDataReader = Q.WrapExecuteReader(recordCountCommand, 90)
                Try
                    If reader.Read And Not worker.CancellationPending Then
                        reportProgress(worker, e, "", reader("RecordTime"), reader("NumOneTimeUseQueries"), "")
                    End If
                Finally
                    ' The reader is closed even if Read or reportProgress throws.
                    reader.Close()
                End Try
            End If
        Catch ex As Exception
            HandleException(ex, "RealtimeOnetimeUseForInstance_BackgroundWorker:Update")
        End Try

    End Sub
End Class
