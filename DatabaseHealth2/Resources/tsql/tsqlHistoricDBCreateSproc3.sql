-- Runs one monitoring pass (dbHealthHistoryMonitorOneInstance) for every monitored instance,
-- adding a linked server for a remote instance first.
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitor]
AS
BEGIN
	SET NOCOUNT ON;
	BEGIN
		DECLARE @iMonitorID AS INT;
		DECLARE @instanceName AS VARCHAR(1024);
		DECLARE @connectString AS VARCHAR(1024);
		DECLARE @instancesCursor AS CURSOR;
		SET @instancesCursor = CURSOR FOR
		SELECT [iMonitorID], [InstanceName], [ConnectString]
		  FROM [dbo].[instanceMonitor];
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

	END
END
-- DatabaseHealth
