Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Changes the QuickscanDiskSpaceCheck body. This uses ALTER, so it depends on upgradeFrom_1050
    ''' having already created the stub procedure; run out of order on a fresh database, it fails.
    ''' </summary>
    Public Sub upgradeFrom_1051(ByRef hDBConnection As SqlClient.SqlConnection)
        ' Each upgradeFrom_N step records version N+1 when it succeeds, so this step, named for
        ' 1051, writes 1052.
        Try
            ' The T-SQL is the CDATA section of an XML literal, read through .Value, so quotes,
            ' percent signs and line breaks reach the server exactly as written; the text must not
            ' contain the sequence that closes a CDATA section.
            Dim sqlScript As String
            ' The procedure takes free space from xp_fixeddrives, but only when the caller may
            ' execute it. Total size comes from sys.dm_os_volume_stats, which only covers volumes
            ' holding database files. Other drives fall back to Scripting.FileSystemObject inside
            ' a TRY/CATCH that swallows errors. A drive still without a size gets 0 and 'Unable to
            ' determine drive size.' Example: 5120 MB free of 102400 MB gives 5.0%, a warning,
            ' shown as 5.0 GB of 100.0 GB.
            sqlScript = <code><![CDATA[
ALTER PROCEDURE QuickscanDiskSpaceCheck
(
	@percentFreeFilter DECIMAL(10,2) = NULL,
	@tempTableNameToFill VARCHAR(1000) = NULL
)
AS
-- 3/2/2024 : JDoe Created procedure to reduce duplicate code.
-- Testing code
--EXEC QuickscanDiskSpaceCheck;
--EXEC QuickscanDiskSpaceCheck @percentFreeFilter = 11;
-- to get results into a table
--CREATE TABLE #diskSpace
--(
--	[Drive] CHAR(1), 
--	[FreeSpaceMB] BIGINT,
--	[TotalSizeMB] BIGINT,
--	[SpaceFree%] decimal(10,1),
--	[Warning] VARCHAR(MAX)
--);
--EXEC QuickscanDiskSpaceCheck @percentFreeFilter = 60, @tempTableNameToFill = '#diskSpace';

--SELECT * FROM #diskSpace;
--DROP TABLE #diskSpace
BEGIN
	CREATE TABLE #FreeSpace
	(
		Drive CHAR(1), 
		FreeSpaceMB BIGINT
	);

	IF( HAS_PERMS_BY_NAME ('xp_fixeddrives', 'OBJECT', 'execute') = 1)
	BEGIN
		INSERT INTO #FreeSpace EXEC xp_fixeddrives;
	END


	ALTER TABLE #FreeSpace ADD TotalSizeMB BIGINT;
	ALTER TABLE #FreeSpace ADD [SpaceFree%] decimal(10,1);
	ALTER TABLE #FreeSpace ADD [Warning] VARCHAR(MAX);

	IF OBJECT_ID('sys.dm_os_volume_stats') IS NOT NULL
	BEGIN
	
		;WITH SizeInMBCTE as
		(
			SELECT volume_mount_point, 
			  total_bytes/1048576 as Size_in_MB, 
			  available_bytes/1048576 as Free_in_MB,
			  (select ((available_bytes/1048576* 1.0)/(total_bytes/1048576* 1.0) *100)) as FreePercentage
			FROM sys.master_files AS f 
			CROSS APPLY sys.dm_os_volume_stats(f.database_id, f.file_id)
			GROUP BY volume_mount_point, total_bytes/1048576, 
			  available_bytes/1048576
		)
		UPDATE f
		SET f.TotalSizeMB = s.Size_in_MB
		FROM #FreeSpace f
		INNER JOIN SizeInMBCTE s ON s.volume_mount_point = f.Drive + ':\';
	END



	BEGIN TRY
		DECLARE @hr int;
		DECLARE @fso int;
		DECLARE @drive char(1);
		DECLARE @odrive int;
		DECLARE @TotalSize varchar(20);
		DECLARE @MB bigint; 
	    SET @MB = 1048576

		EXEC @hr = sp_OACreate 'Scripting.FileSystemObject',@fso OUT
		IF @hr <> 0 EXEC sp_OAGetErrorInfo @fso

		DECLARE dcur CURSOR LOCAL FAST_FORWARD
		FOR SELECT Drive from #FreeSpace
		WHERE TotalSizeMB IS NULL;

		OPEN dcur;
		FETCH NEXT FROM dcur INTO @drive;
		WHILE @@FETCH_STATUS=0
		BEGIN
			EXEC @hr = sp_OAMethod @fso,'GetDrive', @odrive OUT, @drive;
			IF @hr <> 0 EXEC sp_OAGetErrorInfo @fso;

			EXEC @hr = sp_OAGetProperty @odrive,'TotalSize', @TotalSize OUT;
			IF @hr <> 0 EXEC sp_OAGetErrorInfo @odrive;

			UPDATE #FreeSpace
			SET TotalSizeMB = @TotalSize / @MB
			WHERE Drive = @drive;

			FETCH NEXT FROM dcur INTO @drive;
		END
		CLOSE dcur;
		DEALLOCATE dcur;
		EXEC @hr=sp_OADestroy @fso
		IF @hr <> 0 EXEC sp_OAGetErrorInfo @fso
	END TRY
	BEGIN CATCH
	END CATCH

	UPDATE #FreeSpace SET TotalSizeMB = 0, [SpaceFree%] = 0 WHERE TotalSizeMB is NULL;
	UPDATE #FreeSpace SET [SpaceFree%] = cast(FreeSpaceMB * 100.0 / TotalSizeMB as decimal(10,1)) WHERE [SpaceFree%] is NULL;

	UPDATE #FreeSpace SET [Warning] = CASE 
										WHEN [SpaceFree%] < 10 and TotalSizeMB > 0 THEN 'Warning, less than 10% free space.'
										WHEN TotalSizeMB = 0 THEN 'Unable to determine drive size.'
										ELSE ''
									END  --COLLATE SQL_Latin1_General_CP1_CI_AS

	SELECT Drive, 
			cast(cast(FreeSpaceMB as decimal(20,2)) / 1024 as decimal(20,1)) as FreeSpaceGB, 
			cast(cast(TotalSizeMB as decimal(20,2)) / 1024 as decimal(20,1))as TotalSizeGB, 
			[SpaceFree%],
			[Warning]
		INTO #tempResults
		FROM #FreeSpace
		WHERE [SpaceFree%] <= ISNULL(@percentFreeFilter, [SpaceFree%]);
	
	IF @tempTableNameToFill IS NULL
	BEGIN
		SELECT * FROM #tempResults;
	END
	ELSE
	BEGIN
		DECLARE @tsql NVARCHAR(MAX);
	    SET @tsql = 'INSERT INTO ' + @tempTableNameToFill + ' SELECT * FROM #tempResults';
		EXEC sp_executesql @tsql;
	END

	DROP TABLE #FreeSpace ;
END
]]></code>.Value
            ' @tempTableNameToFill is concatenated into dynamic SQL and fed by SELECT *. A
            ' caller's table must have five columns in this order: Drive, FreeSpaceGB,
            ' TotalSizeGB, SpaceFree%, Warning. A NULL @percentFreeFilter returns every drive.
            createSproc(hDBConnection, sqlScript)
            ' The version is recorded only after the script succeeds. On failure the exception is
            ' caught here, a message is shown, and 1052 is not recorded.
            insertAnotherVersion(hDBConnection, "1052")

        Catch ex As Exception
            ' This message is the only sign of failure: the method then returns normally, so its
            ' caller carries on, and ex.Message carries the server's error text.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1052." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Version 1050 to 1051. Creating the procedure in one step and defining it in the next lets
    ''' upgradeFrom_1051 send the full body with ALTER in every case, whether the database never had
    ''' the procedure or already has an older one.
    ''' </summary>
    Public Sub upgradeFrom_1050(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            Dim sqlScript As String
            ' Creates an empty placeholder only when the procedure is missing, so the next step's
            ' ALTER has something to change. An existing procedure is left untouched, so rerunning
            ' is harmless.
            sqlScript = <code><![CDATA[
IF OBJECT_ID('QuickscanDiskSpaceCheck') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [QuickscanDiskSpaceCheck] as BEGIN SET NOCOUNT ON; END';
END
]]></code>.Value
            createSproc(hDBConnection, sqlScript)

            ' 1051 is recorded even when the procedure already existed, because the IF then skips
            ' the CREATE and the batch completes without error.
            insertAnotherVersion(hDBConnection, "1051")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1051." + vbNewLine + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Version 1049 to 1050. Each run of the new procedure appends a snapshot to the queue, copies
    ''' differences into IndexUsageOverTime with IDENTITY_INSERT on so history rows keep their queue
    ''' ids, then trims the queue. Keeping those ids is what lets the second insert join on id and
    ''' skip rows copied by an earlier run. After that, one random draw from 0 to 99 decides which
    ''' upkeep blocks run, and a delete of up to 1000 history rows older than 28 days runs every
    ''' time.
    ''' </summary>
    Public Sub upgradeFrom_1049(ByRef hDBConnection As SqlClient.SqlConnection)
        ' The blocks are gated at 15, 10, 8, 6 and 3 on the same draw, so a lower draw runs more
        ' of them. A draw of 12 runs only the hourly rounding, a draw of 5 runs all five rounding
        ' passes plus the merge and the name lookup, and a draw of 40 runs none. The name lookup
        ' adds missing index keys, then picks one random online database still lacking names and
        ' reads the names from that database's catalog views after a USE, so names fill in one
        ' database per run.
        Try
            ' Each rounding pass moves timeLogged back by the hour modulo its step: at 15:00 the
            ' two-hour pass gives 14:00, the four-hour pass 12:00 and the eight-hour pass 08:00.
            ' Rows that then share database, object, index and time are merged: the row with the
            ' lowest id takes the group sums and the rest are deleted. Example: ids 7 and 9 at
            ' 14:00 with seeks 3 and 5 leave id 7 with 8 seeks. When @@version does not contain
            ' 'Express Edition', the tracking job's history is purged.
            Dim sqlScript As String

            ' The queue holds raw cumulative counters from sys.dm_db_index_usage_stats, skipping
            ' database ids 1 to 4. LAG with itself as the default makes the first row of each
            ' index a zero diff. That row is copied only when the index has no history yet. Later
            ' rows are copied only when their summed diffs are positive, and never the newest row
            ' per index. The queue then keeps three rows per index so the next run still has a
            ' previous value to subtract.
            sqlScript = <code><![CDATA[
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
	

		DECLARE @dbid INTEGER = NULL;
		SELECT TOP 1 @dbid = l.database_id 
		  FROM IndexUsageDatabaseTableIndexNameLookup l
		  LEFT JOIN sys.databases d on d.database_id = l.database_id
		 WHERE l.DatabaseName IS NULL
		   AND d.state_desc = 'ONLINE'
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
			LEFT JOIN sys.indexes i on i.index_id = t.index_id AND i.object_id = t.object_id
			WHERE database_id = DB_ID();' ;

			EXEC sp_executesql @command ;
		END
	END
	
	DELETE TOP (1000) 
	FROM IndexUsageOverTime 
	WHERE timeLogged < DATEADD(day, -28, getdate());

	IF CHARINDEX('Express Edition', @@version) = 0
	BEGIN -- if it is not express edition then purge the job history.
	    EXEC msdb.dbo.sp_purge_jobhistory     @job_name = N'DBHealthMonitor - Track Index Usage' ;  
	END
END
]]></code>.Value
            ' Major version 11 is SQL Server 2012, the first with LAG. Older servers get a stub
            ' procedure instead, and the version is still recorded as 1050.
            If getSqlServerVersion(hDBConnection) < 11 Then
                ' The stub replaces the whole script before anything is sent, so an older server
                ' gets only this ALTER. Its body just prints a notice, so scheduled calls to the
                ' procedure still succeed without tracking anything.
                sqlScript = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackIndexUsageOverTime]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005, 2008, or 2008R2';
END
]]></code>.Value
            End If
            ' Both branches are ALTER statements, so trackIndexUsageOverTime must already exist
            ' when this runs; if it does not, the call throws and 1050 is not recorded.
            upgradeSproc(hDBConnection, sqlScript)

            insertAnotherVersion(hDBConnection, "1050")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1050." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Version 1048 to 1049. The SQL lives in a project resource, so what this step changes is set
    ''' by that resource's text and not by anything in this file; changing the resource changes the
    ''' step for every database still below 1049.
    ''' </summary>
    Public Sub upgradeFrom_1048(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' Runs a packaged script rather than inline SQL; the step otherwise follows the same
            ' record-on-success pattern.
            createSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupAll_2)
            insertAnotherVersion(hDBConnection, "1049")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1049." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Version 1047 to 1048, also driven by a resource, here passed to upgradeSproc. The version
    ''' row follows only if that call returns without throwing.
    ''' </summary>
    Public Sub upgradeFrom_1047(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_7)
            insertAnotherVersion(hDBConnection, "1048")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1048." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Version 1046 to 1047. After the index change, the batch removes waits whose iMonitorID no
    ''' longer matches an instanceMonitor row, then waits older than 180 days. Each delete stops at
    ''' 100000 rows and runs once, so a larger backlog is only partly removed by this step.
    ''' </summary>
    Public Sub upgradeFrom_1046(ByRef hDBConnection As SqlClient.SqlConnection)

        Dim sqlScript As String
        Try
            ' The columnstore index is dropped before the clustered index is created, since a
            ' table can have only one clustered index. The create is skipped when any clustered
            ' index already exists, so rerunning does not fail.
            sqlScript = <code><![CDATA[

IF EXISTS (SELECT * FROM sys.indexes WHERE [name] = 'waitsNormalized_ClusteredColumnStoreIndex')
BEGIN
	DROP INDEX [waitsNormalized_ClusteredColumnStoreIndex] ON [dbo].[waitsNormalized];
END
IF NOT EXISTS (SELECT * FROM sys.indexes WHERE [object_id] = object_id('waitsNormalized') AND type_desc = 'CLUSTERED')
BEGIN
	CREATE CLUSTERED INDEX clWaitsNormalicedWID ON [dbo].[waitsNormalized](wID);
END

DELETE TOP (100000) w
FROM [DBHealthHistory].[dbo].[waitsNormalized] w  with (nolock)
LEFT JOIN  [dbo].[instanceMonitor]  i on i.iMonitorID = w.iMonitorID
WHERE i.iMonitorID is null;
										 
DELETE TOP(100000) FROM [dbo].[waitsNormalized] WHERE logTime < dateadd(day, 0 - 180, getDate());
            ]]></code>.Value

            ' Despite the helper's name, this batch defines no procedure; it changes an index and
            ' deletes rows directly.
            createSproc(hDBConnection, sqlScript)

            ' 1047 is written only after the index swap and both deletes complete; a failure in
            ' any of them skips it.
            insertAnotherVersion(hDBConnection, "1047")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1047." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Version 1045 to 1046. ROW_NUMBER partitions on all four columns, and NULLs in a partition
    ''' column group together, so two rows with a NULL enabled value count as duplicates. Example:
    ''' rows with ids 4, 9 and 12 that match on all four columns get counters 1, 2 and 3, so 9 and
    ''' 12 are deleted. Because ConnectEncrypted is part of the key, a row with it set to 1 and a
    ''' row with it set to 0 never match each other.
    ''' </summary>
    Public Sub upgradeFrom_1045(ByRef hDBConnection As SqlClient.SqlConnection)

        Dim sqlScript As String
        Try
            ' The duplicate removal must run first. For each set matching on InstanceName,
            ' ConnectString, enabled and ConnectEncrypted it keeps the lowest iMonitorID. Waits
            ' that pointed at the deleted ids become orphans, and the next delete removes up to
            ' 10000 of them.
            sqlScript = <code><![CDATA[
;WITH DupeCleanupCTE as
(
	SELECT *,
		ROW_NUMBER() OVER(PARTITION BY [InstanceName], 
										[ConnectString], 
										[enabled], 
										[ConnectEncrypted]
								ORDER BY [iMonitorID]) as DupeCounter
	FROM [dbo].[instanceMonitor] 
)
DELETE FROM DupeCleanupCTE 
 WHERE DupeCounter > 1;

DELETE TOP (10000) w
FROM [DBHealthHistory].[dbo].[waitsNormalized] w  with (nolock)
LEFT JOIN  [dbo].[instanceMonitor]  i on i.iMonitorID = w.iMonitorID
WHERE i.iMonitorID is null;
										 
DELETE TOP(100000) FROM [dbo].[waitsNormalized] WHERE logTime < dateadd(day, 0 - 180, getDate());
            ]]></code>.Value

            ' The orphan delete is capped at 10000 rows here, a tenth of the cap the 1046 step
            ' later uses for the same delete.
            createSproc(hDBConnection, sqlScript)

            insertAnotherVersion(hDBConnection, "1046")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1046." + vbNewLine + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Version 1044 to 1045. Examples: a stored value of 365 is replaced by 180, a value of 90 is
    ''' kept, and a missing setting is inserted as 180. A row whose Value is NULL fails the
    ''' comparison and is counted as present, so it is left as it is. Deleting and then inserting
    ''' lets the too-high case and the missing case share one path.
    ''' </summary>
    Public Sub upgradeFrom_1044(ByRef hDBConnection As SqlClient.SqlConnection)

        Dim sqlScript As String
        Try
            ' HistoricRetentionDays is reset to 180 when it is missing or above 180. Values of 180
            ' or less are kept. The 180 matches the age cutoff of the waitsNormalized delete that
            ' follows.
            sqlScript = <code><![CDATA[
IF (SELECT [Value] FROM [DBHealthHistory].[dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays') > 180
  OR (SELECT COUNT(*) FROM [DBHealthHistory].[dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays') = 0
BEGIN
	DELETE FROM [DBHealthHistory].[dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays';
	INSERT INTO [DBHealthHistory].[dbo].[Settings]([Name], [Value]) VALUES ('HistoricRetentionDays', 180);
END		

DELETE TOP(100000) FROM [dbo].[waitsNormalized] WHERE logTime < dateadd(day, 0 - 180, getDate());
            ]]></code>.Value

            ' As in the other steps, this batch goes through createSproc even though it only
            ' changes a setting and deletes rows.
            createSproc(hDBConnection, sqlScript)

            ' 1045 is recorded only when both the setting change and the purge succeed.
            insertAnotherVersion(hDBConnection, "1045")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1045." + vbNewLine + ex.Message)
        End Try

    End Sub

End Class
