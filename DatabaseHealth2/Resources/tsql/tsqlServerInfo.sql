-- Server information; needs VIEW SERVER STATE, so it fails for a login without it.
SELECT SERVERPROPERTY('MachineName') AS MachineName,
       SERVERPROPERTY('ServerName') AS ServerName,
       SERVERPROPERTY('Edition') AS Edition,
       SERVERPROPERTY('ProductVersion') AS ProductVersion,
       SERVERPROPERTY('ProductLevel') AS ProductLevel,
       sqlserver_start_time AS StartTime,
       cpu_count AS CpuCount
  FROM sys.dm_os_sys_info;  -- DatabaseHealth
