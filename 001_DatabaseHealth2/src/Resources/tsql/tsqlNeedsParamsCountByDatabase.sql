-- The queries needing parameters (see tsqlNeedsParamsCount) counted per database.
SELECT COUNT(1) AS NumQueries,
       DB_NAME(q.DatabaseID) AS DatabaseName
  FROM (SELECT CAST(pa.value AS INT) AS DatabaseID, qs.query_hash
          FROM sys.dm_exec_query_stats qs WITH (NOLOCK)
         INNER JOIN sys.dm_exec_cached_plans cp WITH (NOLOCK) ON cp.plan_handle = qs.plan_handle
         CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) pa
         WHERE cp.objtype = 'Adhoc'
           AND pa.attribute = N'dbid'
         GROUP BY CAST(pa.value AS INT), qs.query_hash
        HAVING COUNT(DISTINCT qs.plan_handle) > 1) AS q
 WHERE DB_NAME(q.DatabaseID) IS NOT NULL
 GROUP BY q.DatabaseID
 ORDER BY NumQueries DESC; -- DatabaseHealth
