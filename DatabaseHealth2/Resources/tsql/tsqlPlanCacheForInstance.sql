-- Plan cache hit ratio of the whole instance, in percent.
SELECT CONVERT(CHAR(5), GETDATE(), 108) AS RecordTime,
       CAST(CASE WHEN b.cntr_value = 0 THEN 0
                 ELSE 100.0 * v.cntr_value / b.cntr_value
            END AS DECIMAL(5, 1)) AS PlanCacheHitRatio
  FROM sys.dm_os_performance_counters v WITH (NOLOCK)
 INNER JOIN sys.dm_os_performance_counters b WITH (NOLOCK)
    ON b.object_name = v.object_name
   AND b.instance_name = v.instance_name
   AND b.counter_name = 'Cache Hit Ratio Base'
 WHERE v.object_name LIKE '%:Plan Cache%'
   AND v.counter_name = 'Cache Hit Ratio'
   AND v.instance_name = '_Total'; -- DatabaseHealth
