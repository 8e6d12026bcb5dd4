' Polls the SQL Server instance for sessions caught in blocking chains and, on each poll, reports
' the time of day and how many sessions are involved. DoBackground opens the shared connection
' through the base class. It then repeats Update, a sleep for the refresh interval and a reconnect
' check. This stops when cancellation is requested, when the base-class m_exceptionCount reaches
' 30, or when the reconnect check says to stop. Update runs one query over master..sysprocesses
' and sends its single row to the UI as an "UpdateBlockingQueries" progress report.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class RealtimeBlockingQueriesForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass

    Public Sub DoBackground(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

        If Not ConnectToDatabase(worker, e) Then
            Exit Sub
        End If

        Try
            ' Update catches its own errors through HandleException, so this count, not an
            ' escaping exception, is what ends a loop that keeps failing; `And` evaluates both
            ' sides.
            While (Not (worker.CancellationPending) And m_exceptionCount < 30)
                Update(worker, e)

                sleepForRefreshInterval(worker, e)

                If checkForNeedToReconnect(worker, e) Then Exit Sub
            End While
        Catch ex As Exception
            HandleException(ex, "RealtimeBlockingQueriesForInstance_BackgroundWorker:while loop")
        End Try

        closeConnection()
    End Sub

    Private Sub Update(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        ' Cancellation is checked before any SQL runs, and setting e.Cancel marks the DoWork run
        ' as cancelled for RunWorkerCompleted.
        If (worker.CancellationPending = True) Then
            e.Cancel = True
            Return
        End If

        Try

            Dim sql2000 As New System.Xml.Linq.XElement("code")
            ' The query copies sysprocesses into a temp table. BlockingCTE picks head blockers,
            ' meaning spids that block someone but are not blocked themselves, and the recursive
            ' CTE walks down each chain. Example: 51 blocks 52 and 52 blocks 53; only 51 is a
            ' head, and recursion yields 51, then 52 (51->52), then 53 (51->52->53), so numBlocked
            ' is 3, head included. A head blocking two sessions appears twice in BlockingCTE,
            ' which COUNT(DISTINCT) absorbs. CONVERT style 108 gives hh:mi:ss and CHAR(5) keeps
            ' hh:mi.
            sql2000.Add(New XCData("
                    SELECT * INTO #runningQueries
                    FROM master..sysprocesses 


                    ;WITH BlockingCTE as
                    (
	                    SELECT q1.blocked as spid
	                    FROM #runningQueries q1 WITH (NOLOCK)
	                    WHERE q1.blocked != 0 
	                    AND q1.blocked not in (SELECT spid FROM #runningQueries q2 WITH (NOLOCK) WHERE q2.blocked != 0)
                    )

                    , recursiveBlocking AS
                    (
	                    SELECT b.spid, cast(0 as SMALLINT) as blocked, 
	                    cast(b.spid as varchar(1000)) as treePath, 0 as level,
	                    sp1.sql_handle, b.spid as topBlock
	                    FROM BlockingCTE b
	                    INNER JOIN #runningQueries sp1 WITH (NOLOCK) on sp1.spid = b.spid 

	                    UNION ALL

	                    SELECT sp.spid, rb.spid as blocked, 
	                    cast(rb.treePath + '->' + cast(sp.spid as varchar(1000)) as VARCHAR(1000)) as treePath, 
	                    level + 1 as level, sp.sql_handle, topBlock
	                    FROM #runningQueries sp WITH (NOLOCK) 
	                    INNER JOIN recursiveBlocking as rb ON rb.spid = sp.blocked
                    )


                    SELECT CONVERT(CHAR(5), GETDATE(), 108) RecordTime, COUNT(DISTINCT(rb.spid)) as numBlocked
                    FROM recursiveBlocking rb;

                    DROP TABLE #runningQueries;
                "))
            ' The CDATA node holds the multi-line SQL verbatim, and Value returns it as plain
            ' text.
            Dim useSQL As String = sql2000.Value

            Dim blockedCountCommand As New SqlCommand(useSQL, m_sharedConnection)
            If worker.CancellationPending Then
                e.Cancel = True
                Return
            End If

            Dim q As New Query
            Dim blockedCountReader As SqlDataReader = q.WrapExecuteReader(blockedCountCommand, 90)

            Try
                ' The query returns at most one row; if cancellation arrived while it ran, the row
                ' is dropped rather than reported.
                If blockedCountReader.Read() And Not (worker.CancellationPending) Then
                    reportProgress(worker, e, "UpdateBlockingQueries", CType(blockedCountReader("RecordTime"), String), CType(blockedCountReader("numBlocked"), String), "")
                End If
            Finally
                ' Closing in Finally releases the reader on the shared connection before the next
                ' poll, even if reporting throws.
                blockedCountReader.Close()
            End Try

        Catch ex As Exception
            HandleException(ex, "RealtimeBlockingQueriesForInstance_BackgroundWorker:Update")
        End Try


    End Sub
End Class
