' Four upgrade steps for the DBHealthHistory database, each moving it one schema version forward:
' a method named upgradeFrom_N installs its change and then records version N+1 through
' insertAnotherVersion. Each step holds its T-SQL in a VB XML literal whose CDATA body is read
' back as plain text through .Value. Some steps swap that text for a print-only procedure when
' getSqlServerVersion reports an older server, then pass it to upgradeSproc or createSproc. The
' steps must run in ascending order, because the 1025 step creates an empty trackBlockingQueries
' that the ALTER in the 1026 step then changes. Any exception ends the step before its version is
' recorded and is shown in a message box.
Imports System.Data.SqlClient
Imports System.Xml


Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Replaces trackBlockingQueries with the full blocking tracker and records version 1027;
    ''' servers below major version 11 get a parameterless procedure that only prints a message.
    ''' </summary>
    Sub upgradeFrom_1026(ByRef hDBConnection As SqlConnection)
        Try

            ' The procedure snapshots master..sysprocesses and takes as roots the sessions that
            ' block others while not blocked themselves. It then walks down at most 10 further
            ' levels, building treePath strings. Example: if 55 blocks 60 and 60 blocks 61, the
            ' rows are 55, 55->60 and 55->60->61, each with NumBlocked 3, because the count per
            ' topBlock includes the root row. A lone row is discarded, and the remaining rows are
            ' stored as one XML value in blockingOverTime. Email needs a block count above
            ' @blockCountNotifyThreshold, a root older than @blockTimeNotifiyThresholdSeconds, and
            ' no alert mailed within @minutesBetweenNotifications.
            Dim x = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackBlockingQueries]
(
	@imonitorID INTEGER = 0,  -- obsolete - not needed
	@purgeDays INTEGER  = 30,
	@blockCountNotifyThreshold  INTEGER = 9999999,
	@blockTimeNotifiyThresholdSeconds INTEGER = 30,
	@emailTo NVARCHAR(2000) = NULL,
	@sendProfileName NVARCHAR(1000) = NULL, --'SQL Alerts'
	@minutesBetweenNotifications INTEGER = 15
)
AS
-- The documentation
-- Requires Database Health Monitor version 991 (January 2022) or newer for the table create scripts.
--   Add this to a job to run every 30 seconds or so.
--   Requires Database Health Monitor to be installed with the DBHealthHistory in place.
--   Parameters
--		@imonitorID  -- not needed unless called from database health monitor
--		@purgeDays -- how many days of blocking history to keep.
--		@blockCountNotifyThreshold  -- the minimum number of blocks before notifying.  Typically this should be larger than 2, most likely larger than 10 depending on the system
--      @blockTimeNotifiyThresholdSeconds -- how long in seconds blocking must occur before we notify.  Used to rule out the quick its blocked and then its cleared
--		@emailTo   (Optional)  -- who to notifiy on an error.  semicolon delimited list of email addresses
--		@sendProfileName (Optional) -- only used if the @emailTo parameter is specified.
--		@minutesBetweenNotifications:  When blocking is detected it sends email every 15 minutes or as specified in the @minutesBetweenNotifications parmater. only used if the @emailTo parameter is specified.
--
--  In order to send by email, it requires email to be configured on your SQL Server.
--
--  Change History
--  2/21/2023 - Fix case sensitive issue with the id value in the #insertedIds temp table.
--  3/10/2023 - Added check for existing procedure to eliminate the need to rename the ALTER to CREATE.  
--  9/8/2023  - Added previous block history to email notification.
--  11/2/2023 -- Adding sorting to the previous block history.
BEGIN
	SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED
	SET NOCOUNT ON;
	DECLARE @subjectLine as NVARCHAR(MAX);
	DECLARE @bodyText as NVARCHAR(MAX);
    DECLARE @versionCheck AS FLOAT;


    SELECT @versionCheck = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);
    IF @versionCheck >= 11 -- SQL Server 2012 or newer
    BEGIN
		DECLARE @blockingNow as XML;
		SET @blockingNow = NULL;

        SELECT * 
          INTO #runningQueries
          FROM master..sysprocesses;

        SELECT q1.blocked as spid
		INTO #topBlocks
         FROM #runningQueries q1 WITH (NOLOCK)
            WHERE q1.blocked != 0 
            AND q1.blocked not in (SELECT spid FROM #runningQueries q2 WITH (NOLOCK) WHERE q2.blocked != 0)

			;with topBlockCount as
			(
					SELECT b.spid, cast(0 as SMALLINT) as blocked, 
							   cast(b.spid as varchar(1000)) as treePath, 0 as level,
							   sp1.sql_handle, b.spid as topBlock, sp1.dbid, rtrim(sp1.loginame) as loginame,  sp1.last_batch
						  FROM #topBlocks b
						 INNER JOIN #runningQueries sp1 WITH (NOLOCK) on sp1.spid = b.spid 
			 )
			 SELECT DISTINCT  
							tb.spid,
							tb.blocked,
							tb.treePath as blockingChain,
							tb.level,
							tb.topBlock,
							0 as NumBlocked, 
							st.text as theQuery,
							db_name(tb.dbid) as databaseName,
							getdate() as BlockTimestamp,
							tb.last_batch,
							tb.loginame,
							tb.treePath
							--tb.*
						INTO #tempAfterCTE
						FROM topBlockCount tb
						CROSS APPLY sys.dm_exec_sql_text(tb.sql_handle) AS st;

			DECLARE @loop INTEGER = 10;
			WHILE @loop > 0
			BEGIN
				SET @loop = @loop - 1;
				;with topBlockCount as
				(
							SELECT sp.spid, rb.spid as blocked, 
									cast(rb.treePath + '->' + cast(sp.spid as varchar(1000)) as VARCHAR(1000)) as treePath, 
									level + 1 as level, sp.sql_handle, topBlock, sp.dbid, rtrim(sp.loginame) as loginame, sp.last_batch
								FROM #runningQueries sp WITH (NOLOCK) 
								INNER JOIN #tempAfterCTE as rb ON rb.spid = sp.blocked
							--LEFT JOIN #topBlocks tb on tb.spid = sp.spid
								WHERE sp.spid NOT IN (SELECT spid from #tempAfterCTE)
				)
				INSERT INTO #tempAfterCTE
				SELECT DISTINCT  
								tb.spid,
								tb.blocked,
								tb.treePath as blockingChain,
								tb.level,
								tb.topBlock,
								0 as NumBlocked, 
								st.text as theQuery,
								db_name(tb.dbid) as databaseName,
								getdate() as BlockTimestamp,
								tb.last_batch,
								tb.loginame,
								tb.treePath
							FROM topBlockCount tb
							CROSS APPLY sys.dm_exec_sql_text(tb.sql_handle) AS st;
			END
   
			;WITH blockCountCTE AS
			(
				SELECT *, count(1) over(partition by topBlock) as NewBlockCount
				FROM #tempAfterCTE
			)
			UPDATE blockCountCTE 
			SET NumBlocked = NewBlockCount;


			IF (SELECT COUNT(*) FROM #tempAfterCTE) = 1
			BEGIN
				-- truncate since a block of one query means nothing
				TRUNCATE TABLE #tempAfterCTE;
			END


			select @blockingNow = cast((
			SELECT *
			FROM #tempAfterCTE
			ORDER BY NumBlocked DESC, treePath
			FOR XML PATH ('Blocking')
			) as XML) ;
            

		IF @blockingNow IS NULL
		BEGIN -- no blocking  do some clean up.
			IF EXISTS (SELECT id
							  FROM DBHealthHistory.dbo.blockingOverTime b		
							  WHERE AlertActive = 1 )
			BEGIN
				IF LEN(@emailTo) > 3 AND LEN(@sendProfileName) > 0
				BEGIN
					SET @subjectLine  = 'Blocking Cleared on ' + @@SERVERNAME;
					SET @bodyText = 'There is no current blocking on this server';

					BEGIN TRY
						EXEC msdb.dbo.sp_send_dbmail
								@profile_name = @sendProfileName,
								@recipients = @emailTo,
								@subject = @subjectLine,
								@body = @bodyText;
					END TRY
					BEGIN CATCH
						print 'sp_send_dbmail failed';
					END CATCH
				END
				UPDATE b
				   SET b.AlertActive = 0
				  FROM DBHealthHistory.dbo.blockingOverTime b		
				 WHERE b.AlertActive = 1
			END

			-- clear out some old blocking
			DELETE TOP (100) b 
			  FROM DBHealthHistory.dbo.blockingOverTime b
			  WHERE b.logTime < dateadd(day, 0 - @purgeDays, getdate());
		END
		ELSE
		BEGIN -- there is blocking
			CREATE TABLE #insertedIds
			(
				[id] BIGINT
			);

			INSERT INTO DBHealthHistory.dbo.blockingOverTime(iMonitorID, blocking)
			OUTPUT inserted.id INTO #insertedIds
			VALUES (@imonitorID, @blockingNow);
			
			-- fill in the top block column
			UPDATE b 
			   SET b.topBlock = ISNULL(n.c.value('./theQuery[1]', 'VARCHAR(MAX)'), ''),
				   b.blockCount = n.c.value('./NumBlocked[1]', 'INTEGER'),
				   b.blockDatabase = n.c.value('./databaseName[1]', 'VARCHAR(MAX)'),
				   b.blockTimeSeconds = datediff(second, n.c.value('./last_batch[1]', 'Datetime'), getdate()) 
			  FROM DBHealthHistory.dbo.blockingOverTime b		
			 CROSS APPLY b.blocking.nodes('/Blocking') n(c)  
			 WHERE n.c.value('./spid[1]', 'INTEGER') =  n.c.value('./topBlock[1]', 'INTEGER')
			   AND b.topBlock IS NULL
			-- 4/12/2022 - Fixed a crashing issue where the last_batch field was sometimes showing up as 1970 which cause a datediff overflow. Filtered on this.
			   AND n.c.value('./last_batch[1]', 'Datetime') > dateadd(year, -10, getdate());  -- used to counter a date of 1970 showing up occasionally.

			-- check to see if we need to notify on blocked queries.
			DECLARE @blockCount INTEGER;
			DECLARE @topBlockQuery VARCHAR(MAX);
			DECLARE @blockDatabase VARCHAR(MAX);
			DECLARE @blockTimeSeconds BIGINT;
			SET @blockCount = 0;

			SELECT @blockCount = b.blockCount,
				   @topBlockQuery = b.topBlock,
				   @blockDatabase = b.blockDatabase,
				   @blockTimeSeconds = b.blockTimeSeconds
			FROM DBHealthHistory.dbo.blockingOverTime b		
			INNER JOIN #insertedIds i on i.id = b.id
			WHERE b.blockTimeSeconds > @blockTimeNotifiyThresholdSeconds;

			IF @blockCount > @blockCountNotifyThreshold
			BEGIN
				-- check to see if we have sent email in the last @minutesBetweenNotifications minutes
				IF NOT EXISTS (SELECT id
							  FROM DBHealthHistory.dbo.blockingOverTime b		
							  WHERE b.NotifyEmailSent is not null 
							  AND b.AlertActive = 1
							  AND b.logTime > dateadd(minute, 0 - @minutesBetweenNotifications, getdate()) )
				BEGIN
					IF LEN(@emailTo) > 3 AND LEN(@sendProfileName) > 0
					BEGIN
						DECLARE @previousBlockHistory AS VARCHAR(MAX) = '------------------
Block history for this query.

Time                                  Database       Count       Block Time (Seconds)
';
						DECLARE @blockingUser VARCHAR(100) = '';
						SELECT @previousBlockHistory = @previousBlockHistory + 
									  SUBSTRING(ISNULL(CAST(FORMAT ([logTime], 'MM/dd/yyyy HH:mm:ss ') AS VARCHAR(MAX)), '') + '                                             ', 0, 25) +
									  SUBSTRING(ISNULL(CAST([blockDatabase] AS VARCHAR(MAX)), '') + '                                             ', 0, 20) +
									  SUBSTRING(ISNULL(CAST([blockCount] AS VARCHAR(MAX)), '') + '                                             ', 0, 20) +
									  SUBSTRING(ISNULL(CAST([blockTimeSeconds] AS VARCHAR(MAX)), '') + '                                             ', 0, 20) +
									  	+ CHAR(13) + CHAR(10),
							 @blockingUser = ISNULL(n.c.value('./loginame[1]', 'VARCHAR(MAX)'), 'unknown')
						  FROM DBHealthHistory.dbo.blockingOverTime
						CROSS APPLY blocking.nodes('/Blocking') n(c)  
			 			 WHERE topBlock = @topBlockQuery
						   AND n.c.value('./spid[1]', 'INTEGER') = n.c.value('./topBlock[1]', 'INTEGER')
						   AND ISNULL(n.c.value('./theQuery[1]', 'VARCHAR(MAX)'), '') = topBlock
						 ORDER BY [logTime] DESC;

						 print @blockingUser
						--PRINT @previousBlockHistory ;

						SET @subjectLine  = 'Blocking Detected on ' + @@SERVERNAME;
						SET @bodyText = 'There are ' + ISNULL(cast(@blockCount as varchar(100)), '') + ' blocked queries in the database ' +
										ISNULL(@blockDatabase, '') + '.' + char(13) + char(10) +
										'This query has been blocking for ' + ISNULL(cast(@blockTimeSeconds as varchar(100)), '') +  ' seconds.' + char(13) + char(10) +
										'User causing blocking: ' + @blockingUser + char(13) + char(10) +
									    'The blocking query is:' + char(13) + char(10) + ISNULL(@topBlockQuery, '') +
										@previousBlockHistory;
					
						BEGIN TRY
							EXEC msdb.dbo.sp_send_dbmail
								@profile_name = @sendProfileName,
								@recipients = @emailTo,
								@subject = @subjectLine,
								@body = @bodyText;
						END TRY
						BEGIN CATCH
							PRINT 'sp_send_dbmail failed';
						END CATCH
						UPDATE b 
						   SET b.NotifyEmailSent = @emailTo,
							   b.AlertActive = 1
						  FROM DBHealthHistory.dbo.blockingOverTime b		
						 INNER JOIN #insertedIds i on i.id = b.id;
					END
				END
			END
			DROP TABLE #topBlocks;
			DROP TABLE #insertedIds;
			DROP TABLE #tempAfterCTE			
		END
        DROP TABLE #runningQueries; -- DatabaseHealth
    END
	ELSE
	BEGIN
		SELECT 'Required SQL Server 2008 or newer';
	END
END
]]></code>
            ' Value returns the CDATA text as written. Within that text, when no blocking is found
            ' the procedure clears AlertActive and mails a cleared notice if an alert was active.
            ' It also deletes at most 100 rows older than @purgeDays per call. Mail failures are
            ' caught and only printed, so the history updates after them still run.
            Dim sql As String = x.Value

            ' The procedure also checks ProductVersion itself by casting its first four characters
            ' to a float, e.g. '15.0.2000.5' gives 15 and '9.00.5000' gives 9. This client-side
            ' check means servers below 11 are never sent the full body at all.
            If getSqlServerVersion(hDBConnection) < 11 Then
                Dim y = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackBlockingQueries]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005, 2008, or 2008R2';
END
]]></code>
                ' sql is reassigned, so exactly one of the two scripts is sent.
                sql = y.Value
            End If

            ' The ALTER requires trackBlockingQueries to exist already, which the 1025 step
            ' guarantees.
            upgradeSproc(hDBConnection, sql)

            ' Reached only when upgradeSproc returned without throwing, so a failed ALTER leaves
            ' the recorded version unchanged.
            insertAnotherVersion(hDBConnection, "1027")
        Catch ex As Exception
            ' The message names the version this step would have recorded, one above the number in
            ' the method name.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1027." + Chr(13) + Chr(10) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure trackBlockingQueries exists and records version 1026. When OBJECT_ID finds
    ''' nothing, it creates a body that only sets NOCOUNT; an existing procedure is left as it is.
    ''' </summary>
    Sub upgradeFrom_1025(ByRef hDBConnection As SqlConnection)
        Try

            ' CREATE PROCEDURE must be the first statement in its batch, so it is wrapped in
            ' sp_executesql to sit inside the IF.
            Dim x = <code><![CDATA[
IF OBJECT_ID('trackBlockingQueries') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [trackBlockingQueries] as BEGIN SET NOCOUNT ON; END';
END
]]></code>

            Dim sql As String = x.Value
            ' Re-running this step leaves an existing procedure unchanged because of the OBJECT_ID
            ' check.
            createSproc(hDBConnection, sql)

            insertAnotherVersion(hDBConnection, "1026")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1026." + Chr(13) + Chr(10) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Recreates the SQL Agent job that runs trackIndexUsageOverTime and records version 1025. The
    ''' job is only set up when getSqlServerVersion is above 9, while the version is recorded on
    ''' every server.
    ''' </summary>
    Sub upgradeFrom_1024(ByRef hDBConnection As SqlConnection)
        Try

            ' Deleting any job of the same name first lets the step be re-run without sp_add_job
            ' failing on a duplicate name. The creation calls share one transaction: each checks
            ' @@ERROR and the return code and jumps to QuitWithRollback on failure, so a
            ' half-built job is not committed. The schedule uses freq_type 4 (daily) with
            ' freq_subday_type 4 and interval 15, meaning every 15 minutes through the day, and
            ' the job is bound to the local server.
            Dim x = <code><![CDATA[
DECLARE @checkForJobId binary(16);
SELECT @checkForJobId = job_id FROM msdb.dbo.sysjobs WHERE (name = N'DBHealthMonitor - TrackIndexUsage');
IF (@checkForJobId IS NOT NULL)
BEGIN
    EXEC msdb.dbo.sp_delete_job @job_name=N'DBHealthMonitor - TrackIndexUsage', @delete_unused_schedule=1
END

BEGIN TRANSACTION
DECLARE @ReturnCode INT
SELECT @ReturnCode = 0


DECLARE @jobId BINARY(16)
EXEC @ReturnCode =  msdb.dbo.sp_add_job @job_name=N'DBHealthMonitor - TrackIndexUsage', 
		@enabled=1, 
		@notify_level_eventlog=0, 
		@notify_level_email=2, 
		@notify_level_netsend=0, 
		@notify_level_page=0, 
		@delete_level=0, 
		@description=N'No description available.', 
		@job_id = @jobId OUTPUT
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback

EXEC @ReturnCode = msdb.dbo.sp_add_jobstep @job_id=@jobId, @step_name=N'[DBHealthHistory].[dbo].[trackIndexUsageOverTime]', 
		@step_id=1, 
		@cmdexec_success_code=0, 
		@on_success_action=1, 
		@on_success_step_id=0, 
		@on_fail_action=2, 
		@on_fail_step_id=0, 
		@retry_attempts=0, 
		@retry_interval=0, 
		@os_run_priority=0, @subsystem=N'TSQL', 
		@command=N'EXEC [DBHealthHistory].[dbo].[trackIndexUsageOverTime];', 
		@database_name=N'DBHealthHistory', 
		@flags=0
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_update_job @job_id = @jobId, @start_step_id = 1
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobschedule @job_id=@jobId, @name=N'[DBHealthHistory].[dbo].[trackIndexUsageOverTime]', 
		@enabled=1, 
		@freq_type=4, 
		@freq_interval=1, 
		@freq_subday_type=4, 
		@freq_subday_interval=15, 
		@freq_relative_interval=0, 
		@freq_recurrence_factor=0, 
		@active_start_date=20231024, 
		@active_end_date=99991231, 
		@active_start_time=33, 
		@active_end_time=235959
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobserver @job_id = @jobId, @server_name = N'(local)'
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
COMMIT TRANSACTION
GOTO EndSave
QuitWithRollback:
    IF (@@TRANCOUNT > 0) ROLLBACK TRANSACTION
EndSave:
]]></code>
            Dim sql As String = x.Value

            ' The script is a batch of msdb job calls rather than a procedure definition, but it
            ' still goes through upgradeSproc like the other steps.
            If getSqlServerVersion(hDBConnection) > 9 Then
                upgradeSproc(hDBConnection, sql)
            End If

            ' Recorded even when the version check skipped the job, so servers at 9 or below still
            ' advance past this step.
            insertAnotherVersion(hDBConnection, "1025")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1025." + Chr(13) + Chr(10) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces showValuableIndexes and records version 1024; servers where getSqlServerVersion is
    ''' below 10 get a procedure that only prints a message.
    ''' </summary>
    Sub upgradeFrom_1023(ByRef hDBConnection As SqlConnection)
        Try

            ' The temp table must match the result set of showIndexUsageOverTime column for
            ' column, since INSERT ... EXEC maps by position. Counts are summed per index as
            ' BIGINT so totals over many logged rows do not overflow INTEGER. An index is kept
            ' when seeks + scans + lookups exceeds 10; updates are summed but not counted. For
            ' example, 8 seeks, 2 scans and 1 lookup (11) pass, while 5, 5 and 0 (10) do not.
            ' Clustered index types are excluded, and SqlToInvestigate builds a ready-to-run call
            ' that narrows showIndexUsageOverTime to that one index.
            Dim x = <code><![CDATA[
ALTER PROCEDURE showValuableIndexes
(
	@databaseName VARCHAR(4000) = NULL,
	@tableName VARCHAR(4000) = NULL,
	@indexName VARCHAR(4000) = NULL,
	@startDate DATETIME = NULL
)
AS
BEGIN

		CREATE TABLE #tempResults1
		(
			id BIGINT,
			timeLogged DATETIME,
			DatabaseName varchar(4000), 
			SchemaName varchar(4000), 
			TableName varchar(4000),  
			IndexName varchar(4000), 
			IndexType  varchar(4000),
			seeks INTEGER NOT NULL,
			scans INTEGER NOT NULL,
			lookups INTEGER NOT NULL,
			updates INTEGER NOT NULL
		);
	INSERT INTO #tempResults1
	EXEC [DBHealthHistory].[dbo].[showIndexUsageOverTime] @databaseName = @databaseName , @tableName = @tableName , @indexName = @indexName, @startDate = @startDate ;
	
	;WITH SumCTE as
	(
		SELECT DatabaseName, SchemaName, TableName, IndexName, IndexType, 
			  sum(cast(seeks as bigint)) as seeks, 
			  sum(cast(scans as bigint)) as scans, 
			  sum(cast(lookups as bigint)) as lookups, 
			  sum(cast(updates as bigint)) as updates 
		FROM #tempResults1
		GROUP BY DatabaseName, SchemaName, TableName, IndexName, IndexType
	)
	SELECT *,
		'EXEC [DBHealthHistory].[dbo].[showIndexUsageOverTime] @databaseName = ''' + DatabaseName +''', @tableName = ''' + TableName + ''', @indexName = ''' + IndexName + ''';' as SqlToInvestigate
	FROM SumCTE
	WHERE seeks + scans + lookups > 10
	AND IndexType  NOT IN ('CLUSTERED', 'PRIMARY KEY CLUSTERED', 'UNIQUE CLUSTERED')
	ORDER BY seeks + scans + lookups DESC;

	DROP TABLE #tempResults1;
END
]]></code>
            Dim sql As String = x.Value

            If getSqlServerVersion(hDBConnection) < 10 Then
                ' This procedure declares no parameters and replaces the whole definition, so the
                ' body above is never sent to these servers.
                Dim y = <code><![CDATA[
ALTER PROCEDURE [dbo].[showValuableIndexes]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005';
END
]]></code>
                sql = y.Value
            End If

            ' Runs whichever of the two scripts sql holds at this point.
            upgradeSproc(hDBConnection, sql)

            insertAnotherVersion(hDBConnection, "1024")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1024." + Chr(13) + Chr(10) + ex.Message)
        End Try
    End Sub
End Class
