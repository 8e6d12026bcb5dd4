-- Hourly page life expectancy (seconds) of one monitored instance, from @strStartDate to the end
-- of @strEndDate (mm/dd/yyyy), oldest first.
DECLARE @startDate AS DATETIME;
DECLARE @endDate AS DATETIME;
SET @startDate = CONVERT(DATETIME, @strStartDate, 101);
SET @endDate = DATEADD(DAY, 1, CONVERT(DATETIME, @strEndDate, 101));

SELECT DATEADD(HOUR, DATEDIFF(HOUR, 0, p.logTime), 0) AS logTime,
       AVG(p.ple) AS ple
  FROM [dbo].[PageLifeExpectancy] p WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = p.iMonitorID
 WHERE LOWER(i.InstanceName) = LOWER(@instanceName)
   AND p.logTime >= @startDate
   AND p.logTime < @endDate
 GROUP BY DATEADD(HOUR, DATEDIFF(HOUR, 0, p.logTime), 0)
 ORDER BY logTime; -- DatabaseHealth
