' Polls a SQL Server instance for the number of active user requests and reports each count, with
' a minute-resolution time, through the BackgroundWorker. DoBackground connects, then repeats
' Update, a sleep and a reconnect check until cancellation or 30 counted exceptions. Update runs
' one SQL batch on the shared connection and passes the single result row on as progress.
Imports System.Xml.Linq
Imports System.ComponentModel

Public Class RealtimeActiveQueriesForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)

        If ConnectToDatabase(worker, e) Then

            Try
                ' The loop also ends when checkForNeedToReconnect returns True; that path leaves
                ' by Exit Sub before closeConnection.
                While Not worker.CancellationPending And m_exceptionCount < 30

                    Update(worker, e)

                    sleepForRefreshInterval(worker, e)

                    If checkForNeedToReconnect(worker, e) Then
                        Exit Sub
                    End If

                End While
            Catch ex As Exception
                HandleException(ex, "RealtimeActiveQueriesForInstance_BackgroundWorker:while loop")
            End Try

            closeConnection()
        End If

    End Sub
    Private Sub Update(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As DoWorkEventArgs)

        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try

            ' The batch copies each user request's cpu_time and logical_reads into @OpenQueries,
            ' then counts user sessions whose current request began at their last request start,
            ' excluding this connection's own @@SPID. COUNT(*) with no GROUP BY returns exactly
            ' one row.
            Dim codeString As XElement = <code><![CDATA[
                    DECLARE @OpenQueries TABLE (cpu_time BIGINT, logical_reads BIGINT, session_id BIGINT)
                    INSERT INTO @OpenQueries(cpu_time, logical_reads, session_id)
                    select r.cpu_time ,r.logical_reads, r.session_id
                    from sys.dm_exec_sessions as s inner join sys.dm_exec_requests as r
                    on s.session_id =r.session_id and s.last_request_start_time=r.start_time
                    where is_user_process = 1
                    and s.session_id <> @@SPID
                    --waitfor delay '00:00:01'
                    SELECT COUNT(*) as [Count Active], CONVERT(CHAR(5), GETDATE(), 108) RecordTime
                    FROM sys.dm_exec_sessions as s 
                    INNER JOIN sys.dm_exec_requests as r on s.session_id =r.session_id and s.last_request_start_time=r.start_time
                    LEFT JOIN @OpenQueries as t on t.session_id=s.session_id
                    CROSS APPLY sys.dm_exec_sql_text(r.sql_handle) h
                    CROSS APPLY (SELECT SUBSTRING((SELECT ',' + wt.resource_description
                      FROM sys.dm_os_waiting_tasks wt
                      WHERE wt.resource_description IS NOT NULL
                       AND wt.session_id = s.session_id
                       FOR XML PATH('')), 2, 10000) AS [resource]) as w
                    where is_user_process = 1
                    and s.session_id <> @@SPID
                ]]></code>

            ' RecordTime uses style 108 (hh:mi:ss) cut to CHAR(5), so 14:07:33 becomes "14:07".
            Dim command1 As String = codeString.Value

            Dim sqlCommand As New SqlClient.SqlCommand(command1, Me.m_sharedConnection)

            ' A cancel requested while the command was being built skips the query.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim tempQuery As New DatabaseHealth2.Query
            Dim wrappedDataReader As SqlClient.SqlDataReader = tempQuery.WrapExecuteReader(sqlCommand, 90)

            Try
                If wrappedDataReader.Read() And Not worker.CancellationPending Then
                    ' Because the type "UpdateActiveQueries" is not "ConnectFailed", the control's
                    ' progress handler plots RecordTime as the label and the count as the bar
                    ' height.
                    reportProgress(worker, e, "UpdateActiveQueries", CType(wrappedDataReader("RecordTime"), String), CType(wrappedDataReader("Count Active"), String), "")
                End If
            Finally


                ' Runs even if reportProgress throws, so the reader never stays open on the shared
                ' connection.
                wrappedDataReader.Close()
            End Try

        Catch ex As Exception
            HandleException(ex, "RealtimeActiveQueriesForInstance_BackgroundWorker:Update")
        End Try

    End Sub

End Class
