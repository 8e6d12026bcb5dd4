-- Removes PageLifeExpectancy rows older than the retention days.
CREATE PROCEDURE [dbo].[dbHealthHistoryCleanupPageLifeExpectancy]
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @days AS INT;
	SELECT @days = CAST([Value] AS INT) FROM [dbo].[Settings] WHERE [Name] = 'HistoricRetentionDays';
	SET @days = ISNULL(@days, 365);
	DELETE TOP (10000) FROM [dbo].[PageLifeExpectancy] WHERE [logTime] < DATEADD(day, 0 - @days, getdate());
END
-- DatabaseHealth
