-- Records the number of connections to one instance into [Connections].
CREATE PROCEDURE [dbo].[dbHealthConnectionsForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @thisServerName AS VARCHAR(1024);
	SELECT @thisServerName = CONVERT(VARCHAR(1024), SERVERPROPERTY('servername'));
	IF UPPER(@thisServerName) = UPPER(@LinkedServer)
	BEGIN
		INSERT INTO [dbo].[Connections] ([logTime], [iMonitorID], [connections])
		SELECT getdate(), @iMonitorID, x.* FROM (SELECT COUNT(*) AS connections FROM sys.dm_exec_connections) x;
	END
	ELSE
	BEGIN
		DECLARE @sql AS NVARCHAR(MAX);
		SET @sql = N'INSERT INTO [dbo].[Connections] ([logTime], [iMonitorID], [connections])
		SELECT getdate(), @iMonitorID, x.* FROM OPENQUERY(' + QUOTENAME(@LinkedServer) + N', ''SELECT COUNT(*) AS connections FROM sys.dm_exec_connections'') x;';
		EXEC sp_executesql @sql, N'@iMonitorID INT', @iMonitorID = @iMonitorID;
	END
END
-- DatabaseHealth
