-- Also removes old Connections rows.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanup]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SELECT @days = CAST([Value] AS INT) FROM [dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays';
	SET @days = ISNULL(@days, 365);
	DELETE TOP (10000) FROM [dbo].[waits] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) FROM [dbo].[waitsNormalized] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
	DELETE TOP (10000) FROM [dbo].[Connections] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
