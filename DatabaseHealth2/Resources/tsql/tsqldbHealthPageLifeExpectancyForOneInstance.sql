-- Records the page life expectancy (seconds) of one instance into [PageLifeExpectancy], at most
-- once a minute.
CREATE PROCEDURE [dbo].[dbHealthPageLifeExpectancyForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	IF EXISTS (SELECT 1 FROM [dbo].[PageLifeExpectancy] WHERE [iMonitorID] = @iMonitorID AND [logTime] > DATEADD(minute, -1, getdate()))
		RETURN;
	DECLARE @thisServerName AS VARCHAR(1024);
	SELECT @thisServerName = CONVERT(VARCHAR(1024), SERVERPROPERTY('servername'));
	IF UPPER(@thisServerName) = UPPER(@LinkedServer)
	BEGIN
		INSERT INTO [dbo].[PageLifeExpectancy] ([logTime], [iMonitorID], [ple])
		SELECT getdate(), @iMonitorID, x.* FROM (SELECT TOP 1 cntr_value AS ple FROM sys.dm_os_performance_counters
 WHERE counter_name = 'Page life expectancy' AND object_name LIKE '%Buffer Manager%') x;
	END
	ELSE
	BEGIN
		DECLARE @sql AS NVARCHAR(MAX);
		SET @sql = N'INSERT INTO [dbo].[PageLifeExpectancy] ([logTime], [iMonitorID], [ple])
		SELECT getdate(), @iMonitorID, x.* FROM OPENQUERY(' + QUOTENAME(@LinkedServer) + N', ''SELECT TOP 1 cntr_value AS ple FROM sys.dm_os_performance_counters
 WHERE counter_name = ''''Page life expectancy'''' AND object_name LIKE ''''%Buffer Manager%'''''') x;';
		EXEC sp_executesql @sql, N'@iMonitorID INT', @iMonitorID = @iMonitorID;
	END
END
-- DatabaseHealth
