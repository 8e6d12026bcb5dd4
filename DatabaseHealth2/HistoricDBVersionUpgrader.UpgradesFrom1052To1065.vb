' Brings the DBHealthHistory database forward one schema version at a time, from 1052 up to 1066.
' Each upgradeFrom_N method runs one T-SQL script over the caller's connection and, when the
' script raises no exception, records version N+1 through insertAnotherVersion. Scripts are
' embedded as CDATA text, except one step that takes its script from a project resource and hands
' it to upgradeSproc. The steps depend on their order: stub procedures are created before later
' steps ALTER them, and the file-size tables and their foreign key exist before
' trackFilesizeOverTime writes to them and before dbHealthHistoryMonitor calls it. Failures are
' shown in a message box and not rethrown.
Imports System.Data.SqlClient
Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Replaces the body of dbHealthHistoryMonitor, so that procedure must already exist. The new
    ''' body first tests the 'dbHealthHistoryMonitor' application lock with APPLOCK_TEST and returns
    ''' quietly when another session holds it. It then takes the lock with sp_getapplock, waiting up
    ''' to 3000 ms, and any result other than 0 or 1 raises 'Unable to acquire Lock' and skips all
    ''' work. Inside the lock, connect strings whose ConnectEncrypted is NULL or 0 are passed
    ''' through dbHealthEncryptomatic and flagged. Each enabled instance (a NULL enabled counts as
    ''' enabled) that has no sys.servers entry, compared case-insensitively, gets a linked server
    ''' and a login built from the user id and password in its connect string.
    ''' </summary>
    Public Sub upgradeFrom_1065(ByRef hDBConnection As SqlConnection)
        Try
            ' Wrapping the script in an XCData node and reading codeNode.Value gives back the
            ' script text unchanged, which is then passed to createSproc.
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            ' In the script, @numberOfLoops becomes 90 when NULL and 1 when below 1, so -5 runs
            ' one pass. Each pass re-reads the enabled instances, so a changed flag takes effect
            ' on the next pass. A pass monitors each instance, normalizes the data, and runs
            ' cleanup unless @skipCleanup is non-zero. It then waits so that the pass fills out
            ' about four to five seconds: 1500 ms waits 3 s, 3999 ms waits 1 s, and 4000 ms or
            ' more waits nothing. The last pass never waits.
            codeNode.Add(New XCData(
"
ALTER PROCEDURE [dbo].[dbHealthHistoryMonitor] 
(
	@numberOfLoops INTEGER = NULL, 
	@skipCleanup INTEGER = NULL  
	-- 5/16/2022 - added the @skipCleanup parameter, to just run and not do the cleanup.   Assumes you will be runing cleanup somewhere else
	--          @skipCleanup = 0 or NULL then do it otherwise skip if @skipCleanup is set to anything other than null or 0.
	-- 3/26/2024 Added call to [trackFilesizeOverTime]
)
   WITH ENCRYPTION
AS
-- @numberOfLoops is set to loop on the process. This is useful when running from locations with the SQL Agent where you don't
-- have the granularity on scheduling that you do with the SQL Agent.
BEGIN
	SET NOCOUNT ON;
	DECLARE @result int;
	SELECT @result = APPLOCK_TEST('public', 'dbHealthHistoryMonitor', 'Exclusive', 'Session');
	IF (@result = 0)
	BEGIN
		--RAISERROR ( 'Blocked', 16, 1 )
		return
	END

    EXEC @result = sp_getapplock 
	   @Resource = 'dbHealthHistoryMonitor', -- unique name nvarchar(255), truncated to 255 if longer
	   @LockMode = 'Exclusive', -- Valid values: Shared, Update, IntentShared, IntentExclusive, Exclusive
	   @LockOwner = 'Session', -- Scope of the lock: Transaction or Session
	   @LockTimeout = 3000, -- Timeout in miliseconds
	   @DbPrincipal = 'public'; -- db principal that has access permisions
	
	IF @result NOT IN (0, 1)
    BEGIN
	   RAISERROR ( 'Unable to acquire Lock', 16, 1 )
    END 
    ELSE	
	BEGIN
		-- encrypt the connect string if it is not connected
		-- turk 182
		UPDATE [DBHealthHistory].[dbo].[instanceMonitor]
		SET [ConnectString] = dbo.dbHealthEncryptomatic([ConnectString], 182),
			[ConnectEncrypted] = 1
		WHERE ISNULL([ConnectEncrypted], 0) = 0;

		---- establish a linked server connection if one does not exists
		DECLARE @iMonitorID as INTEGER;
		DECLARE @instanceName as VARCHAR(1024);
		DECLARE @connectString as VARCHAR(1024);

		DECLARE @instancesCursor as CURSOR;
		SET @instancesCursor = CURSOR FOR
		SELECT [iMonitorID], 
			[InstanceName], 
			dbo.dbHealthEncryptomatic([ConnectString], 182)
		FROM [dbo].[instanceMonitor] 
		WHERE isnull([enabled], 1) != 0;

		OPEN @instancesCursor;
		FETCH NEXT FROM @instancesCursor
		INTO @iMonitorID, @instanceName, @connectString;
		WHILE @@FETCH_STATUS = 0
		BEGIN
			 ---- establish a linked server connection if one does not exists
			 IF NOT EXISTS(SELECT * FROM sys.servers WHERE UPPER(name) = UPPER(@instanceName))  
			 BEGIN
				--EXEC sp_dropserver @DestServer 
				declare @password as NVARCHAR(1024);
				declare @userid as NVARCHAR(1024);
				SELECT @userid = keyValue   FROM dbo.SplitConnectString(@connectString)
				    WHERE UPPER(keyName) = UPPER('user id')  OPTION(MAXRECURSION 0);
				SELECT @password = keyValue FROM dbo.SplitConnectString(@connectString)
				    WHERE UPPER(keyName) = UPPER('Password') OPTION(MAXRECURSION 0);
				EXEC master.dbo.sp_addlinkedserver @server = @instanceName, @srvproduct=N'SQL Server';
				EXEC master.dbo.sp_addlinkedsrvlogin @rmtsrvname=@instanceName, 
													   @useself=N'False',
													   @rmtuser=@userid,
													   @rmtpassword=@password;
			 END
			 FETCH NEXT FROM @instancesCursor
			 INTO @iMonitorID, @instanceName, @connectString;
		  END
		  CLOSE @instancesCursor;
		  DEALLOCATE @instancesCursor;


		  IF @numberOfLoops IS NULL
		  BEGIN
			 SET @numberOfLoops = 90
		  END
		  ELSE
		  BEGIN
			 IF @numberOfLoops < 1
			 BEGIN
				SET @numberOfLoops = 1
			 END
		  END

		  DECLARE @message as varchar(1024)
		  DECLARE @loop as INTEGER
		  set @loop = @numberOfLoops
		  WHILE @loop > 0
		  BEGIN
			 DECLARE @StartTime DATETIME;
			 DECLARE @EndTime   DATETIME;
			 DECLARE @DurationInMS as BIGINT;
			 SET @StartTime = GETDATE();

			 SET @instancesCursor = CURSOR FOR
			 SELECT [iMonitorID], [InstanceName], dbo.dbHealthEncryptomatic([ConnectString], 182) 
				FROM [dbo].[instanceMonitor]
				WHERE isnull([enabled], 1) != 0;

			OPEN @instancesCursor;
			FETCH NEXT FROM @instancesCursor INTO @iMonitorID, @instanceName, @connectString;
			WHILE @@FETCH_STATUS = 0
			BEGIN
				EXEC [dbHealthHistoryMonitorOneInstance] @instanceName, @iMonitorID;
				FETCH NEXT FROM @instancesCursor INTO @iMonitorID, @instanceName, @connectString;
			END
			CLOSE @instancesCursor;
			DEALLOCATE @instancesCursor;


			-- now move everything into the normalized tables.
			EXEC [dbo].[dbHealthHistoryNormalizeData];
			
			-- do the cleanup unless we are skipping it.
			IF (isnull(@skipCleanup, 0) = 0)
			BEGIN
				EXEC dbo.dbHealthHistoryCleanupAll;
			END
	
			 -- dont sleep on the last iteration
			 IF @loop <> 1
			 BEGIN
				-- sleep if it finished quickly..
				SET @EndTime = GETDATE()
				SELECT @DurationInMS =  CONVERT(VARCHAR, DATEDIFF(ms,@StartTime, @EndTime))
				IF (@DurationInMS < 1000)
				    WAITFOR DELAY '00:00:04.00'
				ELSE IF  (@DurationInMS < 2000)
				    WAITFOR DELAY '00:00:03.00'
				ELSE IF  (@DurationInMS < 3000)
				    WAITFOR DELAY '00:00:02.00'
				ELSE IF  (@DurationInMS < 4000)
				    WAITFOR DELAY '00:00:01.00'
			 END


		   EXEC [DBHealthHistory].[dbo].[trackFilesizeOverTime];

		  --set @message = 'loop: ' + CONVERT(VARCHAR(50),@loop)
		  --RAISERROR (@message, 10,1) WITH NOWAIT
		  SET @loop = @loop -1
	   END

	   EXEC @result = sp_releaseapplock 
				@Resource = 'dbHealthHistoryMonitor',
				@DbPrincipal = 'public',
				@LockOwner = 'Session'

	   EXEC msdb.dbo.sp_purge_jobhistory @job_name = N'DBHealthMonitor';
    END -- Lock   
END -- DatabaseHealth
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            ' Version 1066 is recorded only when createSproc returned without throwing.
            insertAnotherVersion(hDBConnection, "1066")
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller carries on as if this step had
            ' finished.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1066." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gives trackFilesizeOverTime its body, which needs the stub from upgradeFrom_1063 and both
    ''' file tables. It snapshots every ONLINE file from sys.master_files and adds to
    ''' databaseFileHistory any database, name and physicalName triple not yet there. It then
    ''' inserts a size row for a file only when no row for that file logged since today's midnight
    ''' holds the same size. A file that keeps one size therefore gets one row per day, plus a new
    ''' row whenever its size differs from all of today's rows.
    ''' </summary>
    Public Sub upgradeFrom_1064(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            ' Example: a file of 1280 pages of 8 KB gives 1280 * 8.0 / 1024 = 10 MB. DATEADD(dd,
            ' DATEDIFF(dd, 0, GETDATE()), 0) drops the time part to give the midnight cutoff. The
            ' size match casts to DECIMAL(20,2), so 10.004 becomes 10.00 and matches a stored
            ' 10.00. Because files are matched on all three columns, a file with a new
            ' physicalName becomes a new databaseFileHistory row.
            codeNode.Add(New XCData(
"
ALTER PROCEDURE trackFilesizeOverTime
AS
-- 3/13/2024 : JDoe created filesize tracking
BEGIN
	SET NOCOUNT ON;
	SELECT d.name as databaseName,
		   f.[name],
		   f.physical_name as physicalName,
		   (f.size*8.0)/1024  AS fileSizeMB
	INTO #tempFiles
	FROM sys.master_files f
	INNER JOIN sys.databases d ON d.database_id = f.database_id
	WHERE f.state_desc = 'ONLINE'


	INSERT INTO databaseFileHistory ([databaseName], [name], [physicalName])
	SELECT f.[databaseName], f.[name], f.[physicalName] 
	FROM #tempFiles f
	LEFT JOIN databaseFileHistory h on h.[databaseName] = f.[databaseName] AND
									   h.[name]  = f.[name] AND
									   h.[physicalName] = f.[physicalName]
	WHERE h.id IS NULL;



	SELECT * 
	INTO #tempRecentSizes
	 FROM databaseFileSizeHistory WHERE logTime > DATEADD(dd, DATEDIFF(dd, 0, GETDATE()), 0);

	SET NOCOUNT OFF;
	INSERT INTO databaseFileSizeHistory ([databaseFileId], [logTime], [sizeMB])
	SELECT h.id as databaseFileId, getdate(), f.fileSizeMB
	  FROM #tempFiles f
	  INNER JOIN databaseFileHistory h on h.[databaseName] = f.[databaseName] AND
									   h.[name]  = f.[name] AND
									   h.[physicalName] = f.[physicalName]
	  LEFT JOIN #tempRecentSizes s on s.[databaseFileId] = h.[id] AND s.sizeMB = CAST(f.[fileSizeMB] AS DECIMAL(20,2) )
	  WHERE s.id IS NULL;

	DROP TABLE #tempFiles;
	DROP TABLE #tempRecentSizes;
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1065")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1065." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates an empty trackFilesizeOverTime only when OBJECT_ID finds none, so upgradeFrom_1064
    ''' can use ALTER PROCEDURE. CREATE PROCEDURE must be the only statement in its batch, so it
    ''' runs through sp_executesql inside the IF.
    ''' </summary>
    Public Sub upgradeFrom_1063(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF OBJECT_ID('trackFilesizeOverTime') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [trackFilesizeOverTime] as BEGIN SET NOCOUNT ON; END';
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1064")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1064." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the foreign key from databaseFileSizeHistory.databaseFileId to databaseFileHistory.id
    ''' unless a constraint of that name already exists on the table, so a rerun skips it. It needs
    ''' both tables from the two previous steps, and it fails if existing size rows point at ids
    ''' that are not there.
    ''' </summary>
    Public Sub upgradeFrom_1062(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF NOT EXISTS (
    SELECT 1
    FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS
    WHERE CONSTRAINT_NAME='FK_databaseFileSizeHistory_databaseFileHistory'  
	AND   TABLE_NAME = 'databaseFileSizeHistory' 
)
BEGIN
	ALTER TABLE databaseFileSizeHistory
	   ADD CONSTRAINT FK_databaseFileSizeHistory_databaseFileHistory FOREIGN KEY (databaseFileId)
	      REFERENCES databaseFileHistory(id);
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1063")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1063." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the size table only if absent. sizeMB is DECIMAL(20,2), which is why
    ''' trackFilesizeOverTime compares sizes after casting to that type.
    ''' </summary>
    Public Sub upgradeFrom_1061(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'databaseFileSizeHistory'))
BEGIN
	CREATE TABLE databaseFileSizeHistory
	(
		[id] INTEGER IDENTITY PRIMARY KEY CLUSTERED,
		[databaseFileId] INTEGER NOT NULL,
		[logTime] DATETIME NOT NULL,
		[sizeMB] DECIMAL(20,2) NOT NULL
	);
END

"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1062")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1062." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the file table only if absent. Each row names one database file by database, logical
    ''' name and physical path, and its id is what size rows refer to.
    ''' </summary>
    Public Sub upgradeFrom_1060(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'databaseFileHistory'))
BEGIN
	CREATE TABLE databaseFileHistory
	(
		[id] INTEGER IDENTITY PRIMARY KEY CLUSTERED,
		[databaseName] VARCHAR(4000),
		[name] VARCHAR(4000),
		[physicalName] VARCHAR(4000)
	);
END

"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1061")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1061." + vbCrLf + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Each block checks sys.indexes by name under the dbo schema before creating, so each part is
    ''' skipped when already present. The primary key check repeats upgradeFrom_1057's, so once that
    ''' step has run, only the logTime index can be new here.
    ''' </summary>
    Public Sub upgradeFrom_1059(ByRef hDBConnection As SqlConnection)
        'Add a missing PK to tempDBUsage to go with the NCL.
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF NOT EXISTS (
    SELECT 1
    FROM sys.indexes AS si
    JOIN sys.objects AS so on si.object_id=so.object_id
    JOIN sys.schemas AS sc on so.schema_id=sc.schema_id
    WHERE sc.name='dbo'
      AND so.name ='tempDBUsage' 
      AND si.name='nctempDBUsage_logTime')
BEGIN
	CREATE NONCLUSTERED INDEX [nctempDBUsage_logTime] On [dbo].[tempDBUsage]
	(
	    [logTime]
	)
	With (STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 95);
END
IF NOT EXISTS (
    SELECT 1
    FROM sys.indexes AS si
    JOIN sys.objects AS so on si.object_id=so.object_id
    JOIN sys.schemas AS sc on so.schema_id=sc.schema_id
    WHERE sc.name='dbo'
      AND so.name ='tempDBUsage' 
      AND si.name='PK_tempDBUsage_id')
BEGIN
	ALTER TABLE tempDBUsage
		ADD CONSTRAINT PK_tempDBUsage_id PRIMARY KEY CLUSTERED (id);
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1060")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1060." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a clustered primary key on tempDBAllocation.id unless an index with that name already
    ''' exists. The ALTER fails if the table already has a clustered index or if id holds
    ''' duplicates.
    ''' </summary>
    Public Sub upgradeFrom_1058(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF NOT EXISTS (
    SELECT 1
    FROM sys.indexes AS si
    JOIN sys.objects AS so on si.object_id=so.object_id
    JOIN sys.schemas AS sc on so.schema_id=sc.schema_id
    WHERE sc.name='dbo'
      AND so.name ='tempDBAllocation' 
      AND si.name='PK_tempDBAllocation_id')
BEGIN
	ALTER TABLE tempDBAllocation
		ADD CONSTRAINT PK_tempDBAllocation_id PRIMARY KEY CLUSTERED (id);
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1059")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1059." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The check matches on index name only, so a primary key under another name would not stop the
    ''' ALTER.
    ''' </summary>
    Public Sub upgradeFrom_1057(ByRef hDBConnection As SqlConnection)
        ' fix a lingering version of the tempDBUsage table. It is missing a primary key constraint.
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF NOT EXISTS (
    SELECT 1
    FROM sys.indexes AS si
    JOIN sys.objects AS so on si.object_id=so.object_id
    JOIN sys.schemas AS sc on so.schema_id=sc.schema_id
    WHERE sc.name='dbo'
      AND so.name ='tempDBUsage' 
      AND si.name='PK_tempDBUsage_id')
BEGIN
	ALTER TABLE tempDBUsage
	   ADD CONSTRAINT PK_tempDBUsage_id PRIMARY KEY CLUSTERED (id);
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1058")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1058." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other steps, this script comes from a project resource and goes through
    ''' upgradeSproc rather than createSproc.
    ''' </summary>
    Public Sub upgradeFrom_1056(ByRef hDBConnection As SqlConnection)
        Try
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU_2)
            insertAnotherVersion(hDBConnection, "1057")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1057." + vbCrLf + ex.Message)
        End Try
    End Sub
    Public Sub upgradeFrom_1055(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
ALTER PROCEDURE SendEmailAlertOnce
(
	@profile_name VARCHAR(1000),
	@recipients VARCHAR(4000),
	@subject VARCHAR(4000),
	@body VARCHAR(MAX),
	@resendMinutes INTEGER = 60
)
AS
-- if the recipients, subject or body are different then we resend, otherwise if they are an exact match we skip the resend
BEGIN
	SET NOCOUNT ON;
	IF NOT EXISTS(SELECT *
					FROM [DBHealthHistory].[dbo].[RecentAlerts]
					WHERE [recipients] = @recipients
					AND [subject] = @subject
					AND [body] = @body
					AND DATEDIFF(minute, [sentTime], GETDATE()) < @resendMinutes)
	BEGIN			

			EXEC msdb.dbo.sp_send_dbmail
				@profile_name = @profile_name,
				@recipients = @recipients,
				@subject = @subject,
				@body_format = 'HTML',
				@body = @body;

		INSERT INTO [DBHealthHistory].[dbo].[RecentAlerts] ([sentTime], [recipients], [subject], [body])
		VALUES (GETDATE(), @recipients, @subject, @body);
		
		-- clean up older notifications
		DELETE FROM [DBHealthHistory].[dbo].[RecentAlerts] WHERE [sentTime] < DATEADD(day, -14, GETDATE());
	END
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1056")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1056." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the empty SendEmailAlertOnce stub that upgradeFrom_1055 alters, and the RecentAlerts
    ''' table it reads and writes, each only if missing.
    ''' </summary>
    Public Sub upgradeFrom_1054(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF OBJECT_ID('SendEmailAlertOnce') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [SendEmailAlertOnce] as BEGIN SET NOCOUNT ON; END';
END
IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'RecentAlerts'))
BEGIN
	CREATE TABLE RecentAlerts
	(
		[id] BIGINT IDENTITY PRIMARY KEY CLUSTERED,
		[sentTime] DATETIME,
		[recipients] VARCHAR(4000),
		[subject] VARCHAR(4000),
		[body] VARCHAR(MAX)
	);
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1055")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1055." + vbCrLf + ex.Message)
        End Try
    End Sub

    Public Sub upgradeFrom_1053(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
ALTER PROCEDURE QuickscanFailedMailCheck
(
	@hoursBack INTEGER = 24, -- how far back we will check
	@failedMailMessages INTEGER OUTPUT
)
AS
-- 3/4/2024 : JDoe Created procedure to reduce duplicate code.
-- Testing code
--DECLARE @failedMailMessages INTEGER = NULL;
--EXEC QuickscanFailedMailCheck @failedMailMessages = @failedMailMessages OUTPUT;
--SELECT @failedMailMessages ;
BEGIN
	SET @failedMailMessages = 0;
	SELECT @failedMailMessages = ISNULL(COUNT(*), 0)
	  FROM msdb.dbo.sysmail_allitems WITH (NOLOCK)
	 WHERE sent_status not in ('sent')
	   AND send_request_date > DATEADD(hour, -ABS(@hoursBack), getdate());
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1054")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1054." + vbCrLf + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates an empty QuickscanFailedMailCheck only if it is missing, so the next step's ALTER
    ''' PROCEDURE has a procedure to alter.
    ''' </summary>
    Public Sub upgradeFrom_1052(ByRef hDBConnection As SqlConnection)
        Try
            Dim codeNode As XElement = New XElement(XName.Get("code", ""))
            codeNode.Add(New XCData(
"
IF OBJECT_ID('QuickscanFailedMailCheck') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [QuickscanFailedMailCheck] as BEGIN SET NOCOUNT ON; END';
END
"))
            Dim newStoredProc As String = codeNode.Value
            createSproc(hDBConnection, newStoredProc)
            insertAnotherVersion(hDBConnection, "1053")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1053." + vbCrLf + ex.Message)
        End Try
    End Sub

End Class
