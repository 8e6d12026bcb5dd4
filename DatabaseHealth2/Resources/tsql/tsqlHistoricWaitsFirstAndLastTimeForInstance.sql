-- The latest and the earliest wait sample the history database holds for one monitored instance,
-- in that order.
SELECT MAX(w.logTime) AS LastTime,
       MIN(w.logTime) AS FirstTime
  FROM [dbo].[waitsNormalized] w WITH (NOLOCK)
 INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
 WHERE LOWER(i.InstanceName) = LOWER(@instanceName)
HAVING COUNT(*) > 0; -- DatabaseHealth
