-- What one query (by its text, in one database) of one monitored instance waited on in the last
-- 30 days, one row per wait type, longest first.
SELECT ISNULL(t.last_wait_type, '') AS WaitType,
       SUM(CAST(w.waittime AS BIGINT)) AS TotalWaitTime,
       COUNT(*) AS WaitCount
  FROM [dbo].[waitsNormalized] w WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
 INNER JOIN [dbo].[waitsQueries] q ON q.wqID = w.query
  LEFT JOIN [dbo].[waitsDBName] n ON n.dbnID = w.dbname
  LEFT JOIN [dbo].[waitsLastWaitType] t ON t.lwtID = w.last_wait_type
 WHERE LOWER(i.InstanceName) = LOWER(@instanceName)
   AND (@dbName IS NULL OR n.dbname = @dbName)
   AND q.query = @query
   AND w.logTime >= DATEADD(DAY, -30, GETDATE())
 GROUP BY t.last_wait_type
 ORDER BY TotalWaitTime DESC; -- DatabaseHealth
