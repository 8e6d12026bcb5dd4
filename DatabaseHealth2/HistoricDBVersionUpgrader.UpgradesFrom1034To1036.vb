' Upgrades the DBHealthHistory database one schema version at a time. Each method holds a T-SQL
' script in the CDATA section of an XML literal, runs it through a helper on the open connection,
' and then records the next version number. upgradeFrom_1034 adds an index and records 1035,
' upgradeFrom_1035 rewrites the tempdb tracking procedure and records 1036, and upgradeFrom_1036
' rewrites the blocking tracking procedure and records 1037, so a database moves from 1034 to 1037
' by calling them in that order. Each method catches every exception, shows it in a message box
' and skips the version insert.
Partial Public Class HistoricDBVersionUpgrader
    ''' <summary>
    ''' Rewrites trackBlockingQueries and records version 1037; on servers older than major version
    ''' 11 it installs a stub procedure in place of the full script.
    ''' </summary>
    Public Sub upgradeFrom_1036(ByRef hDBConnection As SqlClient.SqlConnection)
        ' Any exception from the version check, the procedure change or the version insert lands
        ' in the Catch, so version 1037 is recorded only after the procedure change has succeeded.
        Try
            ' The script finds head blockers: sessions that block others but are not blocked
            ' themselves. It then walks down from them for at most 10 passes, so chains deeper
            ' than 11 levels are cut off. For example, if 52 blocks 61 and 61 blocks 70, the rows
            ' get the paths 52, 52->61 and 52->61->70 at levels 0, 1 and 2. Each row's NumBlocked
            ' becomes 3, the count of rows sharing topBlock 52, including the head itself. A lone
            ' row is discarded, and CROSS APPLY drops sessions for which dm_exec_sql_text returns
            ' no row.
            Dim mySproc As XElement = <code><![CDATA[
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
--  12/13/2023 -- Added cleanup of job history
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
			-- 4/12/2022 - ASample: Fixed a crashing issue where the last_batch field was sometimes showing up as 1970 which cause a datediff overflow. Filtered on this.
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
	EXEC msdb.dbo.sp_purge_jobhistory     @job_name = N'DBHealthMonitor - Blocking Query Monitor' ;  
END
]]></code>

            ' Value returns the CDATA text unescaped. When blocking exists, the script inserts one
            ' history row and captures its id through OUTPUT. It fills the summary columns from
            ' the XML node whose spid equals topBlock, and it skips nodes whose last_batch is more
            ' than ten years old, since those would overflow datediff. Email is sent only when the
            ' new row's blockTimeSeconds exceeds its threshold and its blockCount exceeds the
            ' count threshold. It is also skipped if an active, already-notified row was logged
            ' within the last @minutesBetweenNotifications minutes. Otherwise @blockCount stays 0.
            ' The history columns use SUBSTRING from position 0, which yields 24 and 19
            ' characters.
            Dim sprocText As String = mySproc.Value
            ' Compares the server's major version to 11, the same cutoff the script itself checks
            ' through SERVERPROPERTY('ProductVersion'). For example, '15.0.2000.5' gives 15.0
            ' there.
            If Me.getSqlServerVersion(hDBConnection) < 11 Then
                ' This stub keeps a procedure of the same name in place, so anything that executes
                ' it on older servers only gets a printed message.
                Dim mySprocx As XElement = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackBlockingQueries]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005, 2008, or 2008R2';
END
]]></code>
                ' The full script is discarded here, so it never reaches older servers.
                sprocText = mySprocx.Value

            End If
            ' ALTER PROCEDURE requires the procedure to exist already; if it does not, the
            ' resulting exception skips the version insert below.
            Me.upgradeSproc(hDBConnection, sprocText)
            ' everything worked
            Me.insertAnotherVersion(hDBConnection, "1037")

        Catch ex As Exception
            ' The message names the version this step would have recorded, not the version the
            ' database is at.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1037." & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites trackTempDBUsage when the server's major version is above 9. Version 1036 is
    ''' recorded either way, so older servers pass this step without the procedure change.
    ''' </summary>
    Public Sub upgradeFrom_1035(ByRef hDBConnection As SqlClient.SqlConnection)
        ' A failure in the version check or the procedure change goes to the Catch and leaves the
        ' recorded version unchanged.
        Try
            ' update the procedure if it isn't already there.
            If Me.getSqlServerVersion(hDBConnection) > 9 Then  ' requires at least SQL 2008
                ' Each run of the procedure inserts one row per session that has allocated more
                ' than 50 MB in tempdb, excluding session ids 50 and below and its own @@SPID. The
                ' rows hold page counts converted at 8 KB per page. For example, 6528 pages is
                ' 51.0 MB and passes the filter, and 131072 pages becomes 1.00 GB in alloc_GB.
                Dim createProcedure As XElement
                ' Statement offsets are byte positions in Unicode text, hence the halving and the
                ' +1 for SUBSTRING's 1-based start; an end offset of -1 means the rest of the
                ' batch. Sessions without a current request get 'Not currently executing'. The
                ' tempDBAllocation snapshot is then reduced to the earliest row per minute: a row
                ' logged at 10:15:42 falls in the 10:15:00 bucket and is deleted if a 10:15:05 row
                ' exists. Rows older than 7 days are purged after that.
                createProcedure = <code><![CDATA[
ALTER PROCEDURE trackTempDBUsage
AS
BEGIN
	; WITH overallUsageCTE AS
	(
		SELECT (SUM(unallocated_extent_page_count)*1.0/128) AS FreeSpaceMB
		,(SUM(version_store_reserved_page_count)*1.0/128)  AS VersionStoreMB
		,(SUM(internal_object_reserved_page_count)*1.0/128)  AS InternalObjectsMB
		,(SUM(user_object_reserved_page_count)*1.0/128)  AS UserObjectsMB
		FROM tempdb.sys.dm_db_file_space_usage

	), taskUsageCTE AS
	(
		SELECT session_id,
			   request_id,
			   task_alloc_pages = SUM(internal_objects_alloc_page_count 
				   + user_objects_alloc_page_count),
			   task_dealloc_pages = SUM(internal_objects_dealloc_page_count 
					+ user_objects_dealloc_page_count)
		FROM sys.dm_db_task_space_usage
		WHERE internal_objects_alloc_page_count > 0 or user_objects_alloc_page_count > 0 
		GROUP BY session_id,
				 request_id
	) 
	INSERT INTO tempDBUsage([session_id], [request_id], [alloc_GB], [host], [login_name], [status], [last_request_start_time], [last_request_end_time], [row_count], [transaction_isolation_level], [query_text], [query_plan],[FreeSpaceMB],[VersionStoreMB],[InternalObjectsMB],[UserObjectsMB]	)
	SELECT t1.session_id,
		   t1.request_id,
		   CAST((t1.task_alloc_pages * 8. / 1024. / 1024.) AS NUMERIC(10, 2)) as task_alloc_GB,
		   --task_dealloc_GB = CAST((t1.task_dealloc_pages * 
		   --   8. / 1024. / 1024.) 
		   --  AS NUMERIC(10, 1)),
		   CASE WHEN t1.session_id <= 50 THEN
						  'SYS'
					  ELSE
						  s1.host_name
				  END as host,
		   s1.login_name,
		   s1.status,
		   s1.last_request_start_time,
		   s1.last_request_end_time,
		   s1.row_count,
		   s1.transaction_isolation_level,
		   COALESCE(
						(
					  SELECT SUBSTRING(
						text,
						t2.statement_start_offset / 2 + 1,
						(CASE
						 WHEN statement_end_offset = -1 THEN
							LEN(CONVERT(NVARCHAR(MAX), text)) * 2
						 ELSE
							statement_end_offset
						 END - t2.statement_start_offset
												) / 2
											)
							FROM sys.dm_exec_sql_text(t2.sql_handle)
						),
						'Not currently executing'
								) as query_text,
		   ( SELECT query_plan FROM sys.dm_exec_query_plan(t2.plan_handle) ) as query_plan ,
		   ou.[FreeSpaceMB],
		   ou.[VersionStoreMB],
		   ou.[InternalObjectsMB],
		   ou.[UserObjectsMB]
	FROM taskUsageCTE AS t1
	LEFT JOIN sys.dm_exec_requests AS t2 ON t1.session_id = t2.session_id AND t1.request_id = t2.request_id
	LEFT JOIN sys.dm_exec_sessions AS s1 ON t1.session_id = s1.session_id
	CROSS JOIN overallUsageCTE as ou
	WHERE t1.session_id > 50
	 -- ignore this request itself 
	AND	t1.session_id <> @@SPID
	AND CAST((t1.task_alloc_pages * 8. / 1024. ) AS NUMERIC(10, 1)) > 50; --MB


	;WITH overallUsageCTE AS
	(
		SELECT (SUM(unallocated_extent_page_count)*1.0/128) AS FreeSpaceMB
		,(SUM(version_store_reserved_page_count)*1.0/128)  AS VersionStoreMB
		,(SUM(internal_object_reserved_page_count)*1.0/128)  AS InternalObjectsMB
		,(SUM(user_object_reserved_page_count)*1.0/128)  AS UserObjectsMB
		FROM tempdb.sys.dm_db_file_space_usage

	)
	INSERT INTO tempDBAllocation (FreeSpaceMB, VersionStoreMB, InternalObjectsMB, UserObjectsMB)
	SELECT * 
	FROM overallUsageCTE;
	

	;with CheckMinuteCTE as
	(
		select *
		,ROW_NUMBER() OVER (PARTITION BY DATEADD(minute, DATEDIFF(minute, 0, logTime ), 0) ORDER BY logTime) as DupeRow
		--,ROW_NUMBER() OVER (PARTITION BY FreeSpaceMB, VersionStoreMB, InternalObjectsMB, UserObjectsMB ORDER BY logTime)
		FROM tempDBAllocation
	)
	DELETE 
	FROM CheckMinuteCTE
	WHERE DupeRow > 1;

	DELETE FROM tempDBAllocation WHERE logTime < DATEADD(day, -7, getdate());
    EXEC msdb.dbo.sp_purge_jobhistory     @job_name = N'DBHealthMonitor - Track TempDB Usage' ;  
END
            ]]></code>

                ' Value returns the script text without XML escaping, so characters such as < and
                ' > in the T-SQL arrive intact.
                Dim sprocText As String = createProcedure.Value
                ' The script uses ALTER, so the procedure must already exist for this call to
                ' succeed.
                Me.createSproc(hDBConnection, sprocText)
            End If

            ' everything worked       
            Me.insertAnotherVersion(hDBConnection, "1036")
        Catch ex As Exception
            ' The Catch swallows the exception after the message box, so the caller proceeds as if
            ' the method returned normally.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1036." & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a nonclustered index to waitsNormalized, keyed on logTime and including the other
    ''' listed columns, so lookups by logTime can be answered from the index alone. It then records
    ''' version 1035.
    ''' </summary>
    Public Sub upgradeFrom_1034(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The index name is bracketed because it contains a plus sign. The table is named with
            ' its database, so the script targets DBHealthHistory whatever database the connection
            ' is using.
            Dim createIndex As XElement
            ' FILLFACTOR 99 fills index pages to 99 percent when the index is built, leaving 1
            ' percent free on each page.
            createIndex = <code><![CDATA[
CREATE NONCLUSTERED INDEX [nc_waitsNormalized_logTime+moreCovering] 
On [DBHealthHistory].[dbo].[waitsNormalized]
(
[logTime]
)
INCLUDE ([wID], [iMonitorID], [query], [loginname], [dbname], [hostname], [programname], [the_spid], [wait_type], [last_wait_type], [waittime], [blocked], [start_time], [query_plan_hash])
With (STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99);
            ]]></code>

            ' The index script is passed to the same helper used for procedure scripts; its text
            ' is run as given.
            Dim sprocText As String = createIndex.Value
            ' If the index already exists, CREATE fails here, which skips the version insert and
            ' shows the error.
            Me.createSproc(hDBConnection, sprocText)

            ' everything worked       
            Me.insertAnotherVersion(hDBConnection, "1035")
        Catch ex As Exception
            ' Only the exception message is shown, with no stack trace, and nothing is rethrown to
            ' the caller.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1035." & vbCrLf & ex.Message)
        End Try
    End Sub
End Class
