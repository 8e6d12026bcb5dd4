-- Also records the cache hit ratio (dbHealthCacheHitRatioForOneInstance).
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitorOneInstance]
  @instanceName VARCHAR(1024),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	EXEC [dbo].[dbHealthWaitsForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthCpuForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthCacheHitRatioForOneInstance] @instanceName, @iMonitorID;
END
-- DatabaseHealth
