-- Ad hoc queries cached more than once with only their literal values differing (same
-- query_hash), that is queries that would share one plan if they took parameters.
SELECT CONVERT(CHAR(5), GETDATE(), 108) AS RecordTime,
       COUNT(1) AS numNeedingParams
  FROM (SELECT qs.query_hash
          FROM sys.dm_exec_query_stats qs WITH (NOLOCK)
         INNER JOIN sys.dm_exec_cached_plans cp WITH (NOLOCK) ON cp.plan_handle = qs.plan_handle
         WHERE cp.objtype = 'Adhoc'
         GROUP BY qs.query_hash
        HAVING COUNT(DISTINCT qs.plan_handle) > 1) AS q; -- DatabaseHealth
