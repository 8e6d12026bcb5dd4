-- Runs every cleanup in turn.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupAll]
AS
BEGIN
	SET NOCOUNT ON;
	EXEC [dbo].[dbHealthHistoryCleanup];
	EXEC [dbo].[dbHealthHistoryCleanupCacheHitRatio];
	EXEC [dbo].[dbHealthHistoryCleanupCPU];
	EXEC [dbo].[dbHealthHistoryCleanupPageLifeExpectancy];
END
-- DatabaseHealth
