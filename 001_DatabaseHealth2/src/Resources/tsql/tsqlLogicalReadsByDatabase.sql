-- Logical reads of the cached plans per database: id, name, reads.
SELECT CAST(pa.value AS INT) AS DatabaseID,
       DB_NAME(CAST(pa.value AS INT)) AS DatabaseName,
       SUM(qs.total_logical_reads) AS LogicalReads
  FROM sys.dm_exec_query_stats qs WITH (NOLOCK)
 CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) pa
 WHERE pa.attribute = N'dbid'
   AND DB_NAME(CAST(pa.value AS INT)) IS NOT NULL
 GROUP BY CAST(pa.value AS INT)
 ORDER BY LogicalReads DESC
OPTION (RECOMPILE); -- DatabaseHealth
