-- When the instance started and how many minutes it has been up since.
SELECT sqlserver_start_time AS StartTime,
       DATEDIFF(MINUTE, sqlserver_start_time, GETDATE()) AS UptimeMinutes
  FROM sys.dm_os_sys_info;  -- DatabaseHealth
