-- Hourly plan cache hit ratio (percent) of one database on one monitored instance, from
-- @strStartDate to the end of @strEndDate (mm/dd/yyyy), oldest first. CacheHitRatio keeps the
-- database by its database_id, found here by name.
DECLARE @startDate AS DATETIME;
DECLARE @endDate AS DATETIME;
SET @startDate = CONVERT(DATETIME, @strStartDate, 101);
SET @endDate = DATEADD(DAY, 1, CONVERT(DATETIME, @strEndDate, 101));

SELECT DATEADD(HOUR, DATEDIFF(HOUR, 0, c.logTime), 0) AS logTime,
       AVG(CAST(c.HitRatio AS FLOAT)) AS HitRatio
  FROM [dbo].[CacheHitRatio] c WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = c.iMonitorID
 WHERE LOWER(i.InstanceName) = LOWER(@instanceName)
   AND c.dbname = DB_ID(@dbName)
   AND c.logTime >= @startDate
   AND c.logTime < @endDate
 GROUP BY DATEADD(HOUR, DATEDIFF(HOUR, 0, c.logTime), 0)
 ORDER BY logTime; -- DatabaseHealth
