-- Logical writes of the cached query plans, summed per user database: database_id, DatabaseName, LogicalWrites.
SELECT t.database_id,
       DB_NAME(t.database_id) AS DatabaseName,
       SUM(t.total_logical_writes) AS LogicalWrites
  FROM (SELECT CAST(epa.value AS INT) AS database_id,
               qs.total_logical_writes
          FROM sys.dm_exec_query_stats qs
         CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS epa
         WHERE epa.attribute = 'dbid') AS t
 WHERE t.database_id > 4
   AND DB_NAME(t.database_id) IS NOT NULL
 GROUP BY t.database_id
 ORDER BY LogicalWrites DESC; -- DatabaseHealth