-- A failing collector is written to ErrorLog with the procedure name instead of stopping the pass.
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitorOneInstance]
  @instanceName VARCHAR(1024),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	BEGIN TRY
		EXEC [dbo].[dbHealthWaitsForOneInstance] @instanceName, @iMonitorID;
		EXEC [dbo].[dbHealthCpuForOneInstance] @instanceName, @iMonitorID;
		EXEC [dbo].[dbHealthCacheHitRatioForOneInstance] @instanceName, @iMonitorID;
		EXEC [dbo].[dbHealthPageLifeExpectancyForOneInstance] @instanceName, @iMonitorID;
		EXEC [dbo].[dbHealthDiskSpaceForOneInstance] @instanceName, @iMonitorID;
		EXEC [dbo].[dbHealthConnectionsForOneInstance] @instanceName, @iMonitorID;
		EXEC [dbo].[trackIoOverTimeForOneInstance] @instanceName, @iMonitorID;
	END TRY
	BEGIN CATCH
		INSERT INTO [dbo].[ErrorLog] ([logTime], [iMonitorID], [ErrorNumber], [ErrorMessage], [ProcName])
		VALUES (getdate(), @iMonitorID, ERROR_NUMBER(), ERROR_MESSAGE(), OBJECT_NAME(@@PROCID));
	END CATCH
END
-- DatabaseHealth
