-- Waits since the last restart (or clear) by type, idle and background waits left out:
-- WaitType, WaitSeconds, WaitCount, Percentage (of the waits listed).
;WITH waits AS
(
    SELECT wait_type,
           wait_time_ms,
           waiting_tasks_count
      FROM sys.dm_os_wait_stats
     WHERE wait_time_ms > 0
       AND wait_type NOT LIKE 'SLEEP%'
       AND wait_type NOT LIKE 'BROKER%'
       AND wait_type NOT LIKE 'XE%'
       AND wait_type NOT LIKE 'HADR%'
       AND wait_type NOT LIKE 'PREEMPTIVE_XE%'
       AND wait_type NOT LIKE 'QDS%'
       AND wait_type NOT IN ('CHECKPOINT_QUEUE', 'CLR_AUTO_EVENT', 'CLR_MANUAL_EVENT', 'CLR_SEMAPHORE',
                             'DBMIRROR_DBM_EVENT', 'DBMIRROR_EVENTS_QUEUE', 'DBMIRROR_WORKER_QUEUE',
                             'DBMIRRORING_CMD', 'DIRTY_PAGE_POLL', 'DISPATCHER_QUEUE_SEMAPHORE',
                             'FT_IFTS_SCHEDULER_IDLE_WAIT', 'FT_IFTSHC_MUTEX', 'KSOURCE_WAKEUP',
                             'LAZYWRITER_SLEEP', 'LOGMGR_QUEUE', 'ONDEMAND_TASK_QUEUE',
                             'PWAIT_ALL_COMPONENTS_INITIALIZED', 'REQUEST_FOR_DEADLOCK_SEARCH',
                             'RESOURCE_QUEUE', 'SERVER_IDLE_CHECK', 'SNI_HTTP_ACCEPT',
                             'SP_SERVER_DIAGNOSTICS_SLEEP', 'SQLTRACE_BUFFER_FLUSH',
                             'SQLTRACE_INCREMENTAL_FLUSH_SLEEP', 'SQLTRACE_WAIT_ENTRIES',
                             'WAIT_FOR_RESULTS', 'WAITFOR', 'WAITFOR_TASKSHUTDOWN',
                             'WAIT_XTP_HOST_WAIT', 'WAIT_XTP_OFFLINE_CKPT_NEW_LOG',
                             'WAIT_XTP_CKPT_CLOSE', 'XE_DISPATCHER_JOIN', 'XE_DISPATCHER_WAIT',
                             'XE_TIMER_EVENT')
)
SELECT wait_type AS WaitType,
       CAST(wait_time_ms / 1000.0 AS DECIMAL(18, 1)) AS WaitSeconds,
       waiting_tasks_count AS WaitCount,
       CAST(100.0 * wait_time_ms / SUM(wait_time_ms) OVER () AS DECIMAL(5, 2)) AS Percentage
  FROM waits
 ORDER BY wait_time_ms DESC; -- DatabaseHealth