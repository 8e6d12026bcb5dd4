-- Logical reads of the cached query plans, summed per database: database_id, DatabaseName, LogicalReads.
SELECT t.database_id,
       DB_NAME(t.database_id) AS DatabaseName,
       SUM(t.total_logical_reads) AS LogicalReads
  FROM (SELECT CAST(epa.value AS INT) AS database_id,
               qs.total_logical_reads
          FROM sys.dm_exec_query_stats qs
         CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS epa
         WHERE epa.attribute = 'dbid') AS t
 WHERE DB_NAME(t.database_id) IS NOT NULL
 GROUP BY t.database_id
 ORDER BY LogicalReads DESC; -- DatabaseHealth