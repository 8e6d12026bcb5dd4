-- Removes CacheHitRatio rows older than 30 days.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupCacheHitRatio]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SET @days = 30;
	DELETE FROM [dbo].[CacheHitRatio] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
