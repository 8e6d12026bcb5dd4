-- Larger batches (100000 rows).
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupCPU]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SELECT @days = CAST([Value] AS INT) FROM [dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays';
	SET @days = ISNULL(@days, 365);
	DELETE TOP (100000) FROM [dbo].[CPU] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
