-- Also removes rows of instances no longer monitored.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupCacheHitRatio]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SELECT @days = CAST([Value] AS INT) FROM [dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays';
	SET @days = ISNULL(@days, 365);
	DELETE TOP (10000) FROM [dbo].[CacheHitRatio] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) c FROM [dbo].[CacheHitRatio] c
	  LEFT JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = c.iMonitorID
	 WHERE i.iMonitorID IS NULL;
END
-- DatabaseHealth
