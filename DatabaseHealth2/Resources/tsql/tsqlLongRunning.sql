-- The statements of the current database with the most total run time, read by position:
-- total run time (ms), total CPU time (ms), statement text, times run, longest run (ms) and
-- average run (ms). The caller puts "use [database];" in front.
SELECT TOP 50
       CAST(qs.total_elapsed_time / 1000 AS BIGINT) AS TotalRunTimeMs,
       CAST(qs.total_worker_time / 1000 AS BIGINT) AS TotalCpuTimeMs,
       SUBSTRING(st.text, (qs.statement_start_offset / 2) + 1,
                 ((CASE qs.statement_end_offset WHEN -1 THEN DATALENGTH(st.text) ELSE qs.statement_end_offset END
                   - qs.statement_start_offset) / 2) + 1) AS QueryText,
       qs.execution_count AS TimesRun,
       CAST(qs.max_elapsed_time / 1000 AS BIGINT) AS LongestRunMs,
       CAST(qs.total_elapsed_time / 1000 / qs.execution_count AS BIGINT) AS AverageRunMs
  FROM sys.dm_exec_query_stats AS qs
 CROSS APPLY sys.dm_exec_sql_text(qs.sql_handle) AS st
 CROSS APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS pa
 WHERE pa.attribute = N'dbid'
   AND CONVERT(INT, pa.value) = DB_ID()
   AND st.text NOT LIKE '%-- DatabaseHealth%'
 ORDER BY qs.total_elapsed_time DESC; -- DatabaseHealth
