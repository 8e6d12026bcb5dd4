-- Records the cache hit ratio of each database of one instance into [CacheHitRatio] (dbname is the
-- database id), at most once every 5 minutes.
CREATE PROCEDURE [dbo].[dbHealthCacheHitRatioForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	IF EXISTS (SELECT 1 FROM [dbo].[CacheHitRatio] WHERE [iMonitorID] = @iMonitorID AND [logTime] > DATEADD(minute, -5, getdate()))
		RETURN;
	DECLARE @thisServerName AS VARCHAR(1024);
	SELECT @thisServerName = CONVERT(VARCHAR(1024), SERVERPROPERTY('servername'));
	IF UPPER(@thisServerName) = UPPER(@LinkedServer)
	BEGIN
		INSERT INTO [dbo].[CacheHitRatio] ([logTime], [iMonitorID], [dbname], [HitRatio])
		SELECT getdate(), @iMonitorID, x.* FROM (SELECT d.database_id AS dbname,
	CAST(CASE WHEN b.cntr_value = 0 THEN 100 ELSE 100.0 * a.cntr_value / b.cntr_value END AS smallint) AS HitRatio
  FROM sys.dm_os_performance_counters a
 INNER JOIN sys.dm_os_performance_counters b ON a.object_name = b.object_name AND a.instance_name = b.instance_name
 INNER JOIN sys.databases d ON d.name = RTRIM(a.instance_name)
 WHERE a.counter_name = 'Log Cache Hit Ratio' AND b.counter_name = 'Log Cache Hit Ratio Base') x;
	END
	ELSE
	BEGIN
		DECLARE @sql AS NVARCHAR(MAX);
		SET @sql = N'INSERT INTO [dbo].[CacheHitRatio] ([logTime], [iMonitorID], [dbname], [HitRatio])
		SELECT getdate(), @iMonitorID, x.* FROM OPENQUERY(' + QUOTENAME(@LinkedServer) + N', ''SELECT d.database_id AS dbname,
	CAST(CASE WHEN b.cntr_value = 0 THEN 100 ELSE 100.0 * a.cntr_value / b.cntr_value END AS smallint) AS HitRatio
  FROM sys.dm_os_performance_counters a
 INNER JOIN sys.dm_os_performance_counters b ON a.object_name = b.object_name AND a.instance_name = b.instance_name
 INNER JOIN sys.databases d ON d.name = RTRIM(a.instance_name)
 WHERE a.counter_name = ''''Log Cache Hit Ratio'''' AND b.counter_name = ''''Log Cache Hit Ratio Base'''''') x;';
		EXEC sp_executesql @sql, N'@iMonitorID INT', @iMonitorID = @iMonitorID;
	END
END
-- DatabaseHealth
