-- The cached plans of the current database whose text matches @queryToFind (a LIKE pattern with
-- \ as its escape character), largest first: size in bytes, query text.
SELECT cp.size_in_bytes AS SizeInBytes,
       st.text AS QueryText
  FROM sys.dm_exec_cached_plans AS cp
 CROSS APPLY sys.dm_exec_sql_text(cp.plan_handle) AS st
 CROSS APPLY sys.dm_exec_plan_attributes(cp.plan_handle) AS pa
 WHERE cp.objtype NOT IN (N'Proc', N'Trigger')
   AND pa.attribute = N'dbid'
   AND CONVERT(INT, pa.value) = DB_ID()
   AND st.text LIKE @queryToFind ESCAPE '\'
   AND st.text NOT LIKE '%-- DatabaseHealth%'
 ORDER BY cp.size_in_bytes DESC; -- DatabaseHealth
