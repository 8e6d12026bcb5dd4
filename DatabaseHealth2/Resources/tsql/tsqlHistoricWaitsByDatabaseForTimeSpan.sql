-- Historic wait time (ms) per database for one monitored instance from @strStartDate to @strEndDate
-- (mm/dd/yyyy, optionally with a time), largest first: the total, then the database name. Filters
-- and skipped wait types as in the waits by query.
DECLARE @startDate AS DATETIME;
DECLARE @endDate AS DATETIME;
SET @startDate = CONVERT(DATETIME, @strStartDate, 101);
SET @endDate = CONVERT(DATETIME, @strEndDate, 101);

SELECT SUM(CAST(w.waittime AS BIGINT)) AS TotalWaitTime,
       ISNULL(n.dbname, '') AS DatabaseName
  FROM [dbo].[waitsNormalized] w WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
  LEFT JOIN [dbo].[waitsDBName] n ON n.dbnID = w.dbname
  LEFT JOIN [dbo].[waitsLoginName] l ON l.wlnID = w.loginname
  LEFT JOIN [dbo].[waitsHostName] h ON h.hnID = w.hostname
  LEFT JOIN [dbo].[waitsLastWaitType] t ON t.lwtID = w.last_wait_type
 WHERE LOWER(i.InstanceName) = LOWER(@instanceName)
   AND w.logTime >= @startDate
   AND w.logTime < @endDate
   AND (@dbName IS NULL OR n.dbname = @dbName)
   AND (@loginName IS NULL OR l.loginname = @loginName)
   AND (@hostName IS NULL OR h.hostname = @hostName)
   AND ISNULL(t.last_wait_type, '') NOT IN (%%SKIP_WAITS_LIST%%)
   AND ISNULL(t.last_wait_type, '') NOT IN (SELECT iw.IgnoreWaitType FROM [dbo].[ignoreWaitTypes] iw WHERE iw.iMonitorID = w.iMonitorID)
 GROUP BY n.dbname
 ORDER BY TotalWaitTime DESC; -- DatabaseHealth
