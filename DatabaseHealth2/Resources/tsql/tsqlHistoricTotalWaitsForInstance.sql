-- Total wait time (ms) recorded in the historic database for one monitored instance.
SELECT ISNULL(SUM(CAST(w.waittime AS BIGINT)), 0) AS TotalWaitTime
  FROM [dbo].[waitsNormalized] w WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
 WHERE LOWER(i.InstanceName) = LOWER(@instanceName); -- DatabaseHealth
