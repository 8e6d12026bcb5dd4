-- CPU time of the cached plans by database, largest first: CPU (ms of worker time), the database
-- name and its share of the CPU of all listed databases in percent (0 when there is none).
-- Needs VIEW SERVER STATE. Plans of the resource database (32767) and of dropped databases are
-- left out.
WITH DatabaseCpu AS
(
    SELECT CONVERT(INT, pa.value) AS DatabaseID,
           SUM(qs.total_worker_time) / 1000 AS CpuMs
      FROM sys.dm_exec_query_stats AS qs WITH (NOLOCK)
     CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS pa
     WHERE pa.attribute = N'dbid'
     GROUP BY CONVERT(INT, pa.value)
)
SELECT CpuMs AS CPU,
       DB_NAME(DatabaseID) AS DatabaseName,
       CAST(ISNULL(CpuMs * 100.0 / NULLIF(SUM(CpuMs) OVER (), 0), 0) AS DECIMAL(5, 2)) AS CPUPercent
  FROM DatabaseCpu
 WHERE DatabaseID <> 32767
   AND DB_NAME(DatabaseID) IS NOT NULL
 ORDER BY CpuMs DESC;  -- DatabaseHealth
