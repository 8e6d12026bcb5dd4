-- Records the sessions that are waiting on one monitored instance into [waits].
CREATE PROCEDURE [dbo].[dbHealthWaitsForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
AS
BEGIN
	SET NOCOUNT ON;
	DECLARE @thisServerName AS VARCHAR(1024);
	SELECT @thisServerName = CONVERT(VARCHAR(1024), SERVERPROPERTY('servername'));
	IF UPPER(@thisServerName) = UPPER(@LinkedServer)
	BEGIN
		INSERT INTO [dbo].[waits] ([iMonitorID], [query], [loginname], [dbname], [hostname], [programname],
		       [the_spid], [wait_type], [last_wait_type], [waittime], [blocked])
		SELECT @iMonitorID, x.*
		  FROM (
		SELECT CAST(t.text AS VARCHAR(4000)) AS query, RTRIM(p.loginame) AS loginname, DB_NAME(p.dbid) AS dbname,
		       RTRIM(p.hostname) AS hostname, RTRIM(p.program_name) AS programname, p.spid AS the_spid,
		       CAST(p.waittype AS smallint) AS wait_type, RTRIM(p.lastwaittype) AS last_wait_type,
		       p.waittime, p.blocked
		  FROM master.sys.sysprocesses p
		 CROSS APPLY sys.dm_exec_sql_text(p.sql_handle) t
		 WHERE p.spid > 50 AND p.spid <> @@SPID AND p.waittime > 0
		) x;
	END
	ELSE
	BEGIN
		DECLARE @sql AS NVARCHAR(MAX);
		SET @sql = N'INSERT INTO [dbo].[waits] ([iMonitorID], [query], [loginname], [dbname], [hostname], [programname],
		       [the_spid], [wait_type], [last_wait_type], [waittime], [blocked])
		SELECT @iMonitorID, x.* FROM OPENQUERY(' + QUOTENAME(@LinkedServer) + N', ''SELECT CAST(t.text AS VARCHAR(4000)) AS query, RTRIM(p.loginame) AS loginname, DB_NAME(p.dbid) AS dbname,
		       RTRIM(p.hostname) AS hostname, RTRIM(p.program_name) AS programname, p.spid AS the_spid,
		       CAST(p.waittype AS smallint) AS wait_type, RTRIM(p.lastwaittype) AS last_wait_type,
		       p.waittime, p.blocked
		  FROM master.sys.sysprocesses p
		 CROSS APPLY sys.dm_exec_sql_text(p.sql_handle) t
		 WHERE p.spid > 50 AND p.spid <> @@SPID AND p.waittime > 0'') x;';
		EXEC sp_executesql @sql, N'@iMonitorID INT', @iMonitorID = @iMonitorID;
	END
END
-- DatabaseHealth
