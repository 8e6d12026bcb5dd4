-- CPU time (ms) of the cached plans per database, the database name and its share in percent.
WITH DB_CPU AS
(
    SELECT CAST(pa.value AS INT) AS DatabaseID,
           SUM(qs.total_worker_time) / 1000 AS CPU_ms
      FROM sys.dm_exec_query_stats qs WITH (NOLOCK)
     CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) pa
     WHERE pa.attribute = N'dbid'
     GROUP BY CAST(pa.value AS INT)
)
SELECT CPU_ms AS CPU,
       DB_NAME(DatabaseID) AS DatabaseName,
       CAST(ISNULL(CPU_ms * 100.0 / NULLIF(SUM(CPU_ms) OVER (), 0), 0) AS DECIMAL(5, 2)) AS CPUPercent
  FROM DB_CPU
 WHERE DatabaseID <> 32767
   AND DB_NAME(DatabaseID) IS NOT NULL
 ORDER BY CPU DESC
OPTION (RECOMPILE); -- DatabaseHealth
