-- Records the idle and SQL Server CPU percent of one instance into [CPU]; a failure is written to
-- the new ErrorLog table.
CREATE PROCEDURE [dbo].[dbHealthCpuForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	BEGIN TRY
		DECLARE @thisServerName AS VARCHAR(1024);
		SELECT @thisServerName = CONVERT(VARCHAR(1024), SERVERPROPERTY('servername'));
		IF UPPER(@thisServerName) = UPPER(@LinkedServer)
		BEGIN
			INSERT INTO [dbo].[CPU] ([logTime], [iMonitorID], [IdleCpu], [SqlCpu])
			SELECT getdate(), @iMonitorID, x.* FROM (SELECT TOP 1
		record.value('(./Record/SchedulerMonitorEvent/SystemHealth/SystemIdle)[1]', 'int') AS IdleCpu,
		record.value('(./Record/SchedulerMonitorEvent/SystemHealth/ProcessUtilization)[1]', 'int') AS SqlCpu
	  FROM (SELECT [timestamp], CONVERT(XML, record) AS record
	          FROM sys.dm_os_ring_buffers
	         WHERE ring_buffer_type = 'RING_BUFFER_SCHEDULER_MONITOR' AND record LIKE '%<SystemHealth>%') AS rb
	 ORDER BY [timestamp] DESC) x;
		END
		ELSE
		BEGIN
			DECLARE @sql AS NVARCHAR(MAX);
			SET @sql = N'INSERT INTO [dbo].[CPU] ([logTime], [iMonitorID], [IdleCpu], [SqlCpu])
			SELECT getdate(), @iMonitorID, x.* FROM OPENQUERY(' + QUOTENAME(@LinkedServer) + N', ''SELECT TOP 1
		record.value(''''(./Record/SchedulerMonitorEvent/SystemHealth/SystemIdle)[1]'''', ''''int'''') AS IdleCpu,
		record.value(''''(./Record/SchedulerMonitorEvent/SystemHealth/ProcessUtilization)[1]'''', ''''int'''') AS SqlCpu
	  FROM (SELECT [timestamp], CONVERT(XML, record) AS record
	          FROM sys.dm_os_ring_buffers
	         WHERE ring_buffer_type = ''''RING_BUFFER_SCHEDULER_MONITOR'''' AND record LIKE ''''%<SystemHealth>%'''') AS rb
	 ORDER BY [timestamp] DESC'') x;';
			EXEC sp_executesql @sql, N'@iMonitorID INT', @iMonitorID = @iMonitorID;
		END
	END TRY
	BEGIN CATCH
		INSERT INTO [dbo].[ErrorLog] ([logTime], [iMonitorID], [ErrorNumber], [ErrorMessage])
		VALUES (getdate(), @iMonitorID, ERROR_NUMBER(), ERROR_MESSAGE());
	END CATCH
END
-- DatabaseHealth
