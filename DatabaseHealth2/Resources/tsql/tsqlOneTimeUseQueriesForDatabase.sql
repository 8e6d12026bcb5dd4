-- Ad hoc and prepared plans of the current database that were used only once, largest first,
-- read by position: object type, use count, size (KB) and query text.
SELECT TOP 300
       cp.objtype AS ObjectType,
       cp.usecounts AS UseCount,
       cp.size_in_bytes / 1024 AS SizeKB,
       st.text AS QueryText
  FROM sys.dm_exec_cached_plans AS cp
 CROSS APPLY sys.dm_exec_sql_text(cp.plan_handle) AS st
 CROSS APPLY sys.dm_exec_plan_attributes(cp.plan_handle) AS pa
 WHERE cp.usecounts = 1
   AND cp.cacheobjtype = N'Compiled Plan'
   AND cp.objtype IN (N'Adhoc', N'Prepared')
   AND pa.attribute = N'dbid'
   AND CONVERT(INT, pa.value) = DB_ID()
   AND st.text NOT LIKE '%-- DatabaseHealth%'
 ORDER BY cp.size_in_bytes DESC; -- DatabaseHealth
