-- Counts user sessions only, at most once a minute; a failure is written to ErrorLog.
CREATE PROCEDURE [dbo].[dbHealthConnectionsForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	IF EXISTS (SELECT 1 FROM [dbo].[Connections] WHERE [iMonitorID] = @iMonitorID AND [logTime] > DATEADD(minute, -1, getdate()))
		RETURN;
	BEGIN TRY
		DECLARE @thisServerName AS VARCHAR(1024);
		SELECT @thisServerName = CONVERT(VARCHAR(1024), SERVERPROPERTY('servername'));
		IF UPPER(@thisServerName) = UPPER(@LinkedServer)
		BEGIN
			INSERT INTO [dbo].[Connections] ([logTime], [iMonitorID], [connections])
			SELECT getdate(), @iMonitorID, x.* FROM (SELECT COUNT(*) AS connections FROM sys.dm_exec_sessions WHERE is_user_process = 1) x;
		END
		ELSE
		BEGIN
			DECLARE @sql AS NVARCHAR(MAX);
			SET @sql = N'INSERT INTO [dbo].[Connections] ([logTime], [iMonitorID], [connections])
			SELECT getdate(), @iMonitorID, x.* FROM OPENQUERY(' + QUOTENAME(@LinkedServer) + N', ''SELECT COUNT(*) AS connections FROM sys.dm_exec_sessions WHERE is_user_process = 1'') x;';
			EXEC sp_executesql @sql, N'@iMonitorID INT', @iMonitorID = @iMonitorID;
		END
	END TRY
	BEGIN CATCH
		INSERT INTO [dbo].[ErrorLog] ([logTime], [iMonitorID], [ErrorNumber], [ErrorMessage])
		VALUES (getdate(), @iMonitorID, ERROR_NUMBER(), ERROR_MESSAGE());
	END CATCH
END
-- DatabaseHealth
