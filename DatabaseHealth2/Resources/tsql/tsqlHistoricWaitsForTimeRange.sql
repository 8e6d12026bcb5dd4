-- Historic waits by query from @strStartDate to @strEndDate (mm/dd/yyyy, optionally with a time)
-- for one monitored instance, longest first: the query text, its total wait time (ms) and its
-- database. @dbName, @loginName and @hostName narrow it when not NULL; the wait types in
-- %%SKIP_WAITS_LIST%% and those the instance ignores (ignoreWaitTypes) are left out.
DECLARE @startDate AS DATETIME;
DECLARE @endDate AS DATETIME;
SET @startDate = CONVERT(DATETIME, @strStartDate, 101);
SET @endDate = CONVERT(DATETIME, @strEndDate, 101);

SELECT TOP 100 q.query AS QueryText,
       SUM(CAST(w.waittime AS BIGINT)) AS TotalWaitTime,
       ISNULL(n.dbname, '') AS DatabaseName
  FROM [dbo].[waitsNormalized] w WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
 INNER JOIN [dbo].[waitsQueries] q ON q.wqID = w.query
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
 GROUP BY q.query, n.dbname
 ORDER BY TotalWaitTime DESC; -- DatabaseHealth
