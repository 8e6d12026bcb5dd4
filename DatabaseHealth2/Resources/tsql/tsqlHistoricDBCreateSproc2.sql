-- One monitoring pass for one instance: records its waits.
CREATE PROCEDURE [dbo].[dbHealthHistoryMonitorOneInstance]
  @instanceName VARCHAR(1024),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	EXEC [dbo].[dbHealthWaitsForOneInstance] @instanceName, @iMonitorID;
END
-- DatabaseHealth
