' Upgrades the DBHealthHistory schema one version step at a time. Each Public Sub keeps its T-SQL
' in an XML literal, runs it through upgradeSproc on the caller's connection, and then records the
' next version number through insertAnotherVersion. The step named for version N records N+1, so
' 1037 leads to 1038, 1038 to 1039, and 1039 to 1040. Order matters because the ALTER statements
' in each step expect objects that earlier steps created. Any exception is shown in a message box
' and not rethrown, and the version insert is skipped, so the stored version stays where it was.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports DatabaseHealthComponents

Partial Public Class HistoricDBVersionUpgrader
    ''' <summary>
    ''' Caps growth of the DBHealthHistory log file at 2 GB. The sys.database_files size column
    ''' counts 8 KB pages, so dividing by 128.0 gives megabytes. A log of 131072 pages is 1024 MB,
    ''' which is under 2048, so MAXSIZE is set. A log already at or above 2 GB is left alone, which
    ''' keeps the statement from asking for a cap smaller than the file.
    ''' </summary>
    Public Sub upgradeFrom_1039(ByRef hDBConnection As SqlConnection)
        Try
            Dim sql As String


            Dim SprocCode As XElement
            SprocCode = _
            <code>
                <![CDATA[
IF EXISTS (  SELECT *
	 FROM [DBHealthHistory].sys.database_files
    WHERE TYPE_DESC = 'LOG'
	  AND size / 128.0 < 2048)
BEGIN
	ALTER DATABASE [DBHealthHistory] MODIFY FILE ( NAME = N'DBHealthHistory_log', MAXSIZE = 2GB );
END									 
]]>
            </code>
            ' Value returns the CDATA text unchanged, which lets the batch contain the <
            ' comparison without XML escaping.
            sql = SprocCode.Value
            upgradeSproc(hDBConnection, sql)


            ' Reached only when upgradeSproc returned without throwing, so a failed batch leaves
            ' 1040 unrecorded.
            insertAnotherVersion(hDBConnection, "1040")

        Catch ex As Exception
            ' The exception ends here: the caller gets no error back, and only the user sees the
            ' message.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1040." + vbNewLine + ex.Message)
        End Try
    End Sub



    ''' <summary>
    ''' Replaces the body of the trackBlockingQueries procedure and records version 1039. Servers
    ''' whose major version is below 11 get a stub body that only prints a message, instead of the
    ''' full monitoring logic.
    ''' </summary>
    Public Sub upgradeFrom_1038(ByRef hDBConnection As SqlConnection)
        Try
            Dim sql As String


            ' Inside the procedure, a head blocker is a spid that appears in some row's blocked
            ' column but is not itself blocked. Each loop pass adds the processes blocked by rows
            ' already found, building treePath strings such as 52->61->70. NumBlocked is the row
            ' count per head, the head included, so a head with two waiters gets 3. The procedure
            ' also checks ProductVersion itself: the first four characters of 10.50.6000 become
            ' 10.5, which fails the test against 11.
            Dim SprocCode As XElement
            ' Each run logs the current blocking chains as XML in blockingOverTime. Chains are
            ' walked down from the head blocker for at most ten extra passes, so up to eleven
            ' levels are recorded, and a result of a single row is discarded. Mail goes out only
            ' when all of these hold: @emailTo is longer than three characters, a profile name is
            ' given, the head blocker's count exceeds the count threshold, its wait exceeds the
            ' seconds threshold, and no alert mailed in the last @minutesBetweenNotifications minutes is still active. A run
            ' that finds no blocking sends one cleared message, resets AlertActive and deletes at
            ' most 100 rows older than @purgeDays. With the default of 30, rows logged more than
            ' 30 days ago are eligible.
            SprocCode = _
            <code>
                <![CDATA[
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
--   Created by Lorveza Dranevik.   Lorveza@DranevikSolutions.com
-- Copyright ©2021-2024 Dranevik Solutions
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
--  01/04/2024 -- Fixed the history list to only show the current database for blocking, and to remove duplicate entries.
BEGIN
	-- Copyright ©2021-2024 Dranevik Solutions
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
			-- 4/12/2022 - SDranevik: Fixed a crashing issue where the last_batch field was sometimes showing up as 1970 which cause a datediff overflow. Filtered on this.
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
						
						; with BlockingCTE as
						 (
							 SELECT DISTINCT [id],[logTime],[blockDatabase],[blockCount],[blockTimeSeconds],
									n.c.value('./loginame[1]', 'VARCHAR(MAX)') as UserName
							 FROM DBHealthHistory.dbo.blockingOverTime
							CROSS APPLY blocking.nodes('/Blocking') n(c)  
			 				 WHERE topBlock = @topBlockQuery
							   AND [blockDatabase] = @blockDatabase
							   AND n.c.value('./spid[1]', 'INTEGER') = n.c.value('./topBlock[1]', 'INTEGER')
							   AND ISNULL(n.c.value('./theQuery[1]', 'VARCHAR(MAX)'), '') = topBlock
						)
						SELECT @previousBlockHistory = @previousBlockHistory + 
									  SUBSTRING(ISNULL(CAST(FORMAT ([logTime], 'MM/dd/yyyy HH:mm:ss ') AS VARCHAR(MAX)), '') + '                                             ', 0, 25) +
									  SUBSTRING(ISNULL(CAST([blockDatabase] AS VARCHAR(MAX)), '') + '                                             ', 0, 20) +
									  SUBSTRING(ISNULL(CAST([blockCount] AS VARCHAR(MAX)), '') + '                                             ', 0, 20) +
									  SUBSTRING(ISNULL(CAST([blockTimeSeconds] AS VARCHAR(MAX)), '') + '                                             ', 0, 20) +
									  	+ CHAR(13) + CHAR(10),
							 @blockingUser = CASE WHEN [id] IN (SELECT i.[id] FROM #insertedIds i) THEN ISNULL(UserName, 'unknown') ELSE @blockingUser END
						  FROM blockingCTE
						 ORDER BY [logTime] DESC;
						 
						 --print @blockingUser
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
]]>
            </code>
            ' Holds the full procedure. Its mail history lists earlier rows with the same head
            ' query text and database, newest first, as fixed-width columns. Each value is padded
            ' with spaces and cut by SUBSTRING starting at position 0, which in T-SQL returns one
            ' character fewer than the length given, so 25 yields 24 characters. @blockingUser
            ' comes from the row inserted in this run, or is unknown when that row's login is
            ' missing.
            sql = SprocCode.Value

            ' The result is compared as a major version number against 11, the same cut-off the
            ' procedure applies to ProductVersion.
            Dim version As Int32 = getSqlServerVersion(hDBConnection)

            ' The full body calls FORMAT, which SQL Server added only at major version 11, so a
            ' server at 10 would not accept it and gets the stub instead.
            If version < 11 Then
                Dim SprocCode2 As XElement
                SprocCode2 = _
                <code>
                    <![CDATA[
ALTER PROCEDURE [dbo].[trackBlockingQueries]
AS
BEGIN
    PRINT 'Not Available on SQL Server 2005, 2008, or 2008R2';
END
]]>
                </code>
                ' The stub declares no parameters. Version 1039 is still recorded for these
                ' servers once it is applied.
                sql = SprocCode2.Value
            End If

            ' Both texts use ALTER PROCEDURE, so trackBlockingQueries must already exist. If it
            ' does not, the ALTER fails, the catch below reports it, and 1039 is not recorded.
            upgradeSproc(hDBConnection, sql)


            insertAnotherVersion(hDBConnection, "1039")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1039." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures IndexUsageOverTime exists, then widens the four usage counters to BIGINT both in it
    ''' and in IndexUsageOverTimeQueue. A missing table is created with INTEGER counters and altered
    ''' in the same batch, so new and existing tables end up with the same BIGINT columns.
    ''' </summary>
    Public Sub upgradeFrom_1037(ByRef hDBConnection As SqlConnection)
        Try
            Dim sql As String


            Dim SprocCode As XElement
            ' Table names are unqualified, so the batch acts on whatever database the connection
            ' is using, unlike the 1039 step, which names DBHealthHistory explicitly.
            ' IndexUsageOverTimeQueue is not created here, so its ALTERs need it to exist already.
            SprocCode = _
            <code>
                <![CDATA[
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


ALTER TABLE IndexUsageOverTimeQueue ALTER COLUMN seeks BIGINT NOT NULL;
ALTER TABLE IndexUsageOverTimeQueue ALTER COLUMN scans BIGINT NOT NULL;
ALTER TABLE IndexUsageOverTimeQueue ALTER COLUMN lookups BIGINT NOT NULL;
ALTER TABLE IndexUsageOverTimeQueue ALTER COLUMN updates BIGINT NOT NULL;

ALTER TABLE IndexUsageOverTime ALTER COLUMN seeks BIGINT NOT NULL;
ALTER TABLE IndexUsageOverTime ALTER COLUMN scans BIGINT NOT NULL;
ALTER TABLE IndexUsageOverTime ALTER COLUMN lookups BIGINT NOT NULL;
ALTER TABLE IndexUsageOverTime ALTER COLUMN updates BIGINT NOT NULL;
]]>
            </code>
            ' INTEGER tops out at 2,147,483,647. A seek count of 3,000,000,000 cannot be stored in
            ' it, while BIGINT holds values up to about 9.2 quintillion.
            sql = SprocCode.Value
            upgradeSproc(hDBConnection, sql)


            insertAnotherVersion(hDBConnection, "1038")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1038." + vbNewLine + ex.Message)
        End Try
    End Sub


End Class
