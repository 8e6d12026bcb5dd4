-- Total wait time (ms) per day, every day from @strStartDate to @strEndDate (mm/dd/yyyy), for one
-- monitored instance; @dbName narrows it to one database, NULL takes them all.
DECLARE @startDate AS DATE;
DECLARE @endDate AS DATE;
SET @startDate = CONVERT(DATE, @strStartDate, 101);
SET @endDate = CONVERT(DATE, @strEndDate, 101);

WITH Days AS
(
    SELECT @startDate AS TheDate
     UNION ALL
    SELECT DATEADD(DAY, 1, TheDate) FROM Days WHERE TheDate < @endDate
)
SELECT CONVERT(VARCHAR(10), d.TheDate, 101) AS TheDay,
       ISNULL((SELECT SUM(CAST(w.waittime AS BIGINT))
                 FROM [dbo].[waitsNormalized] w WITH (NOLOCK)
                INNER JOIN [dbo].[instanceMonitor] i ON i.iMonitorID = w.iMonitorID
                 LEFT JOIN [dbo].[waitsDBName] n ON n.dbnID = w.dbname
                WHERE LOWER(i.InstanceName) = LOWER(@instanceName)
                  AND (@dbName IS NULL OR n.dbname = @dbName)
                  AND w.logTime >= d.TheDate
                  AND w.logTime < DATEADD(DAY, 1, d.TheDate)), 0) AS TotalWaitTime
  FROM Days d
 ORDER BY d.TheDate
OPTION (MAXRECURSION 1000); -- DatabaseHealth
