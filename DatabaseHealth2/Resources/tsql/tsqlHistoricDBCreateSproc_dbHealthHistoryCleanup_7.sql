-- Also removes old trackingOverTime rows.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanup]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SELECT @days = CAST([Value] AS INT) FROM [dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays';
	SET @days = ISNULL(@days, 365);
	DELETE TOP (10000) FROM [dbo].[waits] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (100000) FROM [dbo].[waitsNormalized] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) w
	  FROM [dbo].[waitsNormalized] w
	  LEFT JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
	 WHERE i.iMonitorID IS NULL;
	DELETE TOP (10000) FROM [dbo].[Connections] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) FROM [dbo].[DiskSpace] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) FROM [dbo].[blockingOverTime] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) FROM [dbo].[trackingOverTime] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
