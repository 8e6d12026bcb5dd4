-- Removes old waits in batches of 10000 rows.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanup]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SET @days = 30;
	DELETE TOP (10000) FROM [dbo].[waits] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) FROM [dbo].[waitsNormalized] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
