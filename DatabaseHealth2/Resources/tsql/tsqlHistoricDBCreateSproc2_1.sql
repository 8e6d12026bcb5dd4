-- Also records CPU (dbHealthCpuForOneInstance, CPU table).
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitorOneInstance]
  @instanceName VARCHAR(1024),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	EXEC [dbo].[dbHealthWaitsForOneInstance] @instanceName, @iMonitorID;
	EXEC [dbo].[dbHealthCpuForOneInstance] @instanceName, @iMonitorID;
END
-- DatabaseHealth
