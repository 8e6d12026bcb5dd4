-- Ad hoc statements cached more than once with the same shape (query_hash) but different literals,
-- counted per database: numNeedingParams, DatabaseName.
;WITH adhocStatements AS
(
    SELECT CAST(epa.value AS INT) AS dbid,
           qs.query_hash
      FROM sys.dm_exec_query_stats qs
     INNER JOIN sys.dm_exec_cached_plans cp ON cp.plan_handle = qs.plan_handle
     CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS epa
     CROSS APPLY sys.dm_exec_sql_text(qs.sql_handle) AS st
     WHERE cp.objtype = 'Adhoc'
       AND epa.attribute = 'dbid'
       AND st.text NOT LIKE '%-- DatabaseHealth%'
),
repeatedShapes AS
(
    SELECT dbid, query_hash
      FROM adhocStatements
     GROUP BY dbid, query_hash
    HAVING COUNT(1) > 1
)
SELECT COUNT(1) AS numNeedingParams,
       DB_NAME(dbid) AS DatabaseName
  FROM repeatedShapes
 WHERE DB_NAME(dbid) IS NOT NULL
 GROUP BY dbid
 ORDER BY numNeedingParams DESC; -- DatabaseHealth