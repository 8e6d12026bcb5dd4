-- Buffer cache hit ratio in percent (0 to 100) now, from the Buffer Manager counters (the ratio
-- is the server's: SQL Server keeps none per database), with the time of reading as hh:mm:ss.
-- 100 while the base counter is 0. Needs VIEW SERVER STATE.
SELECT CONVERT(VARCHAR(8), GETDATE(), 108) AS RecordTime,
       CAST(ISNULL(100.0 * r.cntr_value / NULLIF(b.cntr_value, 0), 100) AS DECIMAL(7, 3)) AS CounterValueRatio
  FROM sys.dm_os_performance_counters AS r
 INNER JOIN sys.dm_os_performance_counters AS b ON b.[object_name] = r.[object_name]
 WHERE r.[object_name] LIKE '%Buffer Manager%'
   AND r.counter_name = 'Buffer cache hit ratio'
   AND b.counter_name = 'Buffer cache hit ratio base';  -- DatabaseHealth
