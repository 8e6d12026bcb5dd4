-- Page writes since the instance started (the counter is cumulative; the caller takes the rate).
SELECT CONVERT(CHAR(5), GETDATE(), 108) AS RecordTime,
       cntr_value AS Writes
  FROM sys.dm_os_performance_counters WITH (NOLOCK)
 WHERE object_name LIKE '%Buffer Manager%'
   AND counter_name = 'Page writes/sec'; -- DatabaseHealth
