' Polls a SQL Server instance on a BackgroundWorker thread and sends the results to the UI thread
' as progress reports. DisplayServerOverview opens its own non-pooled connection and fetches the
' top wait types once. It then loops, fetching CPU by database, total file I/O by database and
' database sizes, sleeping in 250 ms slices between them until cancellation is pending. Every
' Update method uses m_sharedConnection and sends a Reset report, one report per row carrying its
' index, then a Redraw report, each wrapped in a CurrentState. Error messages that point to a lost
' connection or a missing permission cancel the worker instead of being logged.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class ServerOverviewBackground
    ''' <summary>
    ''' Pooling=false is appended to this string at each open, so closing the connection ends the
    ''' physical session rather than returning it to a pool.
    ''' </summary>
    Public m_connectString As String
    Private m_sharedConnection As SqlConnection
    ''' <summary>
    ''' Milliseconds per polling cycle, used up in 250 ms slices by DisplayServerOverview; a value
    ''' of 500 or less adds no wait beyond the two fixed 250 ms pauses.
    ''' </summary>
    Public m_refreshInterval As Integer = 50
    Public m_databaseName As String

    ''' <summary>
    ''' Payload handed to ReportProgress: type selects the Reset, row or Redraw step of a panel,
    ''' output1 carries the row's numeric value, output2 the row's zero-based index and
    ''' outputString1 its label.
    ''' </summary>
    Public Class CurrentState
        Public [type] As String
        Public output1 As Long
        Public output2 As Long
        Public outputString1 As String
    End Class

    ''' <summary>
    ''' Runs as the DoWork body and loops until cancellation is pending, whether the UI requested it
    ''' or checkException raised it after a fatal error; it closes the connection on the way out.
    ''' </summary>
    Public Sub DisplayServerOverview(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        ' Counts loop passes so the connection can be reopened periodically.
        Dim fOut As Integer
        Dim count As Double

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            ' The connection is opened only if the worker is not already cancelled; otherwise
            ' m_sharedConnection stays Nothing and the final Close fails inside its Try.
            m_sharedConnection = New SqlConnection(Me.m_connectString & ";Pooling=false;")
            m_sharedConnection.Open()
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                ' Wait statistics are fetched once per run, before the polling loop, so that panel
                ' is not refreshed by the loop.
                Me.UpdateWaits(worker, e)
            End If

            While worker.CancellationPending = False

                fOut = fOut + 1

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                ' On every 101st pass the connection is closed and reopened: fOut starts at 0,
                ' reaches 101 on the 101st pass, then is reset to 0.
                If fOut > 100 Then
                    fOut = 0
                    If Not m_sharedConnection Is Nothing Then
                        m_sharedConnection.Close()
                        m_sharedConnection = Nothing
                    End If

                    m_sharedConnection = New SqlConnection(Me.m_connectString & ";Pooling=false;")
                    m_sharedConnection.Open()
                End If

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                ' The cancellation flag is checked before and after every query and sleep, so a
                ' cancel request takes effect within about one 250 ms sleep or one query.
                Me.UpdateCpuByDatabase(worker, e)

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                System.Threading.Thread.Sleep(250)

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                Me.UpdateDatabaseIO(worker, e)

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                System.Threading.Thread.Sleep(250)

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                Me.UpdateDatabaseBySize(worker, e)

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

                ' This is the wait left after the two fixed 250 ms sleeps, counted in 250 ms
                ' slices. For an interval of 5000, 5000 / 250 = 20, minus 2 gives 18 slices, so
                ' the cycle sleeps 5000 ms in total. With the default of 50, count is -1.8 and the
                ' inner loop is skipped.
                count = m_refreshInterval / 250
                count = count - 2

                ' Sleeping in short slices lets cancellation be checked every 250 ms instead of
                ' once per interval.
                While count > 0
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit While
                    Else
                        System.Threading.Thread.Sleep(250)
                    End If
                    count = count - 1
                End While

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If

            End While

        End If

        ' Close is wrapped because the connection is Nothing if cancellation arrived before it was
        ' opened.
        Try
            m_sharedConnection.Close()
        Catch ex As Exception

        End Try

        m_sharedConnection = Nothing

    End Sub


    ''' <summary>
    ''' Reports the four wait types with the most accumulated wait time in sys.dm_os_wait_stats,
    ''' leaving out a fixed list of idle or background waits and waits with no waiting tasks.
    ''' </summary>
    Public Sub UpdateWaits(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Try
            ' The query is held in a CDATA literal so it can span many lines; x.Value yields the
            ' raw SQL text.
            Dim x As New XElement("code", New XCData("
;WITH [Waits] AS
    (SELECT
        [wait_type],
        [wait_time_ms] / 1000.0 AS [WaitSeconds],
        ([wait_time_ms] - [signal_wait_time_ms]) / 1000.0 AS [ResourceSeconds],
        [signal_wait_time_ms] / 1000.0 AS [SignalSeconds],
        [waiting_tasks_count] AS [WaitCount],
        100.0 * [wait_time_ms] / SUM ([wait_time_ms]) OVER() AS [Percentage],
        ROW_NUMBER() OVER(ORDER BY [wait_time_ms] DESC) AS [RowNum]
    FROM sys.dm_os_wait_stats
    WHERE [wait_type] NOT IN (
        N'BROKER_EVENTHANDLER',             N'BROKER_RECEIVE_WAITFOR',
        N'BROKER_TASK_STOP',                N'BROKER_TO_FLUSH',
        N'BROKER_TRANSMITTER',              N'CHECKPOINT_QUEUE',
        N'CHKPT',                           N'CLR_AUTO_EVENT',
        N'CLR_MANUAL_EVENT',                N'CLR_SEMAPHORE',
        N'DBMIRROR_DBM_EVENT',              N'DBMIRROR_EVENTS_QUEUE',
        N'DBMIRROR_WORKER_QUEUE',           N'DBMIRRORING_CMD',
        N'DIRTY_PAGE_POLL',                 N'DISPATCHER_QUEUE_SEMAPHORE',
        N'EXECSYNC',                        N'FSAGENT',
        N'FT_IFTS_SCHEDULER_IDLE_WAIT',     N'FT_IFTSHC_MUTEX',
        N'HADR_CLUSAPI_CALL',               N'HADR_FILESTREAM_IOMGR_IOCOMPLETION',
        N'HADR_LOGCAPTURE_WAIT',            N'HADR_NOTIFICATION_DEQUEUE',
        N'HADR_TIMER_TASK',                 N'HADR_WORK_QUEUE',
        N'KSOURCE_WAKEUP',                  N'LAZYWRITER_SLEEP',
        N'LOGMGR_QUEUE',                    N'ONDEMAND_TASK_QUEUE',
        N'PWAIT_ALL_COMPONENTS_INITIALIZED',
        N'QDS_PERSIST_TASK_MAIN_LOOP_SLEEP',
        N'QDS_CLEANUP_STALE_QUERIES_TASK_MAIN_LOOP_SLEEP',
        N'REQUEST_FOR_DEADLOCK_SEARCH',     N'RESOURCE_QUEUE',
        N'SERVER_IDLE_CHECK',               N'SLEEP_BPOOL_FLUSH',
        N'SLEEP_DBSTARTUP',                 N'SLEEP_DCOMSTARTUP',
        N'SLEEP_MASTERDBREADY',             N'SLEEP_MASTERMDREADY',
        N'SLEEP_MASTERUPGRADED',            N'SLEEP_MSDBSTARTUP',
        N'SLEEP_SYSTEMTASK',                N'SLEEP_TASK',
        N'SLEEP_TEMPDBSTARTUP',             N'SNI_HTTP_ACCEPT',
        N'SP_SERVER_DIAGNOSTICS_SLEEP',     N'SQLTRACE_BUFFER_FLUSH',
        N'SQLTRACE_INCREMENTAL_FLUSH_SLEEP',
        N'SQLTRACE_WAIT_ENTRIES',           N'WAIT_FOR_RESULTS',
        N'WAITFOR',                         N'WAITFOR_TASKSHUTDOWN',
        N'WAIT_XTP_HOST_WAIT',              N'WAIT_XTP_OFFLINE_CKPT_NEW_LOG',
        N'WAIT_XTP_CKPT_CLOSE',             N'XE_DISPATCHER_JOIN',
        N'XE_DISPATCHER_WAIT',              N'XE_TIMER_EVENT')
    AND [waiting_tasks_count] > 0
 )
SELECT TOP 4
    MAX ([W1].[wait_type]) AS [WaitType],
    CAST (MAX ([W1].[WaitSeconds]) AS DECIMAL (16,2)) AS [Wait_Seconds]
FROM [Waits] AS [W1]
GROUP BY [W1].[RowNum]
ORDER BY [W1].[RowNum]
OPTION (RECOMPILE); -- DatabaseHealth
"))
            Dim sql As String

            sql = x.Value

            Dim oCmd As New SqlCommand(sql, m_sharedConnection)
            If oCmd Is Nothing Then
                Return
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim oQuery As New Query
            Dim oReader As SqlDataReader

            ' When the reader is Nothing, both the Reset report and the rows are skipped, so the
            ' panel is redrawn with whatever data it already held.
            oReader = oQuery.WrapExecuteReader(oCmd, 90)
            If oReader Is Nothing Then
                GoTo EndUpdateWaits
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            reportProgress(worker, e, "ResetServerWaits", 0, 0, 0)

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim c As Integer
            c = 0
            While oReader.Read()
                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If
                ' Column 1 is the wait in seconds as DECIMAL(16,2), and passing it as a Long drops
                ' its fraction. c gives the row's position in descending wait order.
                reportProgress(worker, e, "ServerWaits", oReader(1), c, oReader(0))
                c = c + 1
            End While

            oReader.Close()

EndUpdateWaits:
            reportProgress(worker, e, "RedrawServerWaits", 0, 0, 0)

        Catch ex As Exception
            checkException(worker, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reports per-database CPU figures from the query in the tsqlCPUByDatabase resource, using the
    ''' same Reset, rows, Redraw sequence as UpdateWaits.
    ''' </summary>
    Public Sub UpdateCpuByDatabase(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Try

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim oCmd As New SqlCommand(My.Resources.tsqlCPUByDatabase, m_sharedConnection)
            If oCmd Is Nothing Then
                Return
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim oQuery As New Query
            Dim oReader As SqlDataReader

            oReader = oQuery.WrapExecuteReader(oCmd, 90)
            If oReader Is Nothing Then
                GoTo EndUpdateCpuByDatabase
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            reportProgress(worker, e, "ResetServerCpuByDatabase", 0, 0, 0)

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim c As Integer
            c = 0
            While oReader.Read()
                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                End If
                ' Unlike the other panels, column 0 is sent as the number and column 1 as the
                ' label.
                reportProgress(worker, e, "ServerCpuByDatabase", oReader(0), c, oReader(1))
                c = c + 1
            End While

            oReader.Close()

EndUpdateCpuByDatabase:
            reportProgress(worker, e, "RedrawServerCpuByDatabase", 0, 0, 0)

        Catch ex As Exception
            checkException(worker, ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Reports the five databases with the most bytes read plus written across all their files, in
    ''' megabytes.
    ''' </summary>
    Public Sub UpdateDatabaseIO(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Try

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            ' The SUM is divided by 1048576 before the CAST, so the division is done on integers
            ' and the megabyte figure is a whole number.
            Dim x As New XElement("code", New XCData("
WITH Aggregate_IO_Statistics
         AS ( SELECT DB_NAME([database_id]) AS [Database Name],
                     CAST(SUM([num_of_bytes_read] + [num_of_bytes_written]) / 1048576 AS DECIMAL(12, 2)) AS [io_in_mb]
              FROM [sys].[dm_io_virtual_file_stats]( NULL, NULL ) AS [DM_IO_STATS]
              GROUP BY [database_id] )
     SELECT TOP 5 [Database Name],
            [io_in_mb] AS [Total I/O (MB)]
     FROM [Aggregate_IO_Statistics]
     ORDER BY [io_in_mb] DESC
     OPTION( RECOMPILE );
"))
            Dim sql As String
            sql = x.Value

            Dim oCmd As New SqlCommand(sql, m_sharedConnection)
            If oCmd Is Nothing Then
                Return
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim oQuery As New Query
            Dim oReader As SqlDataReader

            oReader = oQuery.WrapExecuteReader(oCmd, 90)
            If oReader Is Nothing Then
                GoTo EndUpdateDatabaseIO
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            reportProgress(worker, e, "ResetServerDatabaseIO", 0, 0, 0)

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim c As Integer
            c = 0
            Try
                While oReader.Read()
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit While
                    End If
                    reportProgress(worker, e, "ServerDatabaseIO", oReader(1), c, oReader(0))
                    c = c + 1
                End While
            Finally
                ' The Finally closes the reader even when a report throws, before the outer Catch
                ' runs.
                oReader.Close()
            End Try

EndUpdateDatabaseIO:
            reportProgress(worker, e, "RedrawServerDatabaseIO", 0, 0, 0)

        Catch ex As Exception
            checkException(worker, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reports the five largest databases by total allocated file size in megabytes, summed over
    ''' row data, log, FILESTREAM and full-text files.
    ''' </summary>
    Public Sub UpdateDatabaseBySize(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Try

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            ' sys.master_files sizes are in 8 KB pages, so *8/1024 gives MB: 1280 pages become
            ' 10240 KB, or 10 MB. The WHERE drops databases without row-data files, and missing
            ' FILESTREAM or full-text sizes count as 0.
            Dim x As New XElement("code", New XCData("
SELECT TOP 5
    DB_NAME(db.database_id) DatabaseName,
    (CAST(mfrows.RowSize AS FLOAT)*8)/1024 RowSizeMB,
    (CAST(mflog.LogSize AS FLOAT)*8)/1024 LogSizeMB,
    ISNULL((CAST(mfstream.StreamSize AS FLOAT)*8)/1024, 0) StreamSizeMB,
    ISNULL((CAST(mftext.TextIndexSize AS FLOAT)*8)/1024, 0) TextIndexSizeMB,

	(CAST(mfrows.RowSize AS FLOAT)*8)/1024 +
    (CAST(mflog.LogSize AS FLOAT)*8)/1024 +
    ISNULL((CAST(mfstream.StreamSize AS FLOAT)*8)/1024, 0) +
    ISNULL((CAST(mftext.TextIndexSize AS FLOAT)*8)/1024, 0) as TotalSizeMB

FROM sys.databases db
    LEFT JOIN (SELECT database_id, SUM(size) RowSize FROM sys.master_files WHERE type = 0 GROUP BY database_id, type) mfrows ON mfrows.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) LogSize FROM sys.master_files WHERE type = 1 GROUP BY database_id, type) mflog ON mflog.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) StreamSize FROM sys.master_files WHERE type = 2 GROUP BY database_id, type) mfstream ON mfstream.database_id = db.database_id
    LEFT JOIN (SELECT database_id, SUM(size) TextIndexSize FROM sys.master_files WHERE type = 4 GROUP BY database_id, type) mftext ON mftext.database_id = db.database_id
WHERE ISNULL(mfrows.RowSize, 0) > 0
ORDER BY TotalSizeMB desc; -- DatabaseHealth  
"))
            Dim sql As String
            sql = x.Value

            Dim oCmd As New SqlCommand(sql, m_sharedConnection)

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim oQuery As New Query
            Dim oReader As SqlDataReader

            oReader = oQuery.WrapExecuteReader(oCmd, 90)
            If oReader Is Nothing Then
                GoTo EndUpdateDatabaseBySize
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            reportProgress(worker, e, "ResetServerDatabaseBySize", 0, 0, 0)

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim c As Integer
            c = 0
            Try
                While oReader.Read()
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit While
                    End If
                    ' Column 5 is TotalSizeMB and column 0 is the database name.
                    reportProgress(worker, e, "ServerDatabaseBySize", oReader(5), c, oReader(0))
                    c = c + 1
                End While
            Finally
                oReader.Close()
            End Try

EndUpdateDatabaseBySize:
            reportProgress(worker, e, "RedrawServerDatabaseBySize", 0, 0, 0)

        Catch ex As Exception
            checkException(worker, ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Cancels the worker for messages that start with the null-reference text, or that contain the
    ''' broken-connection, transport-error, lost-network-name or denied VIEW SERVER STATE text. Any
    ''' other message is sent to DebugMessages as an error and polling goes on.
    ''' </summary>
    Private Sub checkException(ByVal worker As BackgroundWorker, ByVal message As String)
        Dim x As String

        x = "Object reference not set to an instance of an object."

        ' The null-reference text is matched only as a prefix; the other texts may appear anywhere
        ' in the message.
        If message.Length >= Len(x) AndAlso message.Substring(0, Len(x)) = x Then
            worker.CancelAsync()
            Exit Sub
        End If

        If message.IndexOf("The connection is broken and recovery is not possible.") > -1 Then
            worker.CancelAsync()
            Exit Sub
        End If

        If message.IndexOf("A transport-level error has occurred when receiving") > -1 Then
            worker.CancelAsync()
            Exit Sub
        End If

        If message.IndexOf("The specified network name is no longer available") > -1 Then
            worker.CancelAsync()
            Exit Sub
        End If

        If message.IndexOf("View Server STATE permission was denied") > -1 Then
            worker.CancelAsync()
            Exit Sub
        End If

        DebugMessages.Send(message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
    End Sub

    ''' <summary>
    ''' Sends one CurrentState to the UI thread with a percentage of 0. Once cancellation is pending
    ''' it sets e.Cancel and sends nothing, so no report reaches the UI after a cancel request.
    ''' </summary>
    Private Sub reportProgress(ByVal worker As BackgroundWorker, _
            ByVal e As DoWorkEventArgs, _
            ByVal type As String, ByVal output1 As Long, ByVal output2 As Long, ByVal outputString1 As String)
        Dim state As New CurrentState()
        state.type = type
        state.output1 = output1
        state.output2 = output2
        state.outputString1 = outputString1

        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        worker.ReportProgress(0, state)
    End Sub


End Class
