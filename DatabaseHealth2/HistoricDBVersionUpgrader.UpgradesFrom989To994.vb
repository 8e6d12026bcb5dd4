' Brings a DBHealthHistory database forward one schema version at a time, from 989 up to 995, as
' part of the HistoricDBVersionUpgrader class. Each upgradeFrom_N method runs its T-SQL steps over
' the shared connection through createSproc or upgradeSproc, then records version N+1 with
' insertAnotherVersion as its final step. The T-SQL is either embedded as VB XML literals or read
' from project resources. Because each method records the next version, the methods are meant to
' run in ascending order. Any exception stops the method, shows a message box and leaves the new
' version unrecorded.
Imports System.Xml
Imports System.Data.SqlClient

Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Moves the database from 994 to 995. It adds primary keys to the waits lookup tables, a
    ''' ProcName column to ErrorLog and hashed query columns, then refreshes several cleanup and
    ''' monitoring procedures.
    ''' </summary>
    Public Sub upgradeFrom_994(ByRef hDBConnection As SqlClient.SqlConnection)
        ' insertAnotherVersion is the last statement in the Try, so version 995 is written only
        ' when every earlier step returned without throwing. Steps that already ran are not undone
        ' by this method.
        Try
            ' Each change in this batch is guarded by an existence check against sys.indexes or
            ' sys.columns, so running it again on a database that already has the keys or column
            ' does nothing. The XML literal with CDATA gives the T-SQL as a plain string through
            ' .Value, so characters such as < need no escaping.
            createSproc(hDBConnection,
                        <code><![CDATA[
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsDBName')  AND name = 'PK_waitsDBName')
BEGIN
	ALTER TABLE dbo.waitsDBName ADD CONSTRAINT PK_waitsDBName PRIMARY KEY CLUSTERED 
	( dbnID	) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsHostName')  AND name = 'PK_waitsHostName')
BEGIN
	ALTER TABLE dbo.waitsHostName ADD CONSTRAINT PK_waitsHostName PRIMARY KEY CLUSTERED 
	( hnID	) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsLastWaitType')  AND name = 'PK_waitsLastWaitType')
BEGIN
	ALTER TABLE dbo.waitsLastWaitType ADD CONSTRAINT PK_waitsLastWaitType PRIMARY KEY CLUSTERED 
	( lwtID	) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsLoginName')  AND name = 'PK_waitsLoginName')
BEGIN
	ALTER TABLE dbo.waitsLoginName ADD CONSTRAINT PK_waitsLoginName PRIMARY KEY CLUSTERED 
	( wlnID ) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsProgramName')  AND name = 'PK_waitsProgramName')
BEGIN
	ALTER TABLE dbo.waitsProgramName ADD CONSTRAINT PK_waitsProgramName PRIMARY KEY CLUSTERED 
	( pnID ) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsQueries')  AND name = 'PK_waitsQueries')
BEGIN
	ALTER TABLE dbo.waitsQueries ADD CONSTRAINT PK_waitsQueries PRIMARY KEY CLUSTERED 
	( wqID ) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END

	
IF	NOT EXISTS (
	SELECT	1
	FROM	sys.columns
	WHERE	object_id = object_id ('dbo.ErrorLog')
	AND		name = 'ProcName'
)
BEGIN
	ALTER TABLE [dbo].[ErrorLog] ADD [ProcName] NVARCHAR(128) NULL;
END
]]></code>.Value)

            ' On servers whose major version is below 10 and whose build is below 5000, a severity
            ' 16 error is raised instead of adding the queryHash columns. PARSENAME counts parts
            ' from the right, so in a four-part version string part 4 is the major number and part
            ' 2 the build. queryHash hashes SUBSTRING(query, 0, 4000), and a start of 0 makes that
            ' the first 3999 characters. The columnstore drop keys on sys.indexes type 5
            ' (clustered columnstore). It follows the END, so it runs on either branch, because
            ' RAISERROR does not end the batch.
            createSproc(hDBConnection,
                        <code><![CDATA[
IF (
	(PARSENAME(CAST(SERVERPROPERTY('productversion') AS varchar(20)), 4) < 10) 
	AND
	(PARSENAME(CAST(SERVERPROPERTY('productversion') AS varchar(20)), 2) < 5000)
	)
BEGIN
	    RAISERROR ('Outdated SQL Server 2005 version. Please upgrade to the latest.', 16, 1 );  
END
ELSE
BEGIN
	IF NOT EXISTS (SELECT 1 FROM sys.columns WHERE object_id = object_id('dbo.waits') AND NAME = 'queryHash')
	BEGIN
		ALTER TABLE dbo.waits ADD queryHash AS cast(HASHBYTES('MD5', substring(query, 0, 4000)) AS VARBINARY(200)) PERSISTED;
	END

	IF NOT EXISTS (select 1 from sys.columns where object_id = object_id('dbo.waitsQueries') and name = 'queryHash')
	BEGIN
		ALTER TABLE dbo.waitsQueries ADD queryHash as cast(HASHBYTES('MD5', substring(query, 0, 4000)) AS VARBINARY(200))  PERSISTED;
		CREATE NONCLUSTERED INDEX idx_waitqueries_hash on dbo.waitsQueries(queryHash);
	END
END

IF EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('waitsnormalized')  AND type = 5)
BEGIN
	DROP INDEX [waitsNormalized_ClusteredColumnStoreIndex] ON [dbo].[waitsNormalized];
END

]]></code>.Value)

            ' These procedure scripts come from the project resources and run in this order: the
            ' cleanup procedures are upgraded before NormalizeData and CleanupAll are created.
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_6)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_4)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU_2)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupPageLifeExpectancy_2)
            createSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_1)
            createSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupAll_1)

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc1_3_dbHealthWaitsForOneInstance)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc3_9d_dbHealthHistoryMonitor)
            insertAnotherVersion(hDBConnection, "995")
        Catch ex As Exception
            ' The exception is swallowed after the message, so the method returns normally and the
            ' caller gets no exception signalling that the upgrade failed.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 995." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the database from 993 to 994 by creating the trackingOverTime table and the
    ''' trackIoOverTimeForOneInstance procedure, then refreshing one resource procedure.
    ''' </summary>
    Public Sub upgradeFrom_993(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The OBJECT_ID guard leaves an existing trackingOverTime table untouched. logTime
            ' defaults to the current time, which the procedure below depends on because its
            ' INSERT omits logTime. That procedure also thins this table on about 2% of its runs:
            ' rand()*1000 cast to int gives 0 to 999, and values below 20 trigger cleanup. Cleanup
            ' keeps only the earliest IO row per clock hour among rows older than four hours, and
            ' deletes every row older than 90 days.
            createSproc(hDBConnection,
                        <code><![CDATA[
IF OBJECT_ID(N'dbo.trackingOverTime', N'U') IS NULL
BEGIN
    CREATE TABLE [dbo].[trackingOverTime]
			(
				[id] [bigint] IDENTITY(1,1) NOT NULL,
				[logTime] [datetime] NOT NULL,
				[iMonitorID] [smallint] NOT NULL,
				[type] [varchar](10) NULL,
				[dataReport] [xml] NULL
                CONSTRAINT PK_trackingOverTime PRIMARY KEY CLUSTERED (id)
			) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];
	ALTER TABLE [dbo].[trackingOverTime] ADD  DEFAULT (getdate()) FOR [logTime];
END
]]></code>.Value)

            ' Samples only when the linked server name matches the local server name, ignoring
            ' case; otherwise it just prints a message. A per-file IO snapshot, as XML, is
            ' inserted when the monitor's newest row is older than ten minutes, older than the
            ' start of the current hour, or missing. Example: at 14:05 with a last row at 13:58,
            ' the cutoff is 13:55, so the first test fails, but 13:58 is before 14:00, so a row is
            ' written. A last row at 14:02 writes nothing. With no rows, MAX is NULL and only the
            ' IS NULL test returns 1.
            createSproc(hDBConnection,
                        <code><![CDATA[
CREATE PROCEDURE trackIoOverTimeForOneInstance
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
WITH ENCRYPTION
AS
BEGIN
	BEGIN TRY
		DECLARE @thisServerName as varchar(1024);
		SELECT @thisServerName = CONVERT(varchar(1024), SERVERPROPERTY('servername'));
		--print @thisServername;
		IF UPPER(@thisServerName) <> UPPER(@LinkedServer)
		BEGIN
			print 'remote tracking not enabled for io by hour';
		END
		ELSE
		BEGIN

			IF (SELECT CASE WHEN Max([logTime]) < DATEADD(minute, -10, getdate()) THEN 1 -- more than 10 minutes
					        WHEN Max([logTime]) < DATEADD(hour, DATEDIFF(hour, 0, getdate()), 0) THEN 1 -- just passed the hour
							WHEN MAX([logTime]) IS NULL THEN 1
							ELSE 0 END as DoIt
				FROM [DBHealthHistory].[dbo].[trackingOverTime]
				WHERE iMonitorID = @iMonitorID ) = 1
			BEGIN

				INSERT INTO [DBHealthHistory].[dbo].[trackingOverTime]
					   ([iMonitorID]
					   ,[type]
					   ,[dataReport])
				SELECT @iMonitorID, 'IO', ( SELECT * 
									FROM (
										SELECT 
										cast(DB_Name(a.database_id) as varchar) as Database_name,
										b.physical_name, 
										num_of_reads, num_of_bytes_read, io_stall_read_ms,
										num_of_writes, num_of_bytes_written, io_stall_write_ms,
										size_on_disk_bytes, type_desc
										FROM  sys.dm_io_virtual_file_stats(null, null) a 
										INNER JOIN sys.master_files b ON a.database_id = b.database_id and a.file_id = b.file_id
									) as IO
							FOR XML AUTO);
			END

			DECLARE @randNum as INTEGER;
			SET @randNum = cast(rand() * 1000 as int)

			IF @randNum < 20   -- 2 % of the time do some extra cleanup
			BEGIN	
		
				;WITH databaseIoCTE as 
				(
					SELECT t.*,	DATEADD(hour, DATEDIFF(hour, 0, logTime), 0) as logTimeTruncatedToHour
					FROM [DBHealthHistory].[dbo].[trackingOverTime] t
					WHERE [type] = 'IO'
				)
				, hourCTE as
				(
					SELECT *,
						   row_number() over (PARTITION BY logTimeTruncatedToHour ORDER BY logTime) as hourOffset
					FROM databaseIoCTE
				)
				DELETE FROM hourCTE
				 WHERE logTime < dateadd(hour, -4, getdate())
				   AND hourOffset > 1;

				-- consider extending this later
				DELETE FROM [DBHealthHistory].[dbo].[trackingOverTime]
				WHERE logTime < dateadd(day, -90, getdate());
			END
		END
	END TRY
	BEGIN CATCH
		print 'exception in logging to trackingOverTime table';
	END CATCH
END;
]]></code>.Value)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc2_6)
            insertAnotherVersion(hDBConnection, "994")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 994." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the database from 992 to 993 by re-applying a single resource script and then
    ''' recording the version.
    ''' </summary>
    Public Sub upgradeFrom_992(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoryDBConnections3)
            insertAnotherVersion(hDBConnection, "993")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 993." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the database from 991 to 992 by creating the ignoreWaitTypes table, which holds wait
    ''' type names per iMonitorID, with a nonclustered index whose key leads with iMonitorID.
    ''' </summary>
    Public Sub upgradeFrom_991(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The OBJECT_ID guard with type U makes the whole script a no-op when the table
            ' exists. The index is created only together with the table, so an existing table that
            ' lacks the index keeps lacking it.
            upgradeSproc(hDBConnection,
                        <code><![CDATA[
IF OBJECT_ID(N'dbo.ignoreWaitTypes', N'U') IS NULL
BEGIN
    CREATE TABLE [dbo].[ignoreWaitTypes](
	    [iwtID] [int] IDENTITY(1,1) NOT NULL,
	    [iMonitorID] [int] NOT NULL,
	    [IgnoreWaitType] [nvarchar](64) NOT NULL,
	    CONSTRAINT PK_ignoreWaitTypes_TransactionID PRIMARY KEY CLUSTERED (iwtID)
    );
    CREATE NONCLUSTERED INDEX [ncIgnoreWaitType] ON [dbo].[ignoreWaitTypes]
	(
		[iMonitorID] ASC,
		[IgnoreWaitType] ASC
	)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
END
]]></code>.Value)
            insertAnotherVersion(hDBConnection, "992")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 992." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the database from 990 to 991 by redefining dbHealthDiskSpaceForOneInstance with ALTER
    ''' PROCEDURE, so that procedure must already exist. Its cleanup draws a number from 0 to 999.
    ''' Below 20, it deletes up to 1000 repeated readings older than an hour, where a repeat has the
    ''' same monitor, drive and MB_Free; the earliest is kept. It also deletes up to 1000 rows older
    ''' than the Settings value HistoricRetentionDays when that value is above 0. A draw of 21 or 22
    ''' reorganizes one DiskSpace index each.
    ''' </summary>
    Public Sub upgradeFrom_990(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The server version is read as the first four characters of ProductVersion cast to
            ' float. A string starting '12.0' gives 12.0 and passes the > 11 test, while one
            ' starting '11.0' gives 11.0, and then the procedure does nothing. For a linked server
            ' other than the local one, only SET NOCOUNT runs. Locally, one row per drive is
            ' written at most once per minute. getdate() cast to smalldatetime rounds to the
            ' minute, and a sample is taken only when the stored maximum is earlier than that
            ' value or there is none.
            upgradeSproc(hDBConnection,
                        <code><![CDATA[
ALTER PROCEDURE [dbo].[dbHealthDiskSpaceForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
WITH ENCRYPTION
AS
BEGIN
	SET NOCOUNT ON;

	DECLARE @versionCheckUpdates AS FLOAT;
	SELECT @versionCheckUpdates = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS float);
	IF @versionCheckUpdates > 11 -- only run on SQL Server 2014 or newer
	BEGIN 

		DECLARE @thisServerName as varchar(1024);
		SELECT @thisServerName = CONVERT(varchar(1024), SERVERPROPERTY('servername'));
		DECLARE @maxLogTime as smalldatetime;
	
		--RAISERROR (@LinkedServer, 10,1) WITH NOWAIT;
		
		--print @thisServerName;
		IF UPPER(@thisServerName) <> UPPER(@LinkedServer)
		BEGIN
		-- run remote
			SET NOCOUNT ON;
		--	SELECT @maxLogTime = max([logTime]) 
		--	  FROM [dbo].[DiskSpace]
		--	 WHERE iMonitorID = @iMonitorID;

	
		--	 -- only record once per minute.  Even if run more often.
		--	IF (@maxLogTime < cast(getdate() as smalldatetime)) or (@maxLogTime is null)
		--	BEGIN
		--		DECLARE @FULLQUERY nvarchar(max);

		--		set @FULLQUERY = '
		--		declare @iMonitorID as integer;
		--		set @iMonitorID = ' + cast(@iMonitorID as varchar(1024)) + ';

		--		INSERT INTO [dbo].[DiskSpace]
		--				   ([logTime]
		--				   ,[iMonitorID]
		--				   ,[drive]
		--				   ,[MB_Free])
		--			 SELECT cast(getdate() as smalldatetime) as CounterTime
		--				   ,@iMonitorID
		--				   ,drive
		--				   ,[MB free]
		--		  FROM OPENQUERY(' + '[' + @LinkedServer + ']' + ', ''
		--			 SET FMTONLY OFF; 
		--			 EXEC xp_fixeddrives;
		-- '' )  as oq
		--  ';
		-------- END OF sort of a HEREDOC
		
		--	EXEC (@FULLQUERY);


   
			--END
		END
		ELSE
		BEGIN
		  -- run locally

			SELECT @maxLogTime = max([logTime]) 
			  FROM [dbo].[DiskSpace]
			 WHERE iMonitorID = @iMonitorID;
		 
			 -- only record once per minute.  Even if run more often.
			IF (@maxLogTime < cast(getdate() as smalldatetime)) or (@maxLogTime is null)
			BEGIN
				CREATE TABLE #FreeSpace
				(
					Drive CHAR(1), 
					MB_Free BIGINT
				);
				DECLARE @versionCheck AS FLOAT;
				SELECT @versionCheck=CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);
				IF @versionCheck >= 11 -- if newer than SQL Server 2008r2
				BEGIN
					INSERT INTO #FreeSpace
					SELECT DISTINCT 
						  cast(vs.volume_mount_point as char(1))as [Drive], 
						  CONVERT(BIGINT, vs.available_bytes / 1024 / 1024) AS [TD]
						  FROM sys.master_files AS f WITH (NOLOCK)
						  CROSS APPLY sys.dm_os_volume_stats(f.database_id, f.[file_id]) AS vs 
				END
				ELSE
				BEGIN
					-- for older versions of SQL SERVER
					INSERT INTO #FreeSpace EXEC xp_fixeddrives;
				END

				INSERT INTO [dbo].[DiskSpace]
						   ([logTime]
						   ,[iMonitorID]
						   ,[drive]
						   ,[MB_Free])
					 SELECT cast(getdate() as smalldatetime) as CounterTime
						   ,@iMonitorID
						   ,Drive
						   ,MB_Free
						FROM #FreeSpace;

				DROP TABLE #FreeSpace;
			END	
	
		END

		-- now do some cleanup of dupes
	
		DECLARE @randNum as INTEGER;
		SET @randNum = cast(rand() * 1000 as int)

		IF @randNum < 20   -- 2 % of the time do some extra cleanup
		BEGIN	
			-- clean up duplicates
			--print ' clean up duplicates';
			;WITH DiskSpaceCTE AS
			(
				SELECT *, row_number() OVER(partition by iMonitorID, drive, MB_Free order by logTime) as dupeCounter
				FROM [dbo].[DiskSpace]
			)
			DELETE TOP (1000)
				FROM DiskSpaceCTE
				WHERE logTime < dateadd(hour, -1, getdate())
				AND dupeCounter > 1;

			-- now for things beyond the retention period



			DECLARE @HistoricRetentionDays AS INTEGER;
			SET @HistoricRetentionDays = 0; -- 0 implies not set

			SELECT @HistoricRetentionDays = cast([Value] AS INTEGER)
  			  FROM [dbo].[Settings] 
			 WHERE [Name] = 'HistoricRetentionDays';

			IF (@HistoricRetentionDays > 0)
			BEGIN
				DELETE TOP (1000)
				  FROM [dbo].[DiskSpace]
				 WHERE [logTime] < getDate() - @HistoricRetentionDays;
			END
		END

		IF @randNum = 21  -- one out of a thousand runs, defragment the index
		BEGIN
		    --print 'ALTER INDEX [ClusteredDiskSpace] ';
			ALTER INDEX [ClusteredDiskSpace] 
			ON [dbo].[DiskSpace]
			REORGANIZE WITH ( LOB_COMPACTION = ON );
		END

		IF @randNum = 22 -- one out of a thousand runs, defragment the index
		BEGIN
		    --print 'ALTER INDEX [NonClusteredDiskSpace] ';
			ALTER INDEX [NonClusteredDiskSpace] 
			ON [dbo].[DiskSpace]
			REORGANIZE WITH ( LOB_COMPACTION = ON );
		END
	END
END -- DatabaseHealth
]]></code>.Value)

            insertAnotherVersion(hDBConnection, "991")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 991." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the database from 989 to 990. It creates blockingOverTime with a clustered index on
    ''' logTime and three nonclustered indexes when the table is absent, drops the waitsNormalized
    ''' columnstore index on newer servers, and refreshes the history cleanup procedure.
    ''' </summary>
    Public Sub upgradeFrom_989(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The indexes sit inside the same guard as the table, so a table that already exists
            ' keeps whatever indexes it has. The major version is parsed from the first four
            ' characters of ProductVersion: a string starting '13.0' gives 13 and passes the >= 13
            ' test, and one starting '9.00' gives 9 and skips the drop. The name lookup in
            ' sys.indexes skips the drop once the index is gone.
            upgradeSproc(hDBConnection,
                        <code><![CDATA[
IF OBJECT_ID(N'dbo.BlockingOverTime', N'U') IS NULL
BEGIN
		
	CREATE TABLE  blockingOverTime
	(
		[id] [BIGINT] IDENTITY NOT NULL,
		[logTime] [DATETIME] NOT NULL DEFAULT GETDATE(),
		[iMonitorID] [smallint] NOT NULL,
		[topBlock] VARCHAR(MAX) NULL, -- the query that is causing the blocking
		[blockDatabase] VARCHAR(MAX) NULL, -- what database is the blocking occurring in
		[blockCount] INTEGER NULL, -- how many other queries are being blocked
		[blockTimeSeconds] BIGINT NULL,
		[NotifyEmailSent] VARCHAR(MAX) NULL, -- who the email was sent to
		[AlertActive] INTEGER NULL,  -- alert is still going on, and has not yet cleared.  either 0 (cleared) or 1 (active)
		[blocking] XML  NULL
	);
	CREATE CLUSTERED INDEX [ClusteredBlockingOverTime] ON [dbo].[blockingOverTime]
	(
		[logTime] ASC
	)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
			
	CREATE NONCLUSTERED INDEX [NonClusteredBlockingOverTime] ON [dbo].[blockingOverTime]
	(
		[logTime] ASC,
		[iMonitorID] ASC
	)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];

	CREATE NONCLUSTERED INDEX [nc_blockingOverTime_AlertActive] ON [DBHealthHistory].[dbo].[blockingOverTime]
	(
		[AlertActive]
	) WITH (STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99);

	CREATE NONCLUSTERED INDEX [nc_blockingOverTime_id+topBlock+blockDatabase+blockCount] ON [DBHealthHistory].[dbo].[blockingOverTime]
	(
		[id]
	)
	INCLUDE ([topBlock], [blockDatabase], [blockCount]) WITH (STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99);
END

DECLARE @thisMajorVersion AS FLOAT;
SELECT @thisMajorVersion = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);

IF @thisMajorVersion >= 13
BEGIN
	IF EXISTS ( SELECT * FROM sys.indexes WHERE name='waitsNormalized_ClusteredColumnStoreIndex' AND object_id = OBJECT_ID('[dbo].[waitsNormalized]'))
    BEGIN
	    DROP INDEX [waitsNormalized_ClusteredColumnStoreIndex] ON [dbo].[waitsNormalized]
    END
END
]]></code>.Value)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_5)
            insertAnotherVersion(hDBConnection, "990")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 990." + vbCrLf + ex.Message)
        End Try
    End Sub

End Class
