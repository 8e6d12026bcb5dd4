-- Removes waits older than 30 days.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanup]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SET @days = 30;
	DELETE FROM [dbo].[waits] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE FROM [dbo].[waitsNormalized] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
