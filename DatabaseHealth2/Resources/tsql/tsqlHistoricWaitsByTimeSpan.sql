-- Historic wait time (ms) for one monitored instance in steps of %%TIMEFRAME%% from @strStartDate
-- to @strEndDate (mm/dd/yyyy, optionally with a time): one row per step, empty steps as 0, each
-- labelled "mm/dd/yyyy h:mm:ss AM". Filters and skipped wait types as in the waits by query.
DECLARE @startDate AS DATETIME;
DECLARE @endDate AS DATETIME;
SET @startDate = CONVERT(DATETIME, @strStartDate, 101);
SET @endDate = CONVERT(DATETIME, @strEndDate, 101);

WITH Calendar AS
(
    SELECT @startDate AS CalendarDate
     UNION ALL
    SELECT DATEADD(%%TIMEFRAME%%, 1, CalendarDate)
      FROM Calendar
     WHERE DATEADD(%%TIMEFRAME%%, 1, CalendarDate) < @endDate
),
Slots AS
(
    SELECT CalendarDate, DATEADD(%%TIMEFRAME%%, 1, CalendarDate) AS NextDate
      FROM Calendar
),
Waits AS
(
    SELECT w.logTime, CAST(w.waittime AS BIGINT) AS waittime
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
)
SELECT FORMAT(c.CalendarDate, 'MM/dd/yyyy h:mm:ss tt', 'en-US') AS TimeSlot,
       ISNULL(SUM(wt.waittime), 0) AS TotalWaitTime
  FROM Slots c
  LEFT JOIN Waits wt ON wt.logTime >= c.CalendarDate AND wt.logTime < c.NextDate
 GROUP BY c.CalendarDate
 ORDER BY c.CalendarDate
OPTION (MAXRECURSION 0); -- DatabaseHealth
