-- Also records disk space (dbHealthDiskSpaceForOneInstance).
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitorOneInstance]
  @instanceName VARCHAR(1024),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	EXEC [dbo].[dbHealthWaitsForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthCpuForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthCacheHitRatioForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthPageLifeExpectancyForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthDiskSpaceForOneInstance] @instanceName, @iMonitorID;
END
-- DatabaseHealth
