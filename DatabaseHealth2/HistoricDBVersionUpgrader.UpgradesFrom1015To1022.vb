' Upgrades the DBHealthHistory database one version at a time from 1015 to 1023, each method
' running one embedded T-SQL script and then recording the next version number with
' insertAnotherVersion. The early steps create the IndexUsageOverTime history table, its indexes,
' the queue table, the name lookup table and empty stub procedures. The later steps ALTER those
' stubs into the collector and report procedures, so the 1019 step must have run first, because
' ALTER PROCEDURE fails on a missing procedure. getSqlServerVersion picks a placeholder body on
' older servers, and a failed step shows a message box instead of recording its version.
Imports System.Data.SqlClient
Imports DatabaseHealthComponents

Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Replaces showHighUpdateLowValueIndexes so that it reports indexes that are written but never
    ''' read. It runs showIndexUsageOverTime, sums each index's rows, keeps indexes whose seeks plus
    ''' scans plus lookups total zero and that are not clustered, and sorts them by updates
    ''' descending. For example, two rows for one index with updates 5 and 7 and no reads give a
    ''' single row with updates 12, together with an EXEC string that shows that index's history.
    ''' </summary>
    Public Sub upgradeFrom_1022(ByRef hDBConnection As SqlConnection)
        Try

            ' INSERT ... EXEC maps columns by position, so #tempResults1 must keep the same eleven
            ' columns in the same order as the final SELECT of showIndexUsageOverTime. The
            ' counters are cast to BIGINT before SUM so that totals over many INTEGER rows cannot
            ' overflow. The IndexType values excluded here match the prefixed type strings that
            ' trackIndexUsageOverTime stores in the lookup table.
            Dim fileContents As XElement = <code><![CDATA[
ALTER PROCEDURE showHighUpdateLowValueIndexes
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
		timeLogged datetime,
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
	WHERE seeks + scans + lookups = 0
	AND IndexType  NOT IN ('CLUSTERED', 'PRIMARY KEY CLUSTERED', 'UNIQUE CLUSTERED')
	ORDER BY updates DESC;

	DROP TABLE #tempResults1;
END
]]></code>

            ' Reading Value from the XML literal returns the CDATA text unchanged, so the T-SQL
            ' can contain quotes and angle brackets without escaping.
            Dim sprocCode As String = fileContents.Value

            ' The returned major version is compared with 10. Below that, the stub body replaces
            ' the full procedure, and the same upgrade call is still used.
            If getSqlServerVersion(hDBConnection) < 10 Then
                ' old style
                fileContents = <code><![CDATA[
ALTER PROCEDURE [dbo].[showHighUpdateLowValueIndexes]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005';
END
]]></code>
                sprocCode = fileContents.Value
            End If
            upgradeSproc(hDBConnection, sprocCode)

            ' This line sits inside the Try, so version 1023 is recorded only when the ALTER
            ' succeeds.
            insertAnotherVersion(hDBConnection, "1023")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1023." + vbCrLf + ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_1021(ByRef hDBConnection As SqlConnection)
        Try

            ' The names start as NULL and are copied from IndexUsageDatabaseTableIndexNameLookup.
            ' The filter ISNULL(@tableName, TableName) = TableName lets a NULL parameter match any
            ' name, but a row whose name is still NULL fails that equality, and IndexType NOT IN
            ' ('HEAP') also drops rows with a NULL type. So an index appears only after
            ' trackIndexUsageOverTime has filled in its names. NOCOUNT is turned off just before
            ' the final SELECT, so only that statement reports a row count.
            Dim fileContents As XElement = <code><![CDATA[
ALTER PROCEDURE showIndexUsageOverTime
(
	@databaseName VARCHAR(4000) = NULL,
	@tableName VARCHAR(4000) = NULL,
	@indexName VARCHAR(4000) = NULL,
	@startDate DATETIME = NULL
)
AS
BEGIN
	SET NOCOUNT ON;
	-- now to display some results
	
	SELECT h.* , d.name as DatabaseName, 
			cast(NULL as varchar(4000)) as SchemaName, 
			cast(NULL as varchar(4000)) as TableName, 
			cast(NULL as varchar(4000)) as IndexName, 
			cast(NULL as varchar(4000)) as IndexType
	INTO #tempResults
	FROM IndexUsageOverTime h
	LEFT JOIN sys.databases d on h.database_id = d.database_id
	WHERE (h.database_id = DB_ID(@databaseName) OR @databaseName IS NULL)
	AND h.timeLogged > ISNULL(@startDate , '1/1/1970');

	UPDATE h
	set h.DatabaseName = l.DatabaseName,
	    h.TableName = l.TableName,
		h.SchemaName = l.SchemaName,
		h.IndexName = l.IndexName,
		h.IndexType = l.IndexType
	  FROM #tempResults h
	  LEFT JOIN IndexUsageDatabaseTableIndexNameLookup l on h.database_id = l.database_id and h.object_id = l.object_id and h.index_id = l.index_id;
	
	SET NOCOUNT OFF;
	SELECT id, timeLogged, DatabaseName, SchemaName, TableName, IndexName, IndexType, seeks, scans, lookups, updates
	  FROM #tempResults
	 WHERE IndexType NOT IN ('HEAP')
	   AND ISNULL(@tableName, TableName) = TableName 
	   AND ISNULL(@indexName, IndexName) = IndexName
	 ORDER BY timeLogged DESC, database_id, object_id, index_id;

	DROP TABLE #tempResults;
END
]]></code>

            Dim sprocCode As String = fileContents.Value

            ' The threshold here is also major version 10, the same as for the 1022 step.
            If getSqlServerVersion(hDBConnection) < 10 Then
                ' old style
                fileContents = <code><![CDATA[
ALTER PROCEDURE [dbo].[showIndexUsageOverTime]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005';
END
]]></code>
                sprocCode = fileContents.Value
            End If
            upgradeSproc(hDBConnection, sprocCode)

            ' Version 1022 is recorded only if upgradeSproc did not throw.
            insertAnotherVersion(hDBConnection, "1022")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1022." + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces trackIndexUsageOverTime, which is the collector. Each run copies the cumulative
    ''' counters from sys.dm_db_index_usage_stats into IndexUsageOverTimeQueue, leaving out database
    ''' ids 1 to 4. It then uses LAG per index to turn these snapshots into per-interval
    ''' differences. For example, seeks snapshots of 100, 130 and 150 give differences of 0, 30 and
    ''' 20, because the first row defaults to its own value. An index with no history row gets its
    ''' earliest queue row as a zero baseline. Other rows are copied only when they are not the
    ''' newest for their index, their id is not already in the history, and their summed difference
    ''' is above zero.
    ''' </summary>
    Public Sub upgradeFrom_1020(ByRef hDBConnection As SqlConnection)
        Try

            ' IDENTITY_INSERT keeps the queue ids in the history table, which the second insert
            ' relies on to skip rows it has already copied. The queue is then trimmed to the
            ' newest three rows per index, so LAG still has a predecessor on the next run.
            ' @randomizer ranges from 0 to 99 and the blocks are nested: a value of 2 runs every
            ' rounding band, a rollup and a name lookup, while 12 runs only the hourly rounding.
            ' Rows sharing an index and a timeLogged are then merged: every row gets the group
            ' totals and all but the lowest id are deleted, so rows with seeks 3 and 4 become one
            ' row with 7.
            Dim fileContents As XElement = <code><![CDATA[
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
			LEFT JOIN sys.indexes i on i.index_id = t.index_id and i.object_id = t.object_id
			WHERE database_id = DB_ID();' ;

			EXEC sp_executesql @command ;
		END
	END
END
]]></code>

            Dim sprocCode As String = fileContents.Value

            ' The threshold here is major version 11 rather than 10, because LAG is only available
            ' from that version on. In the 2-, 4- and 8-hour bands the rounding subtracts only
            ' whole hours, so rows already truncated to the hour stay aligned; 13:00 becomes
            ' 12:00. The name lookup then fills one random database per run, using a USE statement
            ' inside dynamic SQL so that the catalog views read belong to that database.
            If getSqlServerVersion(hDBConnection) < 11 Then
                ' old style
                fileContents = <code><![CDATA[
ALTER PROCEDURE [dbo].[trackIndexUsageOverTime]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005, 2008, or 2008R2';
END
]]></code>
                sprocCode = fileContents.Value
            End If
            upgradeSproc(hDBConnection, sprocCode)

            ' Version 1021 is recorded only after the ALTER succeeds.
            insertAnotherVersion(hDBConnection, "1021")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1021." + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates each of the four procedures as an empty stub, and only when OBJECT_ID finds it
    ''' missing, so that later steps can ALTER them and a rerun changes nothing. Each CREATE is
    ''' wrapped in sp_executesql because CREATE PROCEDURE must be the only statement in its batch,
    ''' and here it sits inside an IF.
    ''' </summary>
    Public Sub upgradeFrom_1019(ByRef hDBConnection As SqlConnection)
        Try

            Dim fileContents As XElement = <code><![CDATA[
IF OBJECT_ID('trackIndexUsageOverTime') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [trackIndexUsageOverTime] as BEGIN SET NOCOUNT ON; END';
END
IF OBJECT_ID('showIndexUsageOverTime') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [showIndexUsageOverTime] as BEGIN SET NOCOUNT ON; END';
END
IF OBJECT_ID('showHighUpdateLowValueIndexes') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [showHighUpdateLowValueIndexes] as BEGIN SET NOCOUNT ON; END';
END
IF OBJECT_ID('showValuableIndexes') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [showValuableIndexes] as BEGIN SET NOCOUNT ON; END';
END
]]></code>

            Dim sprocCode As String = fileContents.Value

            createSproc(hDBConnection, sprocCode)

            ' Version 1020 is recorded only after all four existence checks have run without an
            ' error.
            insertAnotherVersion(hDBConnection, "1020")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1020." + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the name lookup table only when INFORMATION_SCHEMA shows it is absent. The name
    ''' columns are nullable because trackIndexUsageOverTime adds the id triples first and fills the
    ''' names in later, one database per run. Readers treat a NULL name as not yet resolved.
    ''' </summary>
    Public Sub upgradeFrom_1018(ByRef hDBConnection As SqlConnection)
        Try

            Dim fileContents As XElement = <code><![CDATA[
IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'IndexUsageDatabaseTableIndexNameLookup'))
BEGIN
	CREATE TABLE IndexUsageDatabaseTableIndexNameLookup
	(
		id BIGINT IDENTITY,
		database_id INTEGER NOT NULL,
		object_id INTEGER NOT NULL,
		index_id INTEGER NOT NULL,
		DatabaseName varchar(4000), 
		SchemaName varchar(4000), 
		TableName varchar(4000),  
		IndexName varchar(4000), 
		IndexType  varchar(4000),
        CONSTRAINT [PK_IndexUsageDatabaseTableIndexNameLookup] PRIMARY KEY CLUSTERED 
        (
	        [id] ASC
        )
	);
END

]]></code>

            Dim sprocCode As String = fileContents.Value

            createSproc(hDBConnection, sprocCode)

            insertAnotherVersion(hDBConnection, "1019")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1019." + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the queue table with the same counter columns as IndexUsageOverTime. Its identity
    ''' ids are later copied into the history table unchanged, so both tables share one id space for
    ''' the rows that have been moved.
    ''' </summary>
    Public Sub upgradeFrom_1017(ByRef hDBConnection As SqlConnection)
        Try

            Dim fileContents As XElement = <code><![CDATA[
IF (NOT EXISTS (SELECT * 
                FROM INFORMATION_SCHEMA.TABLES 
                WHERE TABLE_SCHEMA = 'dbo' 
                AND  TABLE_NAME = 'IndexUsageOverTimeQueue'))
BEGIN
	CREATE TABLE IndexUsageOverTimeQueue
	(
		id BIGINT IDENTITY,
		timeLogged datetime,
		database_id INTEGER NOT NULL,
		object_id INTEGER NOT NULL,
		index_id INTEGER NOT NULL,
		seeks INTEGER NOT NULL,
		scans INTEGER NOT NULL,
		lookups INTEGER NOT NULL,
		updates INTEGER NOT NULL,
        CONSTRAINT [PK_IndexUsageOverTimeQueue] PRIMARY KEY CLUSTERED 
        (
	        [id] ASC
        )
    );
END


]]></code>

            Dim sprocCode As String = fileContents.Value

            createSproc(hDBConnection, sprocCode)

            insertAnotherVersion(hDBConnection, "1018")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1018." + vbCrLf + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a nonclustered index on the database, object and index ids, which the collector joins
    ''' and partitions on, and another on timeLogged for the date range filters. These CREATE INDEX
    ''' statements have no existence check, so on a rerun they fail.
    ''' </summary>
    Public Sub upgradeFrom_1016(ByRef hDBConnection As SqlConnection)
        Try

            Dim fileContents As XElement = <code><![CDATA[
CREATE NONCLUSTERED INDEX [ncIndexUsageOverTime_database_id_object_id_index_id]
	ON [dbo].[IndexUsageOverTime] ([database_id],[object_id],[index_id]);

CREATE NONCLUSTERED INDEX [ncIndexUsageOverTime_timeLogged]
	ON [dbo].[IndexUsageOverTime] ([timeLogged]);
]]></code>

            Dim sprocCode As String = fileContents.Value

            ' The empty Catch swallows any error from the index creation, including an error
            ' because an index already exists.
            createSproc(hDBConnection, sprocCode)

        Catch ex As Exception
        End Try

        ' This call sits outside the Try, so version 1017 is recorded even when creating the
        ' indexes failed.
        insertAnotherVersion(hDBConnection, "1017")
    End Sub

    ''' <summary>
    ''' Creates the base history table only if it is missing. Its counters are INTEGER NOT NULL, and
    ''' a clustered primary key on the identity id supports the id joins used by the collector.
    ''' </summary>
    Public Sub upgradeFrom_1015(ByRef hDBConnection As SqlConnection)
        Try

            Dim fileContents As XElement = <code><![CDATA[
IF (NOT EXISTS (SELECT * 
                FROM INFORMATION_SCHEMA.TABLES 
                WHERE TABLE_SCHEMA = 'dbo' 
                AND  TABLE_NAME = 'IndexUsageOverTime'))
BEGIN
	CREATE TABLE IndexUsageOverTime
	(
		id BIGINT IDENTITY,
		timeLogged DATETIME,
		database_id INTEGER NOT NULL,
		object_id INTEGER NOT NULL,
		index_id INTEGER NOT NULL,
		seeks INTEGER NOT NULL,
		scans INTEGER NOT NULL,
		lookups INTEGER NOT NULL,
		updates INTEGER NOT NULL,
        CONSTRAINT [PKIndexUsageOverTime] PRIMARY KEY CLUSTERED 
        (
	        [id] ASC
        )
    );
END

]]></code>

            Dim sprocCode As String = fileContents.Value

            createSproc(hDBConnection, sprocCode)

            ' Version 1016 is recorded only after the table script succeeds; on any error the
            ' message box appears instead.
            insertAnotherVersion(hDBConnection, "1016")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1016." + vbCrLf + ex.Message)
        End Try

    End Sub


End Class
