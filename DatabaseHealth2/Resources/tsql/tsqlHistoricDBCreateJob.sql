-- SQL Agent job that runs the monitor every minute (skipped on Express, which has no agent).
IF CHARINDEX('Express Edition', @@version) = 0
   AND NOT EXISTS (SELECT 1 FROM msdb.dbo.sysjobs WHERE name = N'DBHealthMonitor')
BEGIN
	DECLARE @jobId BINARY(16);
	EXEC msdb.dbo.sp_add_job @job_name = N'DBHealthMonitor', @enabled = 1, @job_id = @jobId OUTPUT;
	EXEC msdb.dbo.sp_add_jobstep @job_id = @jobId, @step_name = N'Monitor', @subsystem = N'TSQL',
		@database_name = N'DBHealthHistory', @command = N'EXEC [dbo].[dbHealthHistoryMonitor];';
	EXEC msdb.dbo.sp_add_jobschedule @job_id = @jobId, @name = N'DBHealthMonitor every minute',
		@freq_type = 4, @freq_interval = 1, @freq_subday_type = 4, @freq_subday_interval = 1;
	EXEC msdb.dbo.sp_add_jobserver @job_id = @jobId, @server_name = N'(local)';
END
-- DatabaseHealth
