-- Removes old CacheHitRatio rows in batches of 10000.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupCacheHitRatio]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SET @days = 30;
	DELETE TOP (10000) FROM [dbo].[CacheHitRatio] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
