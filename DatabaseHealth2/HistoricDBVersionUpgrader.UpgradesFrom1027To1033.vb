' Upgrades the DBHealthHistory database one version at a time, from 1027 up to 1034. Each
' upgradeFrom_N method builds a T-SQL script in a VB XML literal and runs it through createSproc
' on the given connection. Only if that succeeds does it call insertAnotherVersion with the next
' version string. The steps depend on their order: 1030 creates a stub trackTempDBUsage procedure,
' 1031 and 1032 create the tempDBUsage and tempDBAllocation tables, and 1033 then alters the
' procedure to fill both. Errors are shown in a message box and never rethrown.
Imports System.IO.Compression
Imports System.Xml
Imports System.Xml.XPath
Imports System.Windows.Forms.DataVisualization.Charting

Imports System.Data.SqlClient
Imports Microsoft.Win32


Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Moves the database from 1033 to 1034 by replacing the body of trackTempDBUsage. ALTER
    ''' PROCEDURE needs the procedure to exist already, which the stub from upgradeFrom_1030
    ''' provides. The new body inserts into the tables created by upgradeFrom_1031 and
    ''' upgradeFrom_1032.
    ''' </summary>
    Public Sub upgradeFrom_1033(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The procedure is altered only when getSqlServerVersion returns more than 9.
            ' Otherwise the script is skipped, the procedure keeps its empty stub body, and 1034
            ' is still recorded below.
            If getSqlServerVersion(hDBConnection) > 9 Then
                ' Tempdb page counts become MB by dividing by 128, since a page is 8 KB, so 256
                ' pages gives 2.0 MB. Per-task pages become GB through *8/1024/1024, so 131072
                ' pages gives 1.00 GB. A task is logged only when its allocation, cast to one
                ' decimal of MB, exceeds 50. For example, 6406 pages is 50.047 MB and casts to
                ' 50.0, so it is dropped, while 6407 pages casts to 50.1 and is kept. The session
                ' running the procedure is excluded through @@SPID.
                Dim code = <code><![CDATA[
ALTER PROCEDURE trackTempDBUsage
AS
BEGIN
	; WITH overallUsageCTE AS
	(
		SELECT (SUM(unallocated_extent_page_count)*1.0/128) AS FreeSpaceMB
		,(SUM(version_store_reserved_page_count)*1.0/128)  AS VersionStoreMB
		,(SUM(internal_object_reserved_page_count)*1.0/128)  AS InternalObjectsMB
		,(SUM(user_object_reserved_page_count)*1.0/128)  AS UserObjectsMB
		FROM tempdb.sys.dm_db_file_space_usage

	), taskUsageCTE AS
	(
		SELECT session_id,
			   request_id,
			   task_alloc_pages = SUM(internal_objects_alloc_page_count 
				   + user_objects_alloc_page_count),
			   task_dealloc_pages = SUM(internal_objects_dealloc_page_count 
					+ user_objects_dealloc_page_count)
		FROM sys.dm_db_task_space_usage
		WHERE internal_objects_alloc_page_count > 0 or user_objects_alloc_page_count > 0 
		GROUP BY session_id,
				 request_id
	) 
	INSERT INTO tempDBUsage([session_id], [request_id], [alloc_GB], [host], [login_name], [status], [last_request_start_time], [last_request_end_time], [row_count], [transaction_isolation_level], [query_text], [query_plan],[FreeSpaceMB],[VersionStoreMB],[InternalObjectsMB],[UserObjectsMB]	)
	SELECT t1.session_id,
		   t1.request_id,
		   CAST((t1.task_alloc_pages * 8. / 1024. / 1024.) AS NUMERIC(10, 2)) as task_alloc_GB,
		   --task_dealloc_GB = CAST((t1.task_dealloc_pages * 
		   --   8. / 1024. / 1024.) 
		   --  AS NUMERIC(10, 1)),
		   CASE WHEN t1.session_id <= 50 THEN
						  'SYS'
					  ELSE
						  s1.host_name
				  END as host,
		   s1.login_name,
		   s1.status,
		   s1.last_request_start_time,
		   s1.last_request_end_time,
		   s1.row_count,
		   s1.transaction_isolation_level,
		   COALESCE(
						(
					  SELECT SUBSTRING(
						text,
						t2.statement_start_offset / 2 + 1,
						(CASE
						 WHEN statement_end_offset = -1 THEN
							LEN(CONVERT(NVARCHAR(MAX), text)) * 2
						 ELSE
							statement_end_offset
						 END - t2.statement_start_offset
												) / 2
											)
							FROM sys.dm_exec_sql_text(t2.sql_handle)
						),
						'Not currently executing'
								) as query_text,
		   ( SELECT query_plan FROM sys.dm_exec_query_plan(t2.plan_handle) ) as query_plan ,
		   ou.[FreeSpaceMB],
		   ou.[VersionStoreMB],
		   ou.[InternalObjectsMB],
		   ou.[UserObjectsMB]
	FROM taskUsageCTE AS t1
	LEFT JOIN sys.dm_exec_requests AS t2 ON t1.session_id = t2.session_id AND t1.request_id = t2.request_id
	LEFT JOIN sys.dm_exec_sessions AS s1 ON t1.session_id = s1.session_id
	CROSS JOIN overallUsageCTE as ou
	WHERE t1.session_id > 50
	 -- ignore this request itself 
	AND	t1.session_id <> @@SPID
	AND CAST((t1.task_alloc_pages * 8. / 1024. ) AS NUMERIC(10, 1)) > 50; --MB


	;WITH overallUsageCTE AS
	(
		SELECT (SUM(unallocated_extent_page_count)*1.0/128) AS FreeSpaceMB
		,(SUM(version_store_reserved_page_count)*1.0/128)  AS VersionStoreMB
		,(SUM(internal_object_reserved_page_count)*1.0/128)  AS InternalObjectsMB
		,(SUM(user_object_reserved_page_count)*1.0/128)  AS UserObjectsMB
		FROM tempdb.sys.dm_db_file_space_usage

	)
	INSERT INTO tempDBAllocation (FreeSpaceMB, VersionStoreMB, InternalObjectsMB, UserObjectsMB)
	SELECT * 
	FROM overallUsageCTE;
	

	;with CheckMinuteCTE as
	(
		select *
		,ROW_NUMBER() OVER (PARTITION BY DATEADD(minute, DATEDIFF(minute, 0, logTime ), 0) ORDER BY logTime) as DupeRow
		--,ROW_NUMBER() OVER (PARTITION BY FreeSpaceMB, VersionStoreMB, InternalObjectsMB, UserObjectsMB ORDER BY logTime)
		FROM tempDBAllocation
	)
	DELETE 
	FROM CheckMinuteCTE
	WHERE DupeRow > 1;

	DELETE FROM tempDBAllocation WHERE logTime < DATEADD(day, -7, getdate());

END
            ]]></code>
                ' code.Value returns the CDATA text as written, so the script keeps its quotes and
                ' line breaks without escaping. In the script, statement offsets are byte
                ' positions in Unicode text, so they are halved and 1 is added for SUBSTRING. An
                ' end offset of -1 means the statement runs to the end of the batch, so the text
                ' length times two is used instead.
                Dim sql = code.Value
                ' Each run of the procedure also stores one tempDBAllocation snapshot and then
                ' keeps only the earliest row per calendar minute. For example, rows at 10:00:05
                ' and 10:00:50 share the 10:00 partition, so the later one gets DupeRow 2 and is
                ' deleted. Rows older than seven days are purged afterwards.
                Me.createSproc(hDBConnection, sql)
            End If
            ' Reached only when createSproc did not throw. An exception jumps to the Catch, so
            ' 1034 is not recorded after a failed alter.
            Me.insertAnotherVersion(hDBConnection, "1034")
        Catch ex As Exception
            ' The exception is shown and swallowed, so this method returns normally even when the
            ' upgrade failed.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1034." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves 1032 to 1033 by creating tempDBAllocation, the table of per-run tempdb space totals
    ''' that trackTempDBUsage writes and trims once upgradeFrom_1033 has run.
    ''' </summary>
    Public Sub upgradeFrom_1032(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The INFORMATION_SCHEMA check makes the script do nothing when the table already
            ' exists, so rerunning this step does not fail. An existing table with different
            ' columns is left untouched. The id identity and the logTime default are filled by SQL
            ' Server, which is why the procedure's insert names only the four MB columns.
            Dim code = <code><![CDATA[
IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'tempDBAllocation'))
BEGIN
	CREATE TABLE tempDBAllocation 
	(
		id BIGINT IDENTITY,
		logTime DATETIME DEFAULT getdate(),
		FreeSpaceMB DECIMAL(20,1),
		VersionStoreMB DECIMAL(20,1),
		InternalObjectsMB DECIMAL(20,1),
		UserObjectsMB DECIMAL(20,1),
	);
END
            ]]></code>
            Dim sql = code.Value
            Me.createSproc(hDBConnection, sql)
            Me.insertAnotherVersion(hDBConnection, "1033")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1033." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves 1031 to 1032 by creating tempDBUsage, with one row per heavy tempdb task. Each row
    ''' holds session details, query text and plan, and the same four space totals as
    ''' tempDBAllocation.
    ''' </summary>
    Public Sub upgradeFrom_1031(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' Like upgradeFrom_1032, this only creates the table when it is absent. alloc_GB as
            ' DECIMAL(10,2) matches the NUMERIC(10,2) cast in the procedure. query_plan is XML
            ' because it receives the plan column from sys.dm_exec_query_plan.
            Dim code = <code><![CDATA[
IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'tempDBUsage'))
BEGIN
	CREATE TABLE tempDBUsage 
	(
		id INTEGER IDENTITY,
		logTime DATETIME DEFAULT getdate(),
		session_id INTEGER,
		request_id INTEGER,
		alloc_GB DECIMAL(10,2),
		host VARCHAR(100) NULL,
		login_name VARCHAR(100) NULL,
		status VARCHAR(100) NULL,
		last_request_start_time datetime,
		last_request_end_time datetime,
		row_count BIGINT,
		transaction_isolation_level INTEGER,
		query_text VARCHAR(MAX),
		query_plan XML,
		FreeSpaceMB DECIMAL(20,1),
		VersionStoreMB DECIMAL(20,1),
		InternalObjectsMB DECIMAL(20,1),
		UserObjectsMB DECIMAL(20,1),
	);
END
            ]]></code>
            Dim sql = code.Value
            Me.createSproc(hDBConnection, sql)
            Me.insertAnotherVersion(hDBConnection, "1032")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1032." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves 1030 to 1031 by making sure a trackTempDBUsage procedure exists, with a body that only
    ''' sets NOCOUNT, so that the ALTER PROCEDURE in upgradeFrom_1033 has something to alter.
    ''' </summary>
    Public Sub upgradeFrom_1030(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' CREATE PROCEDURE must be alone in its batch and cannot sit inside IF, so it runs
            ' through sp_executesql as a separate batch. OBJECT_ID returns NULL only when no
            ' object of that name exists, so an existing procedure is not replaced.
            Dim code = <code><![CDATA[
IF OBJECT_ID('trackTempDBUsage') IS NULL
BEGIN 
    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE [trackTempDBUsage] as BEGIN SET NOCOUNT ON; END';
END
]]></code>

            Dim sql = code.Value
            Me.createSproc(hDBConnection, sql)
            Me.insertAnotherVersion(hDBConnection, "1031")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1031." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves 1029 to 1030 by adding a SQL Server Agent job that runs
    ''' DBHealthHistory.dbo.trackBlockingQueries.
    ''' </summary>
    Public Sub upgradeFrom_1029(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' The job is added only when msdb.dbo.sysjobs has no job of that name, so reruns do
            ' not duplicate it. Each msdb call's return code and @@ERROR are checked, and any
            ' failure jumps to QuitWithRollback, so a half-built job is not left behind. The
            ' schedule repeats daily every 30 seconds from 06:00:00 to 21:59:59. The commented
            ' lines inside the step command are optional procedure parameters.
            Dim code = <code><![CDATA[
DECLARE @checkForJobId binary(16);
SELECT @checkForJobId = job_id FROM msdb.dbo.sysjobs WHERE (name = N'DBHealthMonitor - Blocking Query Monitor');
IF (@checkForJobId IS NULL) -- then add the new job
BEGIN
    BEGIN TRANSACTION
        DECLARE @ReturnCode INT;
        SELECT @ReturnCode = 0;

        
        DECLARE @jobId BINARY(16)
        EXEC @ReturnCode =  msdb.dbo.sp_add_job @job_name=N'DBHealthMonitor - Blocking Query Monitor', 
		        @enabled=1, 
		        @notify_level_eventlog=0, 
		        @notify_level_email=2, 
		        @notify_level_netsend=0, 
		        @notify_level_page=0, 
		        @delete_level=0, 
		        @description=N'No description available.', 
		        @job_id = @jobId OUTPUT
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        /****** Object:  Step [trackBlockingQueries]    Script Date: 11/11/2023 12:35:25 PM ******/
        EXEC @ReturnCode = msdb.dbo.sp_add_jobstep @job_id=@jobId, @step_name=N'trackBlockingQueries', 
		        @step_id=1, 
		        @cmdexec_success_code=0, 
		        @on_success_action=1, 
		        @on_success_step_id=0, 
		        @on_fail_action=2, 
		        @on_fail_step_id=0, 
		        @retry_attempts=0, 
		        @retry_interval=0, 
		        @os_run_priority=0, @subsystem=N'TSQL', 
		        @command=N'exec DBHealthHistory.dbo.trackBlockingQueries 
		        -- optional parameters
		        --@purgeDays = 60,
		        --@blockCountNotifyThreshold = 2,
		        --@blockTimeNotifiyThresholdSeconds = 30,
		        --@emailTo = ''YourEmail@YourDomain.com'', -- ; to seperate email addresses
		        --@sendProfileName = ''Your send profile in database mail'';
        ', 
		        @database_name=N'DBHealthHistory', 
		        @flags=0
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        EXEC @ReturnCode = msdb.dbo.sp_update_job @job_id = @jobId, @start_step_id = 1
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        EXEC @ReturnCode = msdb.dbo.sp_add_jobschedule @job_id=@jobId, @name=N'trackBlockingQueries', 
		        @enabled=1, 
		        @freq_type=4, 
		        @freq_interval=1, 
		        @freq_subday_type=2, 
		        @freq_subday_interval=30, 
		        @freq_relative_interval=0, 
		        @freq_recurrence_factor=0, 
		        @active_start_date=20231111, 
		        @active_end_date=99991231, 
		        @active_start_time=60000, 
		        @active_end_time=215959
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        EXEC @ReturnCode = msdb.dbo.sp_add_jobserver @job_id = @jobId, @server_name = N'(local)'
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
    COMMIT TRANSACTION
    GOTO EndSave
    QuitWithRollback:
        IF (@@TRANCOUNT > 0) ROLLBACK TRANSACTION
    EndSave:
END
            ]]></code>
            Dim sql = code.Value
            Me.createSproc(hDBConnection, sql)
            Me.insertAnotherVersion(hDBConnection, "1030")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1030." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves 1028 to 1029 by renaming an existing job to a spaced name. If no job has the old name,
    ''' the script does nothing and 1029 is still recorded.
    ''' </summary>
    Public Sub upgradeFrom_1028(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            Dim code = <code><![CDATA[
DECLARE @checkForJobId binary(16);
SELECT @checkForJobId = job_id FROM msdb.dbo.sysjobs WHERE (name = N'DBHealthMonitor - TrackIndexUsage');
IF (@checkForJobId IS NOT NULL)
BEGIN
    EXEC msdb.dbo.sp_update_job @job_name=N'DBHealthMonitor - TrackIndexUsage', @new_name = N'DBHealthMonitor - Track Index Usage'
END
            ]]></code>
            Dim sql = code.Value
            Me.createSproc(hDBConnection, sql)
            Me.insertAnotherVersion(hDBConnection, "1029")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1029." + vbNewLine + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves 1027 to 1028 by adding the Agent job that executes trackTempDBUsage in the
    ''' DBHealthHistory database.
    ''' </summary>
    Public Sub upgradeFrom_1027(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' This uses the same guard-by-name and rollback-on-error pattern as upgradeFrom_1029.
            ' The schedule repeats daily every 2 minutes from 00:01:33 to 23:59:59.
            Dim code = <code><![CDATA[
DECLARE @checkForJobId binary(16);
SELECT @checkForJobId = job_id FROM msdb.dbo.sysjobs WHERE (name = N'DBHealthMonitor - Track TempDB Usage');
IF (@checkForJobId IS NULL) -- then add the new job
BEGIN
    BEGIN TRANSACTION
        DECLARE @ReturnCode INT
        SELECT @ReturnCode = 0
        
        DECLARE @jobId BINARY(16)
        EXEC @ReturnCode =  msdb.dbo.sp_add_job @job_name=N'DBHealthMonitor - Track TempDB Usage', 
		        @enabled=1, 
		        @notify_level_eventlog=0, 
		        @notify_level_email=2, 
		        @notify_level_netsend=0, 
		        @notify_level_page=0, 
		        @delete_level=0, 
		        @description=N'No description available.', 
		        @job_id = @jobId OUTPUT
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        /****** Object:  Step [track tempdb usage]    Script Date: 11/11/2023 12:24:07 PM ******/
        EXEC @ReturnCode = msdb.dbo.sp_add_jobstep @job_id=@jobId, @step_name=N'track tempdb usage', 
		        @step_id=1, 
		        @cmdexec_success_code=0, 
		        @on_success_action=1, 
		        @on_success_step_id=0, 
		        @on_fail_action=2, 
		        @on_fail_step_id=0, 
		        @retry_attempts=0, 
		        @retry_interval=0, 
		        @os_run_priority=0, @subsystem=N'TSQL', 
		        @command=N'exec trackTempDBUsage;', 
		        @database_name=N'DBHealthHistory', 
		        @flags=0
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        EXEC @ReturnCode = msdb.dbo.sp_update_job @job_id = @jobId, @start_step_id = 1
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        EXEC @ReturnCode = msdb.dbo.sp_add_jobschedule @job_id=@jobId, @name=N'track tempdb usage', 
		        @enabled=1, 
		        @freq_type=4, 
		        @freq_interval=1, 
		        @freq_subday_type=4, 
		        @freq_subday_interval=2, 
		        @freq_relative_interval=0, 
		        @freq_recurrence_factor=0, 
		        @active_start_date=20231111, 
		        @active_end_date=99991231, 
		        @active_start_time=133, 
		        @active_end_time=235959
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
        EXEC @ReturnCode = msdb.dbo.sp_add_jobserver @job_id = @jobId, @server_name = N'(local)'
        IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
    COMMIT TRANSACTION
    GOTO EndSave
    QuitWithRollback:
        IF (@@TRANCOUNT > 0) ROLLBACK TRANSACTION
    EndSave:
END
            ]]></code>
            Dim sql = code.Value
            Me.createSproc(hDBConnection, sql)
            ' Each method passes the version one above its own number, so running them in
            ' ascending order chains the database from 1027 to 1034.
            Me.insertAnotherVersion(hDBConnection, "1028")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1028." + vbNewLine + ex.Message)
        End Try
    End Sub

End Class
