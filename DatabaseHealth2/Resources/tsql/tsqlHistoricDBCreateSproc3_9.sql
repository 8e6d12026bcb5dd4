-- Purges the agent job history of DBHealthMonitor at the end of a run (not on Express).
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitor]
  @numberOfLoops INT = 1,
  @skipCleanup INT = 0
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @result AS INT;
	IF APPLOCK_TEST('public', 'dbHealthHistoryMonitor', 'Exclusive', 'Session') = 0
		RETURN;
	EXEC @result = sp_getapplock @Resource = 'dbHealthHistoryMonitor', @LockMode = 'Exclusive', @LockOwner = 'Session', @DbPrincipal = 'public';
	IF @result < 0
	BEGIN
		RAISERROR ('Unable to acquire Lock', 16, 1);
		RETURN;
	END
	-- connect strings are stored encrypted
	UPDATE [dbo].[instanceMonitor]
	   SET [ConnectString] = dbo.dbHealthEncryptomatic([ConnectString], 182), [ConnectEncrypted] = 1
	 WHERE ISNULL([ConnectEncrypted], 0) = 0;
	DECLARE @loop AS INT;
	SET @loop = CASE WHEN ISNULL(@numberOfLoops, 1) < 1 THEN 1 ELSE ISNULL(@numberOfLoops, 1) END;
	WHILE @loop > 0
	BEGIN
		DECLARE @iMonitorID AS INT;
		DECLARE @instanceName AS VARCHAR(1024);
		DECLARE @connectString AS VARCHAR(1024);
		DECLARE @instancesCursor AS CURSOR;
		SET @instancesCursor = CURSOR FOR
		SELECT [iMonitorID], [InstanceName], dbo.dbHealthEncryptomatic([ConnectString], 182)
		  FROM [dbo].[instanceMonitor]
		 WHERE ISNULL([enabled], 1) <> 0;
		OPEN @instancesCursor;
		FETCH NEXT FROM @instancesCursor INTO @iMonitorID, @instanceName, @connectString;
		WHILE @@FETCH_STATUS = 0
		BEGIN
			IF UPPER(@instanceName) <> UPPER(CONVERT(VARCHAR(1024), SERVERPROPERTY('servername')))
			   AND NOT EXISTS (SELECT * FROM sys.servers WHERE UPPER(name) = UPPER(@instanceName))
			BEGIN
				DECLARE @userid AS NVARCHAR(1024);
				DECLARE @password AS NVARCHAR(1024);
				SELECT @userid = keyValue FROM dbo.SplitConnectString(@connectString) WHERE UPPER(keyName) = UPPER('user id') OPTION(MAXRECURSION 0);
				SELECT @password = keyValue FROM dbo.SplitConnectString(@connectString) WHERE UPPER(keyName) = UPPER('Password') OPTION(MAXRECURSION 0);
				EXEC master.dbo.sp_addlinkedserver @server = @instanceName, @srvproduct = N'SQL Server';
				EXEC master.dbo.sp_addlinkedsrvlogin @rmtsrvname = @instanceName, @useself = N'False', @rmtuser = @userid, @rmtpassword = @password;
			END
			EXEC [dbo].[dbHealthHistoryMonitorOneInstance] @instanceName, @iMonitorID;
			FETCH NEXT FROM @instancesCursor INTO @iMonitorID, @instanceName, @connectString;
		END
		CLOSE @instancesCursor;
		DEALLOCATE @instancesCursor;
		IF (ISNULL(@skipCleanup, 0) = 0)
			EXEC [dbo].[dbHealthHistoryCleanup];
		IF (ISNULL(@skipCleanup, 0) = 0)
			EXEC [dbo].[dbHealthHistoryCleanupCacheHitRatio];
		IF (ISNULL(@skipCleanup, 0) = 0)
			EXEC [dbo].[dbHealthHistoryCleanupCPU];
		IF (ISNULL(@skipCleanup, 0) = 0)
			EXEC [dbo].[dbHealthHistoryCleanupPageLifeExpectancy];
		IF @loop <> 1
			WAITFOR DELAY '00:00:04';
		SET @loop = @loop - 1;
	END
	EXEC sp_releaseapplock @Resource = 'dbHealthHistoryMonitor', @DbPrincipal = 'public', @LockOwner = 'Session';
	IF CHARINDEX('Express Edition', @@version) = 0
		EXEC msdb.dbo.sp_purge_jobhistory @job_name = N'DBHealthMonitor';
END
-- DatabaseHealth
