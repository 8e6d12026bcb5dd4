-- Runs every cleanup in turn, at most once every 10 minutes (kept in Settings as LastCleanup).
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupAll]
AS
BEGIN
	SET NOCOUNT ON;
	IF EXISTS (SELECT 1 FROM [dbo].[Settings] WHERE [Name] = 'LastCleanup'
	           AND CONVERT(DATETIME, [Value], 121) > DATEADD(minute, -10, getdate()))
		RETURN;
	DELETE FROM [dbo].[Settings] WHERE [Name] = 'LastCleanup';
	INSERT INTO [dbo].[Settings] ([Name], [Value]) VALUES ('LastCleanup', CONVERT(VARCHAR(30), getdate(), 121));
	EXEC [dbo].[dbHealthHistoryCleanup];
	EXEC [dbo].[dbHealthHistoryCleanupCacheHitRatio];
	EXEC [dbo].[dbHealthHistoryCleanupCPU];
	EXEC [dbo].[dbHealthHistoryCleanupPageLifeExpectancy];
END
-- DatabaseHealth
