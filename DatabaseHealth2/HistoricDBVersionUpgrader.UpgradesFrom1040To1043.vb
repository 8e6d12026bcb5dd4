Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Data.OleDb

Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Moves the history database from version 1043 to 1044 by redefining trackTempDBUsage, then
    ''' recording 1044. Each upgradeFrom_N method in this class records N plus one. ByRef would let
    ''' a callee replace the caller's connection variable, but these methods only pass the
    ''' connection on and never reassign it.
    ''' </summary>
    Public Sub upgradeFrom_1043(ByRef hDBConnection As SqlConnection) 'This version is included here.

        ' The version check is inside the Try as well, so an exception from getSqlServerVersion
        ' ends up in the message box instead of reaching the caller.
        Try

            ' The script's MB columns divide 8 KB page counts by 128, so 256 unallocated pages
            ' report FreeSpaceMB 2.0. alloc_GB multiplies pages by 8 and divides by 1024 twice, so
            ' 131072 pages give 1.00.
            If getSqlServerVersion(hDBConnection) > 9 Then
                ' The body below is run only when getSqlServerVersion reports above 9. The 1044
                ' version row is written either way, so on older servers this step counts as done
                ' without changing the procedure.
                Dim codeSqlServer = <code><![CDATA[
ALTER PROCEDURE trackTempDBUsage
AS
BEGIN
	; WITH overallUsageCTE AS
	(
		SELECT (SUM(unallocated_extent_page_count)*1.0/128) AS FreeSpaceMB
		,(SUM(version_store_reserved_page_count)*1.0/128)  AS VersionStoreMB
		,(SUM(internal_object_reserved_page_count)*1.0/128)  AS InternalObjectsMB
		,(SUM(user_object_reserved_page_count)*1.0/128)  AS UserObjectsMB
		FROM tempdb.sys.dm_db_file_space_usage WITH (NOLOCK)

	), taskUsageCTE AS
	(
		SELECT session_id,
			   request_id,
			   task_alloc_pages = SUM(internal_objects_alloc_page_count 
				   + user_objects_alloc_page_count),
			   task_dealloc_pages = SUM(internal_objects_dealloc_page_count 
					+ user_objects_dealloc_page_count)
		FROM sys.dm_db_task_space_usage WITH (NOLOCK)
		WHERE internal_objects_alloc_page_count > 0 or user_objects_alloc_page_count > 0 
		GROUP BY session_id,
				 request_id
	) 
	INSERT INTO tempDBUsage([session_id], [request_id], [alloc_GB], [host], [login_name], [status], [last_request_start_time], [last_request_end_time], [row_count], [transaction_isolation_level], [query_text], [query_plan],[FreeSpaceMB],[VersionStoreMB],[InternalObjectsMB],[UserObjectsMB]	)
	SELECT t1.session_id,
		   t1.request_id,
		   CAST((t1.task_alloc_pages * 8. / 1024. / 1024.) AS NUMERIC(10, 2)) as task_alloc_GB,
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
	LEFT JOIN sys.dm_exec_requests AS t2 WITH (NOLOCK) ON t1.session_id = t2.session_id AND t1.request_id = t2.request_id
	LEFT JOIN sys.dm_exec_sessions AS s1 WITH (NOLOCK) ON t1.session_id = s1.session_id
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
		FROM tempdb.sys.dm_db_file_space_usage WITH (NOLOCK)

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

	DELETE TOP (1000) FROM tempDBAllocation WHERE logTime < DATEADD(day, -30, getdate());

	IF CHARINDEX('Express Edition', @@version) = 0
	BEGIN -- if it is not express edition then purge the job history.
	    EXEC msdb.dbo.sp_purge_jobhistory     @job_name = N'DBHealthMonitor - Track TempDB Usage' ;  
	END
END
            ]]></code>

                ' Value returns the CDATA text as written, so the T-SQL keeps its quotes, brackets
                ' and comparison signs without XML escaping. The per-session insert keeps only
                ' sessions above 50 other than the caller's own. The allocation, rounded to one
                ' decimal of MB, must also exceed 50: 6406 pages round to 50.0 and are dropped,
                ' while 6407 pages round to 50.1 and are kept.
                Dim tsqlCreateSproc As String = codeSqlServer.Value

                ' query_text turns byte offsets in the Unicode batch into character positions. A
                ' start of 20 and an end of 60 give SUBSTRING from character 11 for 20 characters,
                ' and an end of -1 takes the rest of the text. After the snapshot, each clock
                ' minute of tempDBAllocation keeps only its earliest row, so rows at 10:05:10 and
                ' 10:05:40 leave only the first. The 30-day purge removes at most 1000 rows per
                ' call, so a larger backlog clears over several runs.
                createSproc(hDBConnection, tsqlCreateSproc)
            End If

            ' This is reached only if the script did not throw, so a failed step leaves the
            ' recorded version at 1043.
            insertAnotherVersion(hDBConnection, "1044")

        Catch ex As Exception
            ' The failure is reported to the user and not rethrown, so the caller continues as if
            ' the step had returned.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1044." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records 1043 after redefining trackIndexUsageOverTime. The full body is chosen or replaced
    ''' by a stub, depending on the server version.
    ''' </summary>
    Public Sub upgradeFrom_1042(ByRef hDBConnection As SqlConnection) 'This version is included here.

        ' The full body copies cumulative counters from sys.dm_db_index_usage_stats into
        ' IndexUsageOverTimeQueue and turns them into per-interval differences with LAG. Because
        ' LAG defaults to the row's own value, the first difference is 0: queue seeks of 10, 15,
        ' 15 give 0, 5, 0. An index with no history yet gets its first queue row copied. Later
        ' rows are copied only when their id is not in history yet, they are not the newest row
        ' for that index, and the four differences sum above 0.
        Try

            ' LAG needs version 11 or newer, which is why older servers get the stub below
            ' instead. Database ids 1 to 4 are the system databases and are not sampled.
            Dim codeSqlServer = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackIndexUsageOverTime]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @tsql NVARCHAR(MAX);
	
	-- requires database health monitor version 1029 or newer.

	INSERT INTO IndexUsageOverTimeQueue (timeLogged, database_id, object_id, index_id, seeks, scans, lookups, updates)
	SELECT getdate() as timeLogged 
		, database_id	
		, object_id	
		, index_id	
		, user_seeks	 + system_seeks	as seeks
		, user_scans	 + system_scans	as scans
		, user_lookups	 + system_lookups as lookups
		, user_updates	 + system_updates as updates
	FROM sys.dm_db_index_usage_stats
	WHERE database_id NOT IN (1,2,3,4); 

	SET IDENTITY_INSERT IndexUsageOverTime ON;
	;WITH diffsCTE as
	(
		SELECT id, timeLogged, database_id, object_id, index_id, 
				seeks - LAG(seeks, 1, seeks) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as seeksDiff, 
				scans - LAG(scans, 1, scans) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as scansDiff, 
				lookups - LAG(lookups, 1, lookups) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as lookupsDiff, 
				updates - LAG(updates, 1, updates) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as updatesDiff,
				row_number() OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as groupOffset
		FROM IndexUsageOverTimeQueue
	)
	INSERT INTO IndexUsageOverTime (id, timeLogged, database_id, object_id, index_id, seeks, scans, lookups, updates)
	SELECT c.id, c.timeLogged, c.database_id, c.object_id, c.index_id, c.seeksDiff, c.scansDiff, c.lookupsDiff, c.updatesDiff 
	  FROM diffsCTE c
	  LEFT JOIN IndexUsageOverTime h on c.database_id = h.database_id AND c.object_id = h.object_id AND c.index_id = h.index_id
	 WHERE h.id IS NULL
	   AND c.groupOffset = 1
	 ORDER BY c.database_id, c.object_id, c.index_id, c.timeLogged;



	;WITH diffsCTE as
	(
		SELECT id, timeLogged, database_id, object_id, index_id, 
				seeks - LAG(seeks, 1, seeks) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as seeksDiff, 
				scans - LAG(scans, 1, scans) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as scansDiff, 
				lookups - LAG(lookups, 1, lookups) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as lookupsDiff, 
				updates - LAG(updates, 1, updates) OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as updatesDiff,
				row_number() OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged) as groupOffset,
				row_number() OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged DESC) as groupOffsetDesc
		FROM IndexUsageOverTimeQueue
	)
	INSERT INTO IndexUsageOverTime (id, timeLogged, database_id, object_id, index_id, seeks, scans, lookups, updates)
	SELECT c.id, c.timeLogged, c.database_id, c.object_id, c.index_id, c.seeksDiff, c.scansDiff, c.lookupsDiff, c.updatesDiff 
	  FROM diffsCTE c
	  LEFT JOIN IndexUsageOverTime h on c.id = h.id 
	 WHERE h.id IS NULL
	   AND groupOffsetDesc > 1
	   AND c.seeksDiff + c.scansDiff + c.lookupsDiff + c.updatesDiff > 0
	 ORDER BY c.database_id, c.object_id, c.index_id, c.timeLogged;


	SET IDENTITY_INSERT IndexUsageOverTime OFF;

	;WITH diffsCTE as
	(
		SELECT id, 
			   timeLogged, 
			   database_id, 
			   object_id, 
			   index_id, 
			   row_number() OVER (PARTITION BY database_id, object_id, index_id ORDER BY timeLogged DESC) as groupOffsetDesc
		FROM IndexUsageOverTimeQueue
	)
	DELETE c 
	FROM diffsCTE c
	WHERE groupOffsetDesc > 3;

	-- rollup over time.
	-- the @randomizer variable is used to run some code one a percentage of the time.  
	--  <15 means run it 14 percent of the time, or <3 means run it 2 percent of the time. 
	-- Purely rough estimates on the randomization.
	DECLARE @randomizer INTEGER = 0;  -- Used for only run code chunk part of the time
	SELECT @randomizer = abs(checksum(newid())) % 100;
	
	IF @randomizer < 15
	BEGIN
		-- round to the hour, between an hour ago and a day ago
		--print 'Round to the hour'
		; with rounderCTE as
		(
			SELECT DATEADD(hour, DATEDIFF(hour, 0, timeLogged), 0) as TruncTime, id, timeLogged
				FROM IndexUsageOverTime
				WHERE timeLogged < dateadd(hour, -1, getdate())
				  AND timeLogged > dateadd(day, -1, getdate())
		)
		UPDATE c
		SET c.timeLogged = c.TruncTime
		FROM rounderCTE c
		WHERE c.TruncTime <> timeLogged;
	END

	IF @randomizer < 10
	BEGIN
		-- round to every other hour for older than a day, but less than 14 days old
		; with rounderCTE as
		(
			SELECT dateadd(hh, 0 - datepart(hh, timeLogged) % 2, timeLogged) as TruncTime, id, timeLogged
			  FROM IndexUsageOverTime
			 WHERE timeLogged < dateadd(day, -1, getdate())
			   AND timeLogged > dateadd(day, -7, getdate())
		)
		UPDATE c
		SET c.timeLogged = c.TruncTime
		FROM rounderCTE c
		WHERE c.TruncTime <> timeLogged;
	END
	IF @randomizer < 8
	BEGIN
		-- round to every four hours for older than a week, but less than 28 days old
		; with rounderCTE as
		(
			SELECT dateadd(hh, 0 - datepart(hh, timeLogged) % 4, timeLogged) as TruncTime, id, timeLogged
			  FROM IndexUsageOverTime
			 WHERE timeLogged < dateadd(day, -7, getdate())
			   AND timeLogged > dateadd(day, -28, getdate())
		)
		UPDATE c
		SET c.timeLogged = c.TruncTime
		FROM rounderCTE c
		WHERE c.TruncTime <> timeLogged;
	END

	IF @randomizer < 6
	BEGIN
		--PRINT 'Round to 8 hours';
		-- round to every eight hours for older than 28 days, but less than 2 months
		; with rounderCTE as
		(
			SELECT dateadd(hh, 0 - datepart(hh, timeLogged) % 8, timeLogged) as TruncTime, id, timeLogged
			  FROM IndexUsageOverTime
			 WHERE timeLogged < dateadd(day, -28, getdate())
			   AND timeLogged > dateadd(month, -2, getdate())
		)
		UPDATE c
		SET c.timeLogged = c.TruncTime
		FROM rounderCTE c
		WHERE c.TruncTime <> timeLogged;
	END
	
	
	IF @randomizer < 3
	BEGIN
		--PRINT 'Round to day';
		-- round to day when older than 2 months, and less than 3 months
		; with rounderCTE as
		(
			SELECT DATEADD(Day, DATEDIFF(Day, 0, timeLogged), 0) as TruncTime, id, timeLogged
			  FROM IndexUsageOverTime
			 WHERE timeLogged < dateadd(month, -2, getdate())
			   AND timeLogged > dateadd(month, -3, getdate())
		)
		UPDATE c
		SET c.timeLogged = c.TruncTime
		FROM rounderCTE c
		WHERE c.TruncTime <> timeLogged;
	END

	IF @randomizer < 10
	BEGIN
		-- now find intervals to rollup
		;WITH rollupCheckCTE as
		(
			SELECT row_number() OVER (PARTITION BY database_id, object_id, index_id, timeLogged ORDER BY id) as GroupOffset, 
				id, timeLogged, database_id, object_id, index_id, 
				seeks,
				scans,
				lookups,
				updates,
				COUNT(*) OVER (PARTITION BY database_id, object_id, index_id, timeLogged) as groupCount,
				SUM(seeks  )  OVER (PARTITION BY database_id, object_id, index_id, timeLogged)  as totalseeks,
				SUM(scans  )  OVER (PARTITION BY database_id, object_id, index_id, timeLogged)  as totalscans,
				SUM(lookups)  OVER (PARTITION BY database_id, object_id, index_id, timeLogged)	as totallookups,
				SUM(updates)  OVER (PARTITION BY database_id, object_id, index_id, timeLogged)	as totalupdates
				FROM IndexUsageOverTime
		)
		SELECT * 
		INTO #tempPurge
		FROM rollupCheckCTE
		WHERE groupCount > 1;

		UPDATE h
		SET h.seeks = t.totalseeks,
			h.scans = t.totalscans,
			h.lookups = t.totallookups,
			h.updates = t.totalupdates
		FROM IndexUsageOverTime h 
		INNER JOIN #tempPurge t on t.id = h.id;

		DELETE h
 		FROM IndexUsageOverTime h 
		INNER JOIN #tempPurge t on t.id = h.id
		WHERE t.GroupOffset > 1;

		DROP TABLE #tempPurge;
	END
	
	-- save off the index names for faster lookup later
	IF @randomizer < 10
	BEGIN
		INSERT INTO IndexUsageDatabaseTableIndexNameLookup (database_id, [object_id], index_id)
		SELECT DISTINCT ot.database_id, ot.[object_id], ot.index_id
		FROM IndexUsageOverTime ot
		LEFT JOIN IndexUsageDatabaseTableIndexNameLookup l on ot.database_id = l.database_id and ot.[object_id] = l.[object_id] AND ot.index_id = l.index_id
		WHERE l.id is null;
	
		DECLARE @dbid INTEGER = NULl;
		SELECT TOP 1 @dbid = database_id FROM IndexUsageDatabaseTableIndexNameLookup 
		WHERE DatabaseName IS NULL
		ORDER BY NEWID();
	
		IF @dbid IS NOT NULL
		BEGIN
			DECLARE @command NVARCHAR(4000); 
			SELECT @command = 'USE [' + DB_NAME(@dbid) + '] ;
			UPDATE t SET t.DatabaseName = ''' + DB_NAME(@dbid) + ''', t.TableName = o.name, t.SchemaName = s.name, t.IndexName = i.name, 
				t.IndexType = CASE WHEN i.is_unique_constraint > 0 THEN ''UNIQUE '' 
				WHEN i.is_primary_key > 0 THEN ''PRIMARY KEY ''
				ELSE '''' END + i.TYPE_DESC
			FROM [DBHealthHistory].[dbo].[IndexUsageDatabaseTableIndexNameLookup] t
			LEFT JOIN sys.objects o on t.object_id = o.object_id
			LEFT JOIN sys.schemas s on o.schema_id = s.schema_id
			LEFT JOIN sys.indexes i on i.object_id = t.object_id AND i.index_id = t.index_id
			WHERE database_id = DB_ID();' ;

			EXEC sp_executesql @command ;
		END
	END
	
	DELETE TOP (1000) 
	FROM IndexUsageOverTime 
	WHERE timeLogged < DATEADD(day, -14, getdate());

	IF CHARINDEX('Express Edition', @@version) = 0
	BEGIN -- if it is not express edition then purge the job history.
	    EXEC msdb.dbo.sp_purge_jobhistory     @job_name = N'DBHealthMonitor - Track Index Usage' ;  
	END
END
]]></code>

            ' IDENTITY_INSERT lets history rows reuse the queue ids, which is what the join on id
            ' relies on to skip rows already copied. The queue then keeps only the three newest
            ' rows per index. abs(checksum(newid())) % 100 yields 0 to 99, so each "< n" block
            ' runs on about n calls in 100. The blocks nest: a value of 2 runs every rounding
            ' step, while 12 runs only the hourly one. The modulo rounding keeps the minutes: a
            ' 13:37 row two days old moves to 12:37.
            Dim tsqlCreateSproc As String = codeSqlServer.Value

            ' Servers reporting a version below 11 get a body that only prints a message, so the
            ' procedure still exists and can be called there.
            If getSqlServerVersion(hDBConnection) < 11 Then

                ' The stub keeps the same procedure name and takes no parameters, so calls to it
                ' still succeed on these servers and only print a message.
                Dim codeSqlServer2008 = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackIndexUsageOverTime]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005, 2008, or 2008R2';
END
]]></code>
                ' This is the only place the script text is replaced. On servers reporting 11 or
                ' above, the text from the full literal is sent unchanged.
                tsqlCreateSproc = codeSqlServer2008.Value
            End If

            ' In the full body, the rollup adds up the counters of rows that share an index and a
            ' rounded timeLogged, writes the totals into each of them, then deletes all but the
            ' lowest id. Two 12:00 rows with seeks 3 and 4 leave one row with 7. The name lookup
            ' adds any missing keys, then fills names for one randomly picked database per run
            ' through dynamic SQL. History older than 14 days is deleted at most 1000 rows per
            ' call.
            upgradeSproc(hDBConnection, tsqlCreateSproc)
            ' The version row is written only after upgradeSproc returns without an exception.
            insertAnotherVersion(hDBConnection, "1043")

        Catch ex As Exception
            ' Errors are shown and swallowed, so a failure here does not stop the caller from
            ' going on to later steps.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1043." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records 1042 after removing the SQL Agent job named DBHealthMonitor - Track blocking
    ''' queries, on servers reporting above 9.
    ''' </summary>
    Public Sub upgradeFrom_1041(ByRef hDBConnection As SqlConnection) 'This version is included here.

        Try

            ' msdb.dbo.sysjobs is matched on the exact job name, so a job with any other name is
            ' left in place.
            If getSqlServerVersion(hDBConnection) > 9 Then

                ' The job is deleted only if it exists, so running this script twice does not
                ' fail. @delete_unused_schedule=1 also removes the job's schedule when no other
                ' job uses it.
                Dim codeSqlServer = <code><![CDATA[
IF EXISTS (SELECT 1 FROM msdb.dbo.sysjobs WHERE name = N'DBHealthMonitor - Track blocking queries')
BEGIN
	EXEC msdb.dbo.sp_delete_job @job_name=N'DBHealthMonitor - Track blocking queries', @delete_unused_schedule=1;
END
				 ]]></code>
                Dim tsqlCreateSproc As String = codeSqlServer.Value

                ' This executes the job-removal script, not a procedure definition.
                createSproc(hDBConnection, tsqlCreateSproc)
            End If


            ' Version 1042 is recorded even when the server reports 9 or lower and the job was not
            ' checked.
            insertAnotherVersion(hDBConnection, "1042")

        Catch ex As Exception
            ' The message names 1042, the version this step would have recorded, not the version
            ' the database is left at.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1042." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records 1041 after redefining trackTempDBUsage. If the 1043 step also runs later, its ALTER
    ''' replaces this body with the batched-purge version.
    ''' </summary>
    Public Sub upgradeFrom_1040(ByRef hDBConnection As SqlConnection) 'This version is included here.

        Try

            ' ALTER PROCEDURE needs trackTempDBUsage to exist already. If it does not, the
            ' statement errors on servers reporting above 9, and the error reaches the message box
            ' below.
            If getSqlServerVersion(hDBConnection) > 9 Then
                ' The 30-day purge here deletes every qualifying row in one statement. The rest of
                ' the body matches the 1043 step: minute dedupe, the 50 MB threshold, and the
                ' purge skipped on Express Edition.
                Dim codeSqlServer = <code><![CDATA[
ALTER PROCEDURE trackTempDBUsage
AS
BEGIN
	; WITH overallUsageCTE AS
	(
		SELECT (SUM(unallocated_extent_page_count)*1.0/128) AS FreeSpaceMB
		,(SUM(version_store_reserved_page_count)*1.0/128)  AS VersionStoreMB
		,(SUM(internal_object_reserved_page_count)*1.0/128)  AS InternalObjectsMB
		,(SUM(user_object_reserved_page_count)*1.0/128)  AS UserObjectsMB
		FROM tempdb.sys.dm_db_file_space_usage WITH (NOLOCK)

	), taskUsageCTE AS
	(
		SELECT session_id,
			   request_id,
			   task_alloc_pages = SUM(internal_objects_alloc_page_count 
				   + user_objects_alloc_page_count),
			   task_dealloc_pages = SUM(internal_objects_dealloc_page_count 
					+ user_objects_dealloc_page_count)
		FROM sys.dm_db_task_space_usage WITH (NOLOCK)
		WHERE internal_objects_alloc_page_count > 0 or user_objects_alloc_page_count > 0 
		GROUP BY session_id,
				 request_id
	) 
	INSERT INTO tempDBUsage([session_id], [request_id], [alloc_GB], [host], [login_name], [status], [last_request_start_time], [last_request_end_time], [row_count], [transaction_isolation_level], [query_text], [query_plan],[FreeSpaceMB],[VersionStoreMB],[InternalObjectsMB],[UserObjectsMB]	)
	SELECT t1.session_id,
		   t1.request_id,
		   CAST((t1.task_alloc_pages * 8. / 1024. / 1024.) AS NUMERIC(10, 2)) as task_alloc_GB,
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
	LEFT JOIN sys.dm_exec_requests AS t2 WITH (NOLOCK) ON t1.session_id = t2.session_id AND t1.request_id = t2.request_id
	LEFT JOIN sys.dm_exec_sessions AS s1 WITH (NOLOCK) ON t1.session_id = s1.session_id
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
		FROM tempdb.sys.dm_db_file_space_usage WITH (NOLOCK)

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

	DELETE FROM tempDBAllocation WHERE logTime < DATEADD(day, -30, getdate());
	IF CHARINDEX('Express Edition', @@version) = 0
	BEGIN -- if it is not express edition then purge the job history.
	    EXEC msdb.dbo.sp_purge_jobhistory     @job_name = N'DBHealthMonitor - Track TempDB Usage' ;  
	END
END
            ]]></code>

                Dim tsqlCreateSproc As String = codeSqlServer.Value

                ' This step sends its ALTER through createSproc, while the 1042 step uses
                ' upgradeSproc. Both receive the full script text as a single string.
                createSproc(hDBConnection, tsqlCreateSproc)
            End If

            ' This is skipped if the ALTER throws, so the database stays at version 1040.
            insertAnotherVersion(hDBConnection, "1041")

        Catch ex As Exception
            ' The error is not rethrown, so this method does not stop a caller from running
            ' further steps afterwards. This call does not write 1041.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1041." & vbNewLine & ex.Message)
        End Try

    End Sub

End Class
