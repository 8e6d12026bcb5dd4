Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Runs one large T-SQL health scan against a SQL Server instance, lists each finding as a row, and
''' offers right-click actions that change server settings to clear specific findings. The
''' constructor builds the script from an inline template by swapping marker comments for
''' version-dependent blocks, latest-build numbers from SqlVersions and per-issue queries from the
''' QuickScanDetails XML resource, then hands it to setQuery and the inherited list display. Every
''' row carries its issue number in sub-item 4, and the ignore filter, context menu, snooze, assign
''' and export code all read it from there. Ignore flags live in a local XML settings file, while
''' assignments and snoozes go to the DBHealthHistory database. Most actions end with
''' mainForm.reloadCurrentReport, so the scan runs again and shows the new state.
''' </summary>
Public Class QuickScanReport
    Inherits NoChartReport
#Region "tsqlScan"


''' <summary>
''' Holds the scan script while the constructor rewrites it step by step. It is a field rather than
''' a local so that the catch at the end of the constructor can pass whatever text had been built by
''' then to DebugMessages.Send.
''' </summary>
Private tsqlScan As String = ""

#End Region
    ''' <summary>
    ''' Everything runs inside one Try. A bad XML resource, a failed replacement or an error raised
    ''' while the query runs all end in HandleException, after the partly built script is sent to
    ''' the debug channel.
    ''' </summary>
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            ' The inherited setup comes first. setupControls and the rest of the constructor work
            ' through the mainForm, lv and database members rather than the parameters.
            SetInitialParams(mainFormIn, database, False)
            ' Columns are created before the query runs, so the seven headers line up with the row
            ' number plus the six columns returned by the scan's final SELECT.
            setupControls()
            setPageTitle("Quick Scan Report for " & database.getServerNameFromConnectString())

            ' The template is a single T-SQL batch. Two exact builds get one issue-87 row and
            ' nothing else. Every other server runs a sequence of checks, each adding rows to the
            ' @scanReport table variable inside its own TRY with an empty CATCH, so a check that
            ' fails for lack of permission or a missing object is skipped while the rest still
            ' run. The ---<<<...>>> and --<!!!...!!!> markers are plain T-SQL comments that later
            ' code swaps for text; each version marker must be swapped, because it sits after SET
            ' ... = and would otherwise leave that SET without a value.
            tsqlScan = <code><![CDATA[
SET NOCOUNT ON;
DECLARE @thisVersion as varchar(100);
SELECT @thisVersion = cast(SERVERPROPERTY('ProductVersion') as varchar(100));
IF @thisVersion = '10.50.2500.0' OR @thisVersion = '10.50.2550.0'
BEGIN
	SELECT '1', 
	       'Obsolete SQL Server Version, the quickscan report doesnt work well with version ' + @thisVersion + '. Please upgrade', 
		   'http://monitor-help.example/SQL2008R2LatestUpdate', '87', '';
END
ELSE
BEGIN
    
DECLARE @thisMajorVersion AS FLOAT;
SELECT @thisMajorVersion = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);
                



DECLARE @scanReport AS TABLE( [scanDate]       DATETIME DEFAULT GETDATE(),
                              [severity]       VARCHAR(30),
                              [warningMessage] VARCHAR(MAX),
                              [url]            VARCHAR(100),
                              [IssueID]        INTEGER,
                              [Additional]        VARCHAR(MAX),
                              [AssignedTo]        VARCHAR(100)
                            );

DECLARE @errorLog AS TABLE( [errdate] DATETIME,
                            [errproc] VARCHAR(4000),
                            [errtext] VARCHAR(4000));
    BEGIN TRY
        DECLARE  @FirstEntry datetime;
        DECLARE  @LastEntry datetime;
        DECLARE @t1 DATETIME;
		DECLARE @t2 DATETIME;

        SELECT  @FirstEntry= getdate() - 7, @LastEntry= getdate() + 1;
        
        SET @t1 = GETDATE();

        INSERT INTO @errorLog
        EXEC master.dbo.xp_readerrorlog 0, 1, N'', N'', @FirstEntry, @LastEntry, N'desc';

		SET @t2 = GETDATE();

		IF DATEDIFF(millisecond,@t1,@t2) > 10000   -- adjust this to be smaller later.
		BEGIN
			INSERT INTO @scanReport ( [severity], [warningMessage], [url], [IssueID] )				   
			SELECT 'Performance', 
					'Slow error log access of ' + CAST(DATEDIFF(SECOND,@t1,@t2) AS VARCHAR(100))  +  ' seconds with ' + CAST(COUNT(*) AS VARCHAR(100)) + ' rows or more in the recent error log',
					'https://monitor-help.example/SlowErrorLogAccess',
					209
			FROM @errorLog;
		END

    END TRY
    BEGIN CATCH
    END CATCH;

   BEGIN TRY	
            CREATE TABLE #VLFInfo (RecoveryUnitID int, 
				                   FileID  int,
					               FileSize bigint, 
					               StartOffset bigint,
					               FSeqNo      bigint, 
					               [Status]    bigint,
					               Parity      bigint, 
					               CreateLSN   numeric(38));
	 
            CREATE TABLE #VLFCountResults(DatabaseName sysname, VLFCount int);

            BEGIN TRY	 
            EXEC sp_MSforeachdb N'Use [?]; 

            INSERT INTO #VLFInfo 
            EXEC sp_executesql N''DBCC LOGINFO([?]) WITH NO_INFOMSGS''; 
	 
            INSERT INTO #VLFCountResults 
            SELECT DB_NAME(), COUNT(*) 
            FROM #VLFInfo
            HAVING COUNT(*) > 250; 

            TRUNCATE TABLE #VLFInfo;'

            END TRY
            BEGIN CATCH
 
            END CATCH;
            DROP TABLE #VLFInfo;
               INSERT INTO @scanReport
                           ( [severity], [warningMessage], [url], [IssueID] )				   
            SELECT 'Performance', 
                   'High VLF count of ' + cast(VLFCount AS VARCHAR(MAX)) + ' for database [' + DatabaseName + ']', 
                   'https://monitor-help.example/HighVLF',
	              1
            FROM #VLFCountResults;

      END TRY
    BEGIN CATCH
    END CATCH;
DROP TABLE #VLFCountResults;
   
    ---<<<QuickscanXmlChecks>>>
 
    
    BEGIN TRY

                DECLARE @latest2005Version INTEGER;
                DECLARE @latest2008Version INTEGER;
                DECLARE @latest2008R2Version INTEGER;
                DECLARE @latest2012Version INTEGER;
                DECLARE @latest2014Version INTEGER;
                DECLARE @latest2016Version INTEGER;
                DECLARE @latest2017Version INTEGER;
                DECLARE @latest2019Version INTEGER;
                DECLARE @latest2022Version INTEGER;

                SET @latest2005Version   = ---<<<latest2005Version>>>;
                SET @latest2008Version   = ---<<<latest2008Version>>>;
                SET @latest2008R2Version = ---<<<latest2008R2Version>>>;
                SET @latest2012Version   = ---<<<latest2012Version>>>;
                SET @latest2014Version   = ---<<<latest2014Version>>>;
                SET @latest2016Version   = ---<<<latest2016Version>>>;
                SET @latest2017Version   = ---<<<latest2017Version>>>;
                SET @latest2019Version   = ---<<<latest2019Version>>>;
                SET @latest2022Version   = ---<<<latest2022Version>>>;

                DECLARE @buildRevision FLOAT;
                DECLARE @versionCheckUpdates AS FLOAT;

                SELECT @versionCheckUpdates = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);
                IF @versionCheckUpdates=9
                BEGIN
                    SET @buildRevision = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT);
                    IF @buildRevision < @latest2005Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2005 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2005LatestUpdate',
					                  11
		                 OPTION(RECOMPILE);
                    END;
                    INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2005 is no longer supported by Microsoft, end of life for support was April 12, 2016.',
					                  'https://monitor-help.example/SQL2005EndOfLife',
					                  62
		                 OPTION(RECOMPILE);

                END;

                IF @versionCheckUpdates=10.0
                BEGIN
                    SET @buildRevision=CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT);
                    IF @buildRevision<@latest2008Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2008 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2008LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                    INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                SELECT DISTINCT 'Updates',
					                'SQL Server 2008 and 2008R2 are no longer support by Microsoft, end of life for support was July 8, 2019.',
					                'https://monitor-help.example/SQL2008_2008R2EndOfLife',
					                86
		                OPTION(RECOMPILE);

                END;

                IF @versionCheckUpdates=10.5
                BEGIN
                    SET @buildRevision=CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 7, 4) AS FLOAT);
                    IF @buildRevision<@latest2008R2Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2008R2 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2008R2LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                    INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                SELECT DISTINCT 'Updates',
					                'SQL Server 2008 and 2008R2 are no longer support by Microsoft, end of life for support was July 8, 2019.',
					                'https://monitor-help.example/SQL2008_2008R2EndOfLife',
					                86
		                OPTION(RECOMPILE);
                END;

                IF @versionCheckUpdates = 11
                BEGIN
                    SET @buildRevision = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT);
                    IF @buildRevision < @latest2012Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2012 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2012LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                    IF (@buildRevision BETWEEN 2100 and 3436) OR (@buildRevision BETWEEN 5058 and 5521) 
					BEGIN
						INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		               	SELECT DISTINCT 'Updates',
										'You are running a dangerous verion of SQL Server that is known to cause corruption ' +
										CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)) ,
										'https://monitor-help.example/DangerSQLVersion',
										99
							OPTION(RECOMPILE);
					END
                    INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                SELECT DISTINCT 'Updates',
					                'SQL Server 2012 is no longer support by Microsoft, end of life for support was July 12, 2022.',
					                'https://monitor-help.example/server-overview/quick-scan-report/sql-server-2012-end-of-life/',
					                86
		                OPTION(RECOMPILE);
                END;

                IF @versionCheckUpdates = 12
                BEGIN
                    SET @buildRevision = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT);
                    IF @buildRevision < @latest2014Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2014 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2014LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                    IF @buildRevision BETWEEN 2000 and 2369
					BEGIN
						INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		               	SELECT DISTINCT 'Updates',
										'You are running a dangerous verion of SQL Server that is known to cause corruption ' +
										CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)) ,
										'https://monitor-help.example/DangerSQLVersion',
										99
							OPTION(RECOMPILE);
					END
                END;

                IF @versionCheckUpdates = 13
                BEGIN
                    SET @buildRevision = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT);
                    IF @buildRevision < @latest2016Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2016 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2016LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                END;

                IF @versionCheckUpdates = 14
                BEGIN
                    SET @buildRevision = REPLACE(CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT), '.', '');
                    IF @buildRevision < @latest2017Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2017 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2017LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                END;
                IF @versionCheckUpdates = 15
                BEGIN
                    SET @buildRevision = REPLACE(CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT), '.', '');
                    IF @buildRevision < @latest2019Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2019 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2019LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                END;
                IF @versionCheckUpdates = 16
                BEGIN
                    SET @buildRevision = REPLACE(CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 6, 4) AS FLOAT), '.', '');
                    IF @buildRevision < @latest2022Version
                    BEGIN
	                   INSERT INTO @scanReport(severity, warningMessage, url, IssueID)
		                 SELECT DISTINCT 'Updates',
					                  'SQL Server 2022 update available, your install is out of date. Your version is ' +
                                      CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)),
					                  'https://monitor-help.example/SQL2022LatestUpdate',
					                  10
		                 OPTION(RECOMPILE);
                    END;
                END;

    END TRY
    BEGIN CATCH
    END CATCH;

    BEGIN TRY
      
			
			 IF OBJECT_ID('tempdb..#DatabaseHealthDBCCINFOResults') IS NOT NULL
			 BEGIN
				DROP TABLE #DatabaseHealthDBCCINFOResults;
			 END
			 IF OBJECT_ID('tempdb..#DatabaseHealthDBCCTotalResults') IS NOT NULL
			 BEGIN
				DROP TABLE #DatabaseHealthDBCCTotalResults;
			 END

			 CREATE TABLE #DatabaseHealthDBCCINFOResults
			 (
				 [ParentObject] nvarchar(100),
				 [Object]	   nvarchar(100),
				 [Field]		   nvarchar(100),
				 [VALUE]		   nvarchar(100)
			 );

			 CREATE TABLE #DatabaseHealthDBCCTotalResults
			 (
				 DatabaseName			sysname,
				 LastKnownGoodCheckDB	datetime
			 );

			 EXECUTE master.sys.sp_MSforeachdb
			 'USE [?]; 

			 INSERT INTO #DatabaseHealthDBCCINFOResults
			 EXEC (''DBCC DBINFO WITH TABLERESULTS'');

			 INSERT INTO #DatabaseHealthDBCCTotalResults
			 SELECT DISTINCT DB_Name() as DatabaseName,   
				   [VALUE] as LastKnownGoodCheckDB
			 FROM #DatabaseHealthDBCCINFOResults
			 WHERE [Field] = ''dbi_dbccLastKnownGood'';

			 TRUNCATE TABLE #DatabaseHealthDBCCINFOResults
			 ';

		  INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
		  SELECT  'Availability',  
				'[' + [DatabaseName] + '] has never had DBCC CheckDB run.',
				'https://monitor-help.example/DBCC_CheckDB_never_run',
				25
		  FROM #DatabaseHealthDBCCTotalResults
		  WHERE NULLIF(LastKnownGoodCheckDB, 0) IS NULL
            AND LOWER([DatabaseName]) NOT IN ('tempdb');


		  INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
		  SELECT  'Availability',  
				'[' + [DatabaseName] + '] DBCC CheckDB has not been run in the last 30 days.',
				'https://monitor-help.example/DBCC_CheckDB_not_run_recently',
				26
		  FROM #DatabaseHealthDBCCTotalResults
		  WHERE LastKnownGoodCheckDB < getdate() - 30
		  AND NULLIF(LastKnownGoodCheckDB, 0) IS NOT NULL;




			 DROP TABLE #DatabaseHealthDBCCINFOResults;
			 DROP TABLE #DatabaseHealthDBCCTotalResults;
			 ; -- DatabaseHealth  



    END TRY
    BEGIN CATCH
    END CATCH;
    
    
    BEGIN TRY
        DECLARE @dir as NVARCHAR(1000);
        SET @dir = NULL;
        --For the default data location:
        SELECT @dir = cast(SERVERPROPERTY('InstanceDefaultDataPath') as NVARCHAR(4000));
        IF (@dir IS NULL) 
        BEGIN 
            BEGIN TRY
                EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'SOFTWARE\Microsoft\MSSQLServer\MSSQLServer',N'DefaultData', @dir output, 'no_output';
                IF (@dir IS NULL) 
                BEGIN 
	               EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'SOFTWARE\Microsoft\MSSQLServer\Setup',N'SQLDataRoot', @dir output, 'no_output' ;
	               SELECT @dir = @dir + N'\Data' ;
                END
            END TRY
            BEGIN CATCH
            END CATCH
        END
        IF (@dir IS NOT NULL) 
        BEGIN
           INSERT INTO @scanReport ( [severity], [warningMessage], [url], [IssueID] )				   
           SELECT 'Availability',
                  'Default location for database is on the C: drive. ' + @dir,
                  'https://monitor-help.example/default_location',
		        56
            WHERE substring(@dir, 1, 2) = 'C:'                   
            OPTION (RECOMPILE);-- DatabaseHealth  

        END



        SET @dir = NULL;
        --For the default data location:
        SELECT @dir = cast(SERVERPROPERTY('InstanceDefaultLogPath') as NVARCHAR(4000));
        IF (@dir IS NULL) 
        BEGIN 
            BEGIN TRY
                EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'SOFTWARE\Microsoft\MSSQLServer\MSSQLServer',N'DefaultLog', @dir output, 'no_output';
                IF (@dir IS NULL) 
                BEGIN 
	               EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'SOFTWARE\Microsoft\MSSQLServer\Setup',N'SQLDataRoot', @dir output, 'no_output' ;
	               SELECT @dir = @dir + N'\Log' ;
                END
            END TRY
            BEGIN CATCH
            END CATCH
        END
        IF (@dir IS NOT NULL) 
        BEGIN
           INSERT INTO @scanReport ( [severity], [warningMessage], [url], [IssueID] )				   
           SELECT 'Availability',
                  'Default location for transaction log files is on the C: drive. ' + @dir,
                  'https://monitor-help.example/default_location',
		        56
            WHERE substring(@dir, 1, 2) = 'C:'                   
            OPTION (RECOMPILE);-- DatabaseHealth  
        END
    END TRY
    BEGIN CATCH
    END CATCH;

	    

	BEGIN TRY
        SET NOCOUNT ON;
        -- only do this check for express version.
        IF CHARINDEX('Express Edition', @@version) > 0
        BEGIN 
	        DECLARE @databaseList as CURSOR;
	        DECLARE @databaseName as NVARCHAR(500);
	        DECLARE @tsql AS NVARCHAR(4000);

            --If Amazon RDS set @isRDS to True. Used for skipping checks that fail in RDS SQL Servers
            DECLARE @isRDS bit;
            SET @isRDS = 0;
            IF EXISTS (SELECT * FROM master.sys.databases WHERE name = N'rdsadmin')
            BEGIN
                SET @isRDS = 1;
            END

	        SET @databaseList = CURSOR  LOCAL FORWARD_ONLY STATIC READ_ONLY 
	        FOR
		        SELECT QUOTENAME([name])
		          FROM sys.databases
		         WHERE [state] = 0
		           AND [is_read_only] = 0;

	        CREATE TABLE #spaceReport
	        (
		        DatabaseName VARCHAR(4000),
		        FileSizeInMB DECIMAL(20,2),
		        SpaceUsedInMB DECIMAL(20,2),
		        FreeSpaceInMB DECIMAL(20,2),
		        [FileName] VARCHAR(4000),
		        FilePath VARCHAR(4000)
	        );

	        OPEN @databaseList;
	        FETCH NEXT FROM @databaseList into @databaseName;
	        WHILE @@FETCH_STATUS = 0
	        BEGIN
		        BEGIN TRY -- using try catch in case the user doesn't have access to some databases.
			        SET @tsql = N'
			        USE ' + @databaseName + ';
				        SELECT ''' + @databaseName + ''' as [Database],
					           CAST(CONVERT(DECIMAL(12,2),
							        Round(t1.size/128.000,2)) AS VARCHAR(10)) AS [FILESIZEINMB] ,
					           CAST(CONVERT(DECIMAL(12,2),
							        Round(Fileproperty(t1.name,''SpaceUsed'')/128.000,2)) AS VARCHAR(10)) AS [SPACEUSEDINMB],
					           CAST(CONVERT(DECIMAL(12,2),
							        Round((t1.size-Fileproperty(t1.name,''SpaceUsed''))/128.000,2)) AS VARCHAR(10)) AS [FREESPACEINMB],
					           CAST(t1.name AS VARCHAR(100)) AS [name], 
					           filename
				        FROM dbo.sysfiles t1;	
			        ';
			        INSERT INTO #spaceReport EXECUTE (@tsql);
		        END TRY
		        BEGIN CATCH
			        INSERT INTO #spaceReport VALUES(@databaseName, 0, 0, 0, 'No Permissions', 'No permission to access ' + @databaseName);
		        END CATCH;
	
		        FETCH NEXT FROM @databaseList into @databaseName;
	        END
	        CLOSE @databaseList;
	        DEALLOCATE @databaseList;


          INSERT INTO @scanReport ( [severity], [warningMessage], [url], [IssueID] )				   
                        SELECT 'Warning',
                              'SQL Express with close to a 10GB data file, and not much free space for database ' + DatabaseName,
                              'https://monitor-help.example/SQL_Express_File_Limitation',
				          88
	          FROM #spaceReport
	          WHERE FileSizeInMB / 1024.0  > 9
	            AND FreeSpaceInMB < 1000
	         ORDER BY FilePath; 
	        DROP TABLE #spaceReport;
	        -- DatabaseHealth
        END
    END TRY
    BEGIN CATCH
    END CATCH;




	BEGIN TRY
        SET NOCOUNT ON;
	   --<!!!MemoryDumps!!!>
    END TRY
    BEGIN CATCH
    END CATCH;
	--<!!!2008orNewerChecks!!!>


IF DB_ID('DBHealthHistory') IS NOT NULL
BEGIN
    UPDATE r
       SET r.AssignedTo = ISNULL(au.username, '') 
      FROM @scanReport r
      LEFT JOIN DBHealthHistory.dbo.Assignments a on r.IssueID = a.issueID
      LEFT JOIN DBHealthHistory.dbo.AssignedUsers au on a.userID = au.userID;
END

SELECT DISTINCT [severity], [warningMessage], [url], cast([IssueID] as varchar(10)) as [IssueID], [Additional], ISNULL([AssignedTo], '') as AssignedTo
FROM @scanReport
ORDER BY [severity], [IssueID];
END
]]></code>.Value
            ' Checks that read msdb backup history, sys.dm_os_sys_memory and SSIS package data are
            ' added only for 2008 or newer. Older servers get the marker removed, so nothing runs
            ' in its place.
            If database.IsSqlServer2008orNewer Then
                ' Each check in this block adds to @scanReport, which is declared in the main
                ' template, so the block is valid only once spliced into it. Issue 28 covers
                ' non-SIMPLE, online databases other than model whose newest log backup is missing
                ' or older than their newest full backup. Issue 51 takes each database's latest
                ' backup of each type (D, L, I) from the last 7 days, skipping backups that appear
                ' in restorehistory and those written to the NUL device, and reports the ones
                ' without checksums.
                Dim sql2008orNewerChecks As String = <code><![CDATA[
 

    

    BEGIN TRY
		;WITH logBackupsCTE AS
		(
		  SELECT BS.[database_name], MAX(BS.[backup_finish_date]) AS [last_log_backup_date]  
		   FROM msdb.dbo.backupset BS  WITH (NOLOCK)
		   WHERE BS.type = 'L'  AND is_snapshot = 0
		   GROUP BY BS.[database_name]  
		),
		fullBackupsCTE as 
		(
		  SELECT BS.[database_name], MAX(BS.[backup_finish_date]) AS [last_data_backup_date]  
			FROM msdb.dbo.backupset BS   WITH (NOLOCK)
		   WHERE BS.type = 'D'  AND is_snapshot = 0
		   GROUP BY BS.[database_name]  
		)
		INSERT INTO @scanReport
			( [severity], [warningMessage], [url], [IssueID] ) 
		SELECT 'Alert', 
					 D.[recovery_model_desc] + ' recovery model database [' + 
					 cast(D.[name] COLLATE Latin1_General_CI_AI as nvarchar(300)) + '] with no log backups since last full backup.' ,
					'https://monitor-help.example/full_backup_with_no_log',
					28
		  FROM sys.databases D 
		  LEFT OUTER JOIN logBackupsCTE as logsCte  ON D.[name] = logsCte.[database_name] 
		  LEFT OUTER JOIN fullBackupsCTE as fullCte ON D.[name] = fullCte.[database_name] 
		 WHERE D.[recovery_model_desc] <> 'SIMPLE' 
		   AND D.[name] <> 'model'
           AND D.state_desc = 'ONLINE'
		   AND (  logsCte.[last_log_backup_date] IS NULL 
			   OR logsCte.[last_log_backup_date] < fullCte.[last_data_backup_date] )
		OPTION (RECOMPILE); 
	END TRY
    BEGIN CATCH
    END CATCH;
    

    BEGIN TRY
		;WITH lastBackupsCTE AS
          (
	         SELECT bs.*, ROW_NUMBER() OVER (PARTITION BY database_guid, type ORDER BY backup_start_date desc) as ranker
	         FROM msdb.dbo.backupset bs WITH ( NOLOCK ) 
             LEFT JOIN msdb.dbo.restorehistory rh WITH (NOLOCK) ON bs.backup_set_id = rh.backup_set_id 
	        WHERE  is_snapshot = 0
	          AND backup_start_date > GETDATE() - 7
			AND rh.restore_history_id is null
          )  
          INSERT INTO @scanReport
                       ( [severity], [warningMessage], [url], [IssueID] )
           SELECT DISTINCT 'Availability',
                        'Full Database backup for [' + bs.database_name + '] is not using CHECKSUM.',
                        'https://monitor-help.example/BackupsWithoutChecksum',
 			          51
                FROM lastBackupsCTE as bs
               INNER JOIN msdb.dbo.backupmediafamily bmf WITH ( NOLOCK ) ON bs.media_set_id = bmf.media_set_id
               WHERE has_backup_checksums = 0
			     AND bmf.physical_device_name <> 'NUL' -- special case to deal with Veeam
           	     AND bs.ranker = 1
				and bs.type = 'D'
		 UNION ALL
           SELECT DISTINCT 'Availability',
                        'Log backup for [' + bs.database_name + '] is not using CHECKSUM.',
                        'https://monitor-help.example/BackupsWithoutChecksum',
 			          51
                FROM lastBackupsCTE as bs
               INNER JOIN msdb.dbo.backupmediafamily bmf WITH ( NOLOCK ) ON bs.media_set_id = bmf.media_set_id
               WHERE has_backup_checksums = 0
			     AND bmf.physical_device_name <> 'NUL' -- special case to deal with Veeam
           	     AND bs.ranker = 1
				and bs.type = 'L'
            UNION ALL

		  SELECT DISTINCT 'Availability',
                        'Differential backup for [' + bs.database_name + '] is not using CHECKSUM.',
                        'https://monitor-help.example/BackupsWithoutChecksum',
 			          51
                FROM lastBackupsCTE as bs
                     INNER JOIN msdb.dbo.backupmediafamily bmf WITH ( NOLOCK ) ON bs.media_set_id = bmf.media_set_id
               WHERE has_backup_checksums = 0
			     AND bmf.physical_device_name <> 'NUL' -- special case to deal with Veeam
           	     AND bs.ranker = 1
				and bs.type = 'I'
              OPTION( RECOMPILE );
	END TRY
    BEGIN CATCH
    END CATCH;
    BEGIN TRY
	   INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
	   SELECT 'Warning', 
	          'Server setting [Max Server Memory] is set to a value higher than the amount of ram on the server, value set is ' + 
			  cast((cast( value as bigint) / 1024 ) as varchar(100)) + 'gb',
			'https://monitor-help.example/max_server_memory',
			27
	   FROM sys.configurations
	   WHERE name like 'max server memory%'
	    AND value > (select TOP 1 total_physical_memory_kb from sys.dm_os_sys_memory) / 1024
	    AND value < 2147483647
	   ORDER BY name OPTION (RECOMPILE);
    END TRY
    BEGIN CATCH
    END CATCH;    BEGIN TRY
        INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
               SELECT 'Alert',
                      '[' + [name] + '] has page verify option set to NONE.',
                      'https://monitor-help.example/Page_Verify_None',
				  24
               FROM [sys].[databases]
               WHERE [page_verify_option] = 0;-- DatabaseHealth  
    END TRY
    BEGIN CATCH
    END CATCH;
    BEGIN TRY
        INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
           SELECT 'Warning',
                 'msdb.dbo.sysmaintplan_logdetail contains ' + cast(numOlder as varchar(100) )+ ' rows older than a year and as far back as ' 
		        + CONVERT(varchar, start_time, 101)  + '.',
                 'https://monitor-help.example/extended_sysmaintplan_logdetail',
	                49
                FROM (
	                SELECT TOP 1 start_time, count(1) OVER() as numOlder
					  FROM msdb.dbo.sysmaintplan_logdetail WITH (NOLOCK)
					 WHERE start_time < GETDATE() - 365
					 ORDER BY start_time ASC) as t
            WHERE numOlder > 10
    	  OPTION (RECOMPILE);   
    END TRY
    BEGIN CATCH
    END CATCH;
   
    BEGIN TRY
        CREATE TABLE #maintPlanCheck
        (
           [PlanName] VARCHAR(1000),
           [PackageSource] NVARCHAR(MAX),
           [JobName] VARCHAR(1000),
           [StepName] VARCHAR(1000)
        );

        INSERT INTO #maintPlanCheck
        SELECT REPLACE(j.[name], '.' + js.[step_name], '') AS [PlanName]
             , cast(PackageSource as NVARCHAR(MAX))
             , j.[name]
             , [step_name]
        FROM [msdb].[dbo].[sysjobs] AS [j]  WITH (NOLOCK)
        JOIN [msdb].[dbo].[sysjobsteps] AS [js]  WITH (NOLOCK) ON [js].[job_id] = [j].[job_id]
        JOIN [master].[dbo].[sysservers] AS [s]  WITH (NOLOCK) ON [s].[srvid] = [j].[originating_server_id]
        INNER JOIN (
	           SELECT t.name, PackageSource
	           FROM (
		          SELECT name
			           ,CAST(CAST(packagedata as varbinary(max)) as xml) AS PackageSource
		            FROM msdb.dbo.sysssispackages WITH (NOLOCK) ) as t
	           WHERE cast(t.PackageSource as nvarchar(max)) like '%"STOCK:SEQUENCE"%'
	           ) as p on p.name = REPLACE(j.[name], '.'+ js.[step_name], '')
        WHERE [subsystem] = 'SSIS'
              AND [command] LIKE '/Server%'
              AND [enabled] = 1;


       INSERT INTO @scanReport
                       ( [severity], [warningMessage], [url], [IssueID] )
	   SELECT * FROM (
        SELECT 'Warning' as severity,
               'Using default Maintenance Plan Reindex Task which is not recommended' as warningMessage,
	          'https://monitor-help.example/default_Maintenance_Plan/Reindex_Task' as url,
	          45 as IssueId
          FROM #maintPlanCheck
          WHERE PackageSource like '%<DTS:Executable DTS:ExecutableType="Microsoft.SqlServer.Management.DatabaseMaintenance.DbMaintenanceReindexTask, %'
		     OR PackageSource like '%CreationName="Microsoft.DbMaintenanceReindexTask"%'
        UNION ALL 
        SELECT 'Warning',
               'Using default Maintenance Plan Shrink Database task which is not recommended',
	          'https://monitor-help.example/default_Maintenance_Plan/Database_Shrink_Task',
	          46
          FROM #maintPlanCheck
          WHERE PackageSource like '%<DTS:Executable DTS:ExecutableType="Microsoft.SqlServer.Management.DatabaseMaintenance.DbMaintenanceShrinkTask, %'
		     OR PackageSource like '%CreationName="Microsoft.DbMaintenanceShrinkTask"%'
        UNION ALL 
        SELECT 'Warning',
               'Using default Maintenance Plan Defragment Index Task which is not recommended',
	          'https://monitor-help.example/default_Maintenance_Plan/Defrag_Index_Task',
	          47
          FROM #maintPlanCheck
          WHERE PackageSource like '%<DTS:Executable DTS:ExecutableType="Microsoft.SqlServer.Management.DatabaseMaintenance.DbMaintenanceDefragmentIndexTask, %'
		     OR PackageSource like '%CreationName="Microsoft.DbMaintenanceDefragmentIndexTask"%'
        UNION ALL 
        SELECT 'Warning',
               'Using default Maintenance Plan Check Integrity Task which is not recommended.',
	          'https://monitor-help.example/default_Maintenance_Plan/Check_Integrity_Task',
	          48
          FROM #maintPlanCheck
          WHERE PackageSource like '%<DTS:Executable DTS:ExecutableType="Microsoft.SqlServer.Management.DatabaseMaintenance.DbMaintenanceCheckIntegrityTask, %'
		     OR PackageSource like '%CreationName="Microsoft.DbMaintenanceCheckIntegrityTask%'
        UNION ALL 
        SELECT 'Warning',
               'Using obsolete sproc xp_sqlmaint in a maintenance plan ' + JobName + ' - ' + StepName,
	          'https://monitor-help.example/obsolete_xp_sqlmaint',
	          64
          FROM #maintPlanCheck
          WHERE PackageSource like '%xp_sqlmaint%'
		) as t;

        DROP TABLE #maintPlanCheck;

    END TRY
    BEGIN CATCH
    END CATCH;
    BEGIN TRY
        DECLARE @version as float;
        SELECT @version = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') as NVARCHAR(30)), 1, 4) as float);
        IF (@version > 10 AND serverproperty('EngineEdition') IN (2,3)) 
        OR (@version = 10 AND serverproperty('EngineEdition') = 3)
        BEGIN			   
          ;WITH lastBackupsCTE AS
          (
	         SELECT bs.*, ROW_NUMBER() OVER (PARTITION BY database_guid, type ORDER BY backup_start_date desc) as ranker
	           FROM msdb.dbo.backupset bs WITH ( NOLOCK )
	           LEFT JOIN msdb.dbo.restorehistory rs on rs.backup_set_id = bs.backup_set_id
	          WHERE is_snapshot = 0
			    AND rs.backup_set_id IS NULL
	            AND backup_start_date > GETDATE() - 7
          )  
          INSERT INTO @scanReport
                       ( [severity], [warningMessage], [url], [IssueID] )
           SELECT DISTINCT 'Alert',
                        'Database [' + bs.database_name + '] is not using compressed backups.',
                        'https://monitor-help.example/NotUsingCompressedBackups',
 			          8
                FROM lastBackupsCTE as bs
                     INNER JOIN msdb.dbo.backupmediafamily bmf WITH ( NOLOCK ) ON bs.media_set_id = bmf.media_set_id
                WHERE bs.compressed_backup_size = backup_size
			  AND bmf.physical_device_name <> 'NUL' -- special case to deal with Veeam
           	   AND bs.ranker = 1
                OPTION( RECOMPILE );
        END
    END TRY
    BEGIN CATCH
    END CATCH;

    

]]></code>.Value
                ' The spliced text lands inside the template's outer ELSE block, right after the
                ' Express and memory-dump sections.
                tsqlScan = tsqlScan.Replace("--<!!!2008orNewerChecks!!!>", sql2008orNewerChecks)
            Else
                ' Removing the marker is enough, since it is only a comment; the template still
                ' parses without the block.
                tsqlScan = tsqlScan.Replace("--<!!!2008orNewerChecks!!!>", "")
            End If
            ' On 2008 R2 or older, DBCC LOGINFO returns no RecoveryUnitID column, so the column is
            ' removed from #VLFInfo to keep INSERT ... EXEC column counts equal. Without this, the
            ' insert fails and the empty CATCH silently drops the VLF check.
            If database.IsSqlServer2008R2orOlder Then
                tsqlScan = tsqlScan.Replace("RecoveryUnitID int,", "")
            End If
            ' On 2008 or older and on 2008 R2 RTM, the marker is blanked. The template's
            ' surrounding TRY then holds only SET NOCOUNT ON, so the compression-default,
            ' memory-dump and Agent-state checks don't run.
            If database.IsSqlServer2008orOlder.Equals(True) Then
                tsqlScan = tsqlScan.Replace("--<!!!MemoryDumps!!!>", "")
            ElseIf database.IsSqlServer2008R2RTM Then
                tsqlScan = tsqlScan.Replace("--<!!!MemoryDumps!!!>", "")
            Else
                ' The block is built to sit inside the template's BEGIN TRY ... END TRY around the
                ' marker. Its first part ends with END TRY/BEGIN CATCH/END CATCH, closing the
                ' template's TRY, and its last part is left open so that the template's own END
                ' TRY closes it. Issue 60 is raised when the running value of 'backup compression
                ' default' isn't 1. Up to 10 memory dumps from the last 5 days become Urgent issue
                ' 9999.
                Dim sqlMemoryDumps As String = <code><![CDATA[

		   DECLARE @configureOutput AS TABLE
		  (
			 settingName NVARCHAR(1000),
			 minVal INTEGER,
			 maxVal INTEGER,
			 configVal INTEGER,
			 runVal INTEGER
		  );
		  INSERT INTO @configureOutput EXEC sp_configure 'backup compression default';

	    INSERT INTO @scanReport ( [severity], [warningMessage], [url], [IssueID] )				   
		SELECT 'Performance', 
		       'Default backup compression is not enabled.', 
               'https://monitor-help.example/default_backup_compression_not_enabled',
	          60
		FROM @configureOutput
		WHERE runVal <> 1;

END TRY
BEGIN CATCH
END CATCH;
    

BEGIN TRY

     INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
    SELECT * 
    FROM (SELECT TOP 10 'Urgent' as col1, 
                    'Memory Dump at ' + convert(varchar, creation_time, 20) + ' ' + [filename] as message,
                    'https://monitor-help.example/MemoryDump' as url,
                    9999 as [IssueID]
        FROM sys.dm_server_memory_dumps WITH (NOLOCK) 
        WHERE creation_time > GETDATE() - 5
        ORDER BY creation_time DESC) as t;
    END TRY
    BEGIN CATCH
    END CATCH;
    BEGIN TRY
        DECLARE @agent NVARCHAR(512);
        SELECT @agent = COALESCE(N'SQLAgent$' + CONVERT(SYSNAME, SERVERPROPERTY('InstanceName')), N'SQLServerAgent');
        DECLARE @results TABLE ( currentstate varchar(100) );

        INSERT INTO @results
        EXEC master.dbo.xp_servicecontrol 'QueryState', @agent;

     INSERT INTO @scanReport
               ( [severity], [warningMessage], [url], [IssueID] )				   
        SELECT 'Alert', 
            'SQL Agent does not appear to not be running',
            'https://monitor-help.example/SQL_Agent_Not_running',
            9998 as [IssueID]
        FROM @results
        WHERE currentstate NOT LIKE 'Running%' AND CHARINDEX('Express Edition', @@version) = 0;
]]></code>.Value
                ' The dump, compression and Agent checks are spliced in only when neither of the
                ' earlier conditions matched.
                tsqlScan = tsqlScan.Replace("--<!!!MemoryDumps!!!>", sqlMemoryDumps)
            End If

            ' Each latest build number is pasted as raw text after a SET into an INTEGER variable,
            ' so every SqlVersions value must be plain numeric text. The scan compares it with
            ' @buildRevision, taken from the server's ProductVersion. The major version is the
            ' first four characters as a float: '10.50.2500.0' gives '10.5' → 10.5, and that
            ' branch takes its four build characters from position 7 → '2500'.
            Dim c As New DatabaseHealthComponents.SqlVersions
            ' Other majors take four characters from position 6, which for a string shaped like
            ' 12.0.nnnn.n are the build digits; the 14, 15 and 16 branches also strip any dot from
            ' that result. A server on build 2500 with a latest value above 2500 gets the
            ' out-of-date row; equal or higher gets nothing.
            tsqlScan = tsqlScan.Replace("---<<<latest2005Version>>>", c.latest2005Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2008Version>>>", c.latest2008Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2008R2Version>>>", c.latest2008R2Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2012Version>>>", c.latest2012Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2014Version>>>", c.latest2014Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2016Version>>>", c.latest2016Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2017Version>>>", c.latest2017Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2019Version>>>", c.latest2019Version)
            tsqlScan = tsqlScan.Replace("---<<<latest2022Version>>>", c.latest2022Version)

            '------------- do the xml checks part
            Dim newTsql As String = ""
            ' The per-issue catalog is parsed on every construction; a malformed resource throws
            ' into the constructor's catch and no scan runs.
            Dim xmlDoc As New System.Xml.XmlDocument
            xmlDoc.LoadXml(My.Resources.QuickScanDetails)
            ' Only elements named Issue are considered, wherever they sit in the resource.
            Dim nodes As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("Issue")

            ' Each Issue with a Query child becomes its own TRY block. If the query fails on the
            ' server, its CATCH inserts a row with severity ERRORERRORERRORERROR, the Issue's
            ' IssueID attribute text as the message, and issue 0, so the failure shows in the list
            ' instead of stopping the scan.
            For Each xn As XmlElement In nodes
                ' An Issue without an IssueID attribute throws when the CATCH text is built; the
                ' exception is swallowed here and only that Issue is left out.
                Try
                    If (Not (IsNothing(xn.Item("Query")))) Then
                        Dim minVersionSql As String = ""

                        Try
                            ' An optional minVersion attribute becomes a guard on
                            ' @thisMajorVersion, the float declared at the top of the template.
                            ' For example, minVersion="11" gives "IF @thisMajorVersion >= 11", so
                            ' a 10.5 server skips that query while an 11 server runs it.
                            If (xn.Item("Query").Attributes.GetNamedItem("minVersion") IsNot Nothing) Then
                                If (xn.Item("Query").Attributes("minVersion").Value IsNot Nothing) Then
                                    minVersionSql = "IF @thisMajorVersion >= " & xn.Item("Query").Attributes("minVersion").Value & "  "
                                End If
                            End If
                        Catch ex As Exception
                        End Try

                        ' The guard is followed directly by the BEGIN ... END that wraps the query
                        ' text, so the IF applies to the whole query block. With no minVersion,
                        ' the same block runs on every version.
                        newTsql = newTsql + "
                    BEGIN TRY
" + minVersionSql + "
                        BEGIN
" + xn.Item("Query").InnerText + "
                        END
                    END TRY
                    BEGIN CATCH
                        INSERT INTO @scanReport ( [severity], [warningMessage], [url], [IssueID] )				   
                        VALUES ('ERRORERRORERRORERROR', '" + xn.Attributes("IssueID").InnerText + "', '', 0);
                    END CATCH
"

                    End If
                Catch ex As Exception
                End Try
            Next

            ' The generated blocks replace the marker that sits after the VLF check and before the
            ' version checks, so they run in that order and share @scanReport and
            ' @thisMajorVersion.
            tsqlScan = tsqlScan.Replace("---<<<QuickscanXmlChecks>>>", newTsql)

            ' Holding Ctrl and Shift while the report opens shows the debug button and writes the
            ' fully assembled script, which is the text actually sent to the server.
            If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                mainForm.DebugButton.Visible = True
                mainFormIn.writeDebug(tsqlScan)
            End If

            ' The scan walks every database and several system procedures, so its timeout is set
            ' to 600, far above the 30 to 180 passed by the single-purpose actions in this class.
            queryTimeout = 600
            setQuery(tsqlScan)
            ' The text given here is what the panel shows when the scan returns no rows.
            showNoChartPanelWithParamsForDatabase(6, "No warnings Or issues found.", "", False)
            ' Ignored rows are removed only after the list is filled, since the filter reads each
            ' row's issue number from the list itself.
            removeIgnoredItems()
            ' Column resizing is skipped when nothing is left to measure.
            If (lv.Items.Count > 0) Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 3, -1, -1, -1)
            End If

            ' The handler is declared with an EnhancedListView sender and relies on Visual Basic's
            ' relaxed delegate conversion to fit MouseEventHandler.
            Dim mouseEventHandler As New MouseEventHandler(AddressOf Me.showAdditionalPopupMenu)
            AddHandler lv.MouseClick, mouseEventHandler
            lv.Focus()
            ' Converting through ToString and CDbl lets InstanceLimit of any type be compared
            ' numerically; a non-numeric value throws into the catch below.
            If CDbl(mainForm.InstanceLimit.ToString()) < 20 Then
                mainForm.showMoreInfoPictureBox("http://consulting.example/DatabaseHealthConsultRequest")
            End If
        Catch ex As Exception
            ' The script as built so far is sent before the exception is handled, so the exact
            ' failing text can be inspected.
            DebugMessages.Send(tsqlScan, 4, "", Nothing)
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the rows and deletes those flagged in the settings file.
    ''' </summary>
    Private Sub removeIgnoredItems()

        ' Iterates from the last row down, because removing a row shifts the ones after it. With
        ' three rows, removing index 1 while going down from 2 leaves index 0 still valid for the
        ' next pass.
        For i As Integer = lv.Items.Count - 1 To 0 Step -1
            Dim item As ListViewItem
            item = lv.Items(i)

            Dim isIgnored As Boolean
            ' Sub-item 4 is the issue number column set up in setupControls; each call reopens the
            ' settings file.
            isIgnored = isItemIgnored(item.SubItems(4).Text)

            If (isIgnored) Then
                item.Remove()
            End If
        Next
    End Sub

    ''' <summary>
    ''' A check counts as ignored only when a setting holds exactly "Ignore". The global section
    ''' QuickScan.Ignore is read first, then the section named after the current server. For issue
    ''' 27 on server X, key Item27 is looked up in QuickScan.Ignore and then in
    ''' QuickScan.IgnoreForDatabase.X. Any other value, or none, keeps the row.
    ''' </summary>
    Private Function isItemIgnored(ByRef itemNumber As String) As Boolean
        Dim xmlSettingsFile As New MyXmlSettingsFile
        Dim result As String = xmlSettingsFile.GetSectionValue("QuickScan.Ignore", "Item" + itemNumber, "")
        If Not (result = "Ignore") Then
            ' Despite the section's name, it is keyed by server name from the connect string, so
            ' every database on one instance shares it.
            result = xmlSettingsFile.GetSectionValue("QuickScan.IgnoreForDatabase." + database.getServerNameFromConnectString, "Item" + itemNumber, "")
        End If
        Return (result = "Ignore")
    End Function

    ''' <summary>
    ''' Builds the seven columns. Positions matter: 1 type, 2 warning, 3 link, 4 issue number and 5
    ''' additional text are read by index throughout the class.
    ''' </summary>
    Private Sub setupControls()
        Try

            mainForm.removeAllListViewsAndCharts()
            ' The array is read as repeated triples of header text, width and alignment.
            lv.MakeColumnHeaders(New Object() {"Row", 50, HorizontalAlignment.Center, "Type", 100, HorizontalAlignment.Left, "Warning", 500, HorizontalAlignment.Left, "Link", 60, HorizontalAlignment.Left, "Issue", 40, HorizontalAlignment.Left, "Additional", 80, HorizontalAlignment.Left, "Assigned To", 110, HorizontalAlignment.Left})
            AddHandler lv.DoubleClick, AddressOf ListView_DoubleClick
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Double-click opens the row's link column through the shell, so a URL opens in the default
    ''' browser.
    ''' </summary>
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            ' With no selection, SelectedItems(0) throws; an empty link makes Process.Start throw.
            ' Both end in HandleException.
            Dim target As String = lv.SelectedItems(0).SubItems(3).Text
            System.Diagnostics.Process.Start(target)
        Catch ex As Exception
            HandleException(ex, "")

        End Try
    End Sub

    ''' <summary>
    ''' Builds the right-click menu: common entries, then, when exactly one row is selected, assign,
    ''' snooze and ignore submenus plus actions chosen by that row's issue number. Several actions
    ''' appear only while Ctrl and Shift are held at the moment of the click.
    ''' </summary>
    Private Sub showAdditionalPopupMenu(sender As EnhancedListView, e As System.Windows.Forms.MouseEventArgs)
        ' Show menu only if the right mouse button is clicked.
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' New items are appended to the strip that the list itself supplies.
            Dim popupMenu As ContextMenuStrip = sender.getPopupContextMenuStrip

            popupMenu.Items.Add("-")

            Dim Item As ToolStripItem = popupMenu.Items.Add("Run Deep Scan")
            ' A Tag of -1 marks an item with no per-row value. Only the send handlers test it;
            ' handlers that need data take a database or login name from Tag instead.
            Item.Tag = -1
            AddHandler Item.Click, AddressOf Me.runDeepScan

            ' Ctrl+Shift is read from the keyboard state at click time; releasing the keys later
            ' doesn't remove the entry.
            If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                popupMenu.Items.Add("-")
                Dim item2 As ToolStripItem = popupMenu.Items.Add("Send Report to Lorveza")
                item2.Tag = -1
                AddHandler item2.Click, AddressOf Me.sendQuickscanToLorveza
            End If
            ' Per-row actions read lv.SelectedItems(0) directly, so they are offered only with
            ' exactly one row selected.
            If (lv.SelectedItems.Count = 1) Then

                ' Building the assign submenu opens a connection on every right-click; failures
                ' there are turned into a message item rather than an exception.
                popupMenu.Items.Add(getAssignToPopupMenu())
                popupMenu.Items.Add(getDailyCheckupPopupMenu())

                Dim xmlSettingsFile As New MyXmlSettingsFile

                popupMenu.Items.Add("-")

                Dim ignoreMenu As New ToolStripMenuItem("Ignore")

                ' The variable names run opposite to the labels: this item, labelled for this
                ' instance, calls ignoreItem, which writes the per-server section.
                Dim ignoreItemAllInstancesMenuItem As ToolStripItem = ignoreMenu.DropDownItems.Add("Ignore this check on this instance")
                ignoreItemAllInstancesMenuItem.Tag = -1
                AddHandler ignoreItemAllInstancesMenuItem.Click, AddressOf Me.ignoreItem

                ' Labelled for all instances, this entry calls ignoreItemAllInstances, which
                ' writes the global QuickScan.Ignore section.
                Dim showItemInstanceMenuItem As ToolStripItem = ignoreMenu.DropDownItems.Add("Ignore this check on all instances")
                showItemInstanceMenuItem.Tag = -1
                AddHandler showItemInstanceMenuItem.Click, AddressOf Me.ignoreItemAllInstances

                ' Only one of Show and Hide is offered, depending on the current ShowIgnoredItems
                ' value; both just flip it and reload.
                If (xmlSettingsFile.GetValue("ShowIgnoredItems", "") = "True") Then
                    Dim hideMenuItem As ToolStripItem = ignoreMenu.DropDownItems.Add("Hide ignored items")
                    hideMenuItem.Tag = -1
                    AddHandler hideMenuItem.Click, AddressOf Me.hideIgnoredItems
                Else
                    Dim showMenuItem As ToolStripItem = ignoreMenu.DropDownItems.Add("Show ignored items")
                    showMenuItem.Tag = -1
                    AddHandler showMenuItem.Click, AddressOf Me.showIgnoredItems
                End If

                Dim clearMenuItem As ToolStripItem = ignoreMenu.DropDownItems.Add("Clear ignored items")
                clearMenuItem.Tag = -1
                AddHandler clearMenuItem.Click, AddressOf Me.clearIgnoredItems

                popupMenu.Items.Add(ignoreMenu)

                Dim selectedRow As ListViewItem
                selectedRow = lv.SelectedItems(0)
                Dim QuickScanRowNumber As String
                ' The issue number is matched as text, so only exact strings such as "27" select a
                ' case.
                QuickScanRowNumber = selectedRow.SubItems(4).Text

                Select Case QuickScanRowNumber

                    ' Issue 1 comes from the VLF check in the template.
                    Case "1" ' VLF WARNING MESSAGE

                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("VLF Advisor")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.vlfAdvisor
                        End If

                    ' Issue 2 only offers navigation to the error log report.
                    Case "2"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Jump To Error Log Report")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.JumpToErrorLogReport

                    ' Issue 5 gets three growth-setting scripts that differ only in the MB sizes
                    ' they choose.
                    Case "5"

                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Fix Percent Growth For All Databases - Fast Storage")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.fixPercentGrowthFastStorage

                            Dim item5 As ToolStripItem = popupMenu.Items.Add("Fix Percent Growth For All Databases - Medium Storage")
                            item5.Tag = -1
                            AddHandler item5.Click, AddressOf Me.fixPercentGrowthMediumStorage

                            Dim item6 As ToolStripItem = popupMenu.Items.Add("Fix Percent Growth For All Databases - Slow Storage")
                            item6.Tag = -1
                            AddHandler item6.Click, AddressOf Me.fixPercentGrowthSlowStorage
                        End If


                    ' Issue 38 leads to the script that raises small fixed growth settings.
                    Case "38"

                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Fix Small Growth For All Databases")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.fixSmallGrowthStorage
                        End If


                    ' Issues 49, 29 and 41 share one remedy: the msdb history clean-up job.
                    Case "49", "29", "41"

                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Install an Agent Job to  maintain msdb And purge history")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.AddMsdbMaintenaceTask

                    Case "13" '  Turn on remote DAC Admin connection
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Enable Remote DAC")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.enableRemoteDAC


                    Case "21" '  auto close
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Turn Off AUTO_CLOSE for all databases running on this instance.")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.TurnOffAutoclose

                    Case "22" '  auto shrink
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Turn Off AUTO_SHRINK for all databases running on this instance.")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.TurnOffAutoshrink

                    ' Both issue 23 and issue 24 (page verify NONE in the 2008 block) route to the
                    ' same script, which handles page_verify_option 0 and 1.
                    Case "23", "24" ' page verify not CHECKSUM
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Set page verify to checksum for all databases on ths instance.")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.SetPageVerifyChecksum

                    ' Issues 25 and 26 are the never-run and older-than-30-days CheckDB rows from
                    ' the template.
                    Case "25", "26"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Jump To DBCC CheckDB Report")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.JumpToDBCCCheckDBReport


                    ' Issue 27 is the max server memory row; both entries compute the new value on
                    ' the server.
                    Case "27"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Set Max Server Memory to total less 2gb")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.maxServerMemoryLess2gb

                        Dim item5 As ToolStripItem = popupMenu.Items.Add("Set Max Server Memory to total less 4gb")
                        item5.Tag = -1
                        AddHandler item5.Click, AddressOf Me.maxServerMemoryLess4gb


                    ' Issue 28's message is built in the 2008 block as recovery model + " recovery
                    ' model database [" + name + "] with no log backups since last full backup.".
                    Case "28"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim warning As String = selectedRow.SubItems(2).Text
                            ' For a FULL recovery model row, "[" sits at index 29 and the tail
                            ' after the name adds 45 characters. For database Sales, the length is
                            ' 30 + 5 + 45 = 80, and Substring(29, 80 - 73) returns "[Sales]",
                            ' brackets included.
                            Dim dbName As String = warning.Substring(29, warning.Length - 73)
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Add Ola Scripts.")
                            item4.Tag = dbName
                            AddHandler item4.Click, AddressOf Me.AddOlaScripts

                            ' The bracketed name is passed through Tag; SwitchToSimple removes the
                            ' brackets and re-quotes it.
                            Dim item5 As ToolStripItem = popupMenu.Items.Add("Switch database " + dbName + " to simple recovery model.")
                            item5.Tag = dbName
                            AddHandler item5.Click, AddressOf Me.SwitchToSimple
                        End If


                    ' Issues 31 and 32 each change a single server option through sp_configure.
                    Case "31"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Set cost threshold for parallelism to 50")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.costThreshold50
                        End If

                    Case "32"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Set Max Degree of Parallelism to match number of cores (max of 8)")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.setMaxDegreeOfParallelism
                        End If


                    Case "35"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Turn on Optimize for Ad Hoc Workloads")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.optimizeForAdHoc

                    ' Issue 40 offers both the orphan users report and a direct drop of the named
                    ' user.
                    Case "40"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Orpan Users Report")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.JumpToOrphanUsersReport
                        Dim warning As String = selectedRow.SubItems(2).Text
                        Dim item5 As ToolStripItem = popupMenu.Items.Add("Remove orphan user.")
                        ' The first 12 characters of the warning are dropped. removeOrphanUser
                        ' expects what remains to start with the bracketed user name and to
                        ' contain the bracketed database name later on.
                        item5.Tag = warning.Substring(12)
                        AddHandler item5.Click, AddressOf Me.removeOrphanUser

                    Case "51"
                        ' The checksum default is offered only on 2014 or newer, where
                        ' sp_configure has a 'backup checksum default' option.
                        If ((Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift) AndAlso database.IsSqlServer2014orNewer Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Add backup checksum setting via sp_configure.")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.AddBackupChecksumDefault
                        End If
                    Case "52"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Turn off priority boost")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.turnOffPriorityBoost

                    ' Issue 54 reuses the same parallelism script as issue 32.
                    Case "54"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Set Max Degree of Parallelism to match number of cores (max of 8)")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.setMaxDegreeOfParallelism
                        End If


                    ' Issue 60 is the compression-default row from the memory-dump block.
                    Case "60"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Set compressed backups as the default for this instance.")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.enableCompressedBackupsDefault

                    ' Issue 65 offers three retention counts, each written to the registry on the
                    ' server.
                    Case "65"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Set number of error logs to retain to 10")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.setRetain10ErrorLogs

                            Dim item5 As ToolStripItem = popupMenu.Items.Add("Set number of error logs to retain to 20")
                            item5.Tag = -1
                            AddHandler item5.Click, AddressOf Me.setRetain20ErrorLogs

                            Dim item6 As ToolStripItem = popupMenu.Items.Add("Set number of error logs to retain to 30")
                            item6.Tag = -1
                            AddHandler item6.Click, AddressOf Me.setRetain30ErrorLogs
                        End If

                    Case "66"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Set database owner...")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.setDatabaseOwner
                        End If

                    ' Issue 73 offers bulk changes for every login and, when the warning holds a
                    ' bracket after its first character, two changes for the one login named
                    ' there.
                    Case "73"
                        popupMenu.Items.Add("-")
                        Dim item4 As ToolStripItem = popupMenu.Items.Add("Fix all logins with non-existent default databases. Set to master.")
                        item4.Tag = -1
                        AddHandler item4.Click, AddressOf Me.loginsWithNonExistantLoginsMaster

                        Dim item5 As ToolStripItem = popupMenu.Items.Add("Fix all logins with non-existent default databases. Set to TempDB.")
                        item5.Tag = -1
                        AddHandler item5.Click, AddressOf Me.loginsWithNonExistantLoginsTempDB

                        Dim warning As String = selectedRow.SubItems(2).Text
                        If (warning.IndexOf("[") > 0) Then
                            ' Everything from the first "[" onward becomes the login text; the
                            ' per-login handlers then remove all brackets.
                            warning = warning.Substring(warning.IndexOf("["))
                            Dim item6 As ToolStripItem = popupMenu.Items.Add("Set default database to TempDB for login " + warning)
                            item6.Tag = warning
                            AddHandler item6.Click, AddressOf Me.loginsWithNonExistantLoginsTempDBOneUser

                            Dim item7 As ToolStripItem = popupMenu.Items.Add("Set default database to master for login " + warning)
                            item7.Tag = warning
                            AddHandler item7.Click, AddressOf Me.loginsWithNonExistantLoginsMasterOneUser

                        End If


                    Case "75"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Set Notify On Failure")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.SetNotifyOnFailure
                        End If

                    Case "80"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Add Operator")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.AddOperator
                        End If

                    ' Issue 85 reads two levels and a database name from fixed positions in the
                    ' warning. The last 3 characters are the target level, 3 characters starting
                    ' 19 from the end are the current level, and the name is taken from index 9
                    ' with length minus 69 characters.
                    Case "85"
                        If (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                            popupMenu.Items.Add("-")
                            Dim warning As String = selectedRow.SubItems(2).Text
                            Dim newCompat As String = warning.Substring(warning.Length - 3, 3)
                            Dim oldCompat As String = warning.Substring(warning.Length - 19, 3)
                            Dim dbName As String = warning.Substring(9, warning.Length - 69)
                            Dim runLimit As Integer
                            runLimit = 10
                            ' Adds one item per step of 10 up to the target. From 100 to 130, it
                            ' adds 110, 120 and 130, then stops because 140 > 130. runLimit caps
                            ' the list at 10 items, and CInt throws if either level text isn't
                            ' numeric.
                            While (CInt(oldCompat) + 10 <= CInt(newCompat)) And runLimit > 0
                                runLimit = runLimit - 1
                                oldCompat = (CInt(oldCompat) + 10).ToString
                                Dim item4 As ToolStripItem
                                item4 = popupMenu.Items.Add("Bump Compat Level for database " + dbName + " to " + oldCompat)
                                item4.Tag = dbName
                                ' Each level maps to its own handler; a level outside 110 to 170
                                ' still gets a menu item but no Click handler.
                                If (oldCompat = "110") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo110
                                ElseIf (oldCompat = "120") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo120
                                ElseIf (oldCompat = "130") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo130
                                ElseIf (oldCompat = "140") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo140
                                ElseIf (oldCompat = "150") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo150
                                ElseIf (oldCompat = "160") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo160
                                ElseIf (oldCompat = "170") Then
                                    AddHandler item4.Click, AddressOf Me.BumpCompatTo170
                                End If

                            End While
                        End If

                    ' The rotation job needs SQL Server Agent, so it isn't offered on Express.
                    Case "97"

                        If (Not database.IsExpress) Then
                            popupMenu.Items.Add("-")
                            Dim item4 As ToolStripItem = popupMenu.Items.Add("Install an Agent Job to rotate error log weekly")
                            item4.Tag = -1
                            AddHandler item4.Click, AddressOf Me.AddRotateLogJob
                        End If

                End Select


            End If

            ' The menu opens at the click point relative to the list.
            popupMenu.Show(DirectCast(sender, Control), e.Location)

        End If
    End Sub

    ''' <summary>
    ''' Builds the snooze submenu. 15, 30 and 45 days are passed as given, and "Ignore forever" is
    ''' stored as a 9999-day snooze.
    ''' </summary>
    Private Function getDailyCheckupPopupMenu() As ToolStripMenuItem
        Dim item As New ToolStripMenuItem("Daily Checkup")
        Try

            Dim showMenuItem As ToolStripItem = item.DropDownItems.Add("Snooze for 15 days")
            showMenuItem.Tag = -1
            AddHandler showMenuItem.Click, AddressOf Me.DailyCheckupSnooze15Days

            Dim showMenuItem30 As ToolStripItem = item.DropDownItems.Add("Snooze for 30 days")
            showMenuItem30.Tag = -1
            AddHandler showMenuItem30.Click, AddressOf Me.DailyCheckupSnooze30Days

            Dim showMenuItem45 As ToolStripItem = item.DropDownItems.Add("Snooze for 45 days")
            showMenuItem45.Tag = -1
            AddHandler showMenuItem45.Click, AddressOf Me.DailyCheckupSnooze45Days

            Dim showMenuItem9999 As ToolStripItem = item.DropDownItems.Add("Ignore forever")
            showMenuItem9999.Tag = -1
            AddHandler showMenuItem9999.Click, AddressOf Me.DailyCheckupSnoozeForever

        Catch ex As Exception

        End Try
        Return (item)
    End Function

    ''' <summary>
    ''' Lists active users from DBHealthHistory as assign targets. Users whose team value is 0 are
    ''' always shown; others appear only while Ctrl and Shift are held. Any failure, such as the
    ''' database not existing or the connection being refused, replaces the list with a single
    ''' message item.
    ''' </summary>
    Private Function getAssignToPopupMenu() As ToolStripMenuItem
        Dim assignToPopupMenu As New ToolStripMenuItem("Assign To")
        Dim sqlConnection1 As SqlConnection = Nothing

        Try
            Dim item As ToolStripItem = assignToPopupMenu.DropDownItems.Add("Add New User")
            item.Tag = -1
            AddHandler item.Click, AddressOf Me.addNewUser

            Dim qy As New Query()

            ' A separate non-pooled connection to master is used, so the three-part names in the
            ' query reach DBHealthHistory without switching the shared database object.
            sqlConnection1 = New SqlConnection(database.getFullDataSourceString() & ";App=Database Health Monitor;database=master;Pooling=false;")
            sqlConnection1.Open()
            Dim sqlAssignedUsers As String =
<code><![CDATA[
SELECT username, dranevikTeam
  FROM DBHealthHistory.dbo.AssignedUsers
WHERE active = 1
ORDER BY dranevikTeam;
]]></code>.Value

            Dim cmdAssignedUsers As New SqlCommand(sqlAssignedUsers, sqlConnection1)
            Dim rdrAssignedUsers As SqlDataReader

            rdrAssignedUsers = qy.WrapExecuteReader(cmdAssignedUsers, 90)

            Dim currentTeam As Integer = -1

            ' Rows arrive ordered by team, and separators go in at group boundaries. For rows
            ' (A,0), (B,0), (C,1), the menu gets a separator before A because nothing came before
            ' it, then A and B, then, only with Ctrl+Shift, a separator and C.
            While rdrAssignedUsers.Read
                Dim username As String = CStr(rdrAssignedUsers.Item("username"))
                Dim dranevikTeam As Integer = CInt(rdrAssignedUsers.Item("dranevikTeam"))
                If (dranevikTeam = 0) Then
                    If (currentTeam = -1) Then
                        assignToPopupMenu.DropDownItems.Add("-")
                    End If
                    Dim itemAssigned As ToolStripItem = assignToPopupMenu.DropDownItems.Add(username)
                    itemAssigned.Tag = -1
                    AddHandler itemAssigned.Click, AddressOf Me.assignToUser
                ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control And (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                    If (currentTeam = 0) Then
                        assignToPopupMenu.DropDownItems.Add("-")
                    End If
                    Dim itemAssigned As ToolStripItem = assignToPopupMenu.DropDownItems.Add(username)
                    itemAssigned.Tag = -1
                    AddHandler itemAssigned.Click, AddressOf Me.assignToUser
                End If
                ' The team is recorded even for rows that were not shown, so the separator test
                ' always compares with the previous row.
                currentTeam = dranevikTeam
            End While
            rdrAssignedUsers.Close()


            sqlConnection1.Close()
        Catch ex As Exception
            ' The connection is closed on failure too, since each right-click opens a new one.
            If (sqlConnection1 IsNot Nothing) Then sqlConnection1.Close()
            assignToPopupMenu.DropDownItems.Add("Historic monitoring must be enabled on this instance")
        End Try
        Return (assignToPopupMenu)
    End Function

    ''' <summary>
    ''' Clears the global ignore list and this server's list. Lists saved for other servers stay.
    ''' </summary>
    Private Sub clearIgnoredItems()
        Dim xmlSettingsFile As New MyXmlSettingsFile
        xmlSettingsFile.deleteSection("QuickScan.Ignore")
        xmlSettingsFile.deleteSection("QuickScan.IgnoreForDatabase." + database.getServerNameFromConnectString)
        xmlSettingsFile.Save()

        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Changes only the ShowIgnoredItems flag and reruns the report.
    ''' </summary>
    Private Sub hideIgnoredItems()
        Dim xmlSettingsFile As New MyXmlSettingsFile
        xmlSettingsFile.SetValue("ShowIgnoredItems", "False")
        xmlSettingsFile.Save()

        mainForm.reloadCurrentReport()
    End Sub

    Private Sub showIgnoredItems()
        Dim xmlSettingsFile As New MyXmlSettingsFile
        xmlSettingsFile.SetValue("ShowIgnoredItems", "True")
        xmlSettingsFile.Save()
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Writes the issue number into the global ignore section, so the check is hidden for every
    ''' server. It also resets ShowIgnoredItems so the change is visible at once.
    ''' </summary>
    Private Sub ignoreItemAllInstances()
        If (lv.SelectedItems.Count = 1) Then
            Dim selectedText As String = lv.SelectedItems(0).SubItems(4).Text
            If (selectedText.Length > 0) Then
                Dim xmlSettingsFile As New MyXmlSettingsFile
                xmlSettingsFile.setSectionValue("QuickScan.Ignore", "Item" + selectedText, "Ignore")
                xmlSettingsFile.SetValue("ShowIgnoredItems", "False")
                xmlSettingsFile.Save()
                mainForm.reloadCurrentReport()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the global version, but the key goes into the section named after the current
    ''' server.
    ''' </summary>
    Private Sub ignoreItem()
        If (lv.SelectedItems.Count = 1) Then
            Dim selectedText As String = lv.SelectedItems(0).SubItems(4).Text
            If (selectedText.Length > 0) Then
                Dim xmlSettingsFile As New MyXmlSettingsFile
                xmlSettingsFile.setSectionValue("QuickScan.IgnoreForDatabase." + database.getServerNameFromConnectString, "Item" + selectedText, "Ignore")
                xmlSettingsFile.SetValue("ShowIgnoredItems", "False")
                xmlSettingsFile.Save()
                mainForm.reloadCurrentReport()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records a snooze in DBHealthHistory's DailyCheckupActions table. Both values are integers
    ''' converted with ToString, so the concatenated SQL contains only digits from them. The days
    ''' are stored as text in the param column.
    ''' </summary>
    Private Sub DailyCheckupSnoozeItem(item As Integer, snoozedays As Integer)
        Dim ignoreSql As String = "INSERT INTO DBHealthHistory.dbo.DailyCheckupActions ([actionType], [action], [issueID], [param]) 
VALUES ('DailyCheckup', 'SnoozeIgnore', " & item.ToString & ", '" & snoozedays.ToString & "');"
        ' Failures, for example when DBHealthHistory doesn't exist, are shown to the user instead
        ' of being handled.
        Try
            database.ExecuteNonQueryNoTryCatch(ignoreSql, 30)
            mainForm.reloadCurrentReport()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DailyCheckupSnooze15Days(ByVal sender As Object, ByVal e As EventArgs)
        If (lv.SelectedItems.Count = 1) Then
            ' The issue number text is converted with CInt, so the row must hold a numeric issue.
            DailyCheckupSnoozeItem(CInt(lv.SelectedItems(0).SubItems(4).Text), 15)
        End If
    End Sub

    Private Sub DailyCheckupSnooze30Days(ByVal sender As Object, ByVal e As EventArgs)
        If (lv.SelectedItems.Count = 1) Then
            DailyCheckupSnoozeItem(CInt(lv.SelectedItems(0).SubItems(4).Text), 30)
        End If
    End Sub

    Private Sub DailyCheckupSnooze45Days(ByVal sender As Object, ByVal e As EventArgs)
        If (lv.SelectedItems.Count = 1) Then
            DailyCheckupSnoozeItem(CInt(lv.SelectedItems(0).SubItems(4).Text), 45)
        End If
    End Sub

    Private Sub DailyCheckupSnoozeForever(ByVal sender As Object, ByVal e As EventArgs)
        If (lv.SelectedItems.Count = 1) Then
            ' 9999 days is the value the "Ignore forever" item stands for.
            DailyCheckupSnoozeItem(CInt(lv.SelectedItems(0).SubItems(4).Text), 9999)
        End If
    End Sub

    ''' <summary>
    ''' The username comes from the clicked item's text (ToolStripItem.ToString returns Text), with
    ''' single quotes doubled for the string literal. The issue number is inserted as it appears in
    ''' the list.
    ''' </summary>
    Private Sub assignToUser(ByVal sender As Object, ByVal e As EventArgs)
        If (lv.SelectedItems.Count = 1) Then
            Dim issueId As String = lv.SelectedItems(0).SubItems(4).Text
            Dim sql = "EXEC DBHealthHistory.dbo.assignIssueTo @issueID = " & issueId & ", @username = '" + sender.ToString().Replace("'", "''") & "';"
            Try
                database.ExecuteNonQueryNoTryCatch(sql, 30)

                mainForm.reloadCurrentReport()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub addNewUser(ByVal sender As Object, ByVal e As EventArgs)
        Dim userName As String = ""
        ' InputBox returns an empty string on Cancel, which skips the insert.
        userName = InputBox("User name to add", "User Name?")
        If (userName.Length > 0) Then
            userName = userName.Replace("'", "") 'poor injection protection
            userName = userName.Replace(";", "") 'poor injection protection
            ' The new user has only a name; other columns, such as active and team, take whatever
            ' defaults the table defines.
            Dim sql = "INSERT INTO DBHealthHistory.dbo.AssignedUsers (username) VALUES ('" & userName & "');"
            Try
                database.ExecuteNonQueryNoTryCatch(sql, 30)

                ' The Assign To submenu is rebuilt from the database on the next right-click, so
                ' the new user shows up there.
                mainForm.reloadCurrentReport()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Produces a short XML text: the server name and one Finding element for each distinct issue
    ''' number in the list, named from the catalog.
    ''' </summary>
    Private Function getReportToSendToLorvezaXML() As String
        Dim reportText As String = ""

        reportText = reportText + "<ServerName>" & database.getServerNameFromConnectString() & "</ServerName>"
        Dim issuesXml As System.Xml.XmlDocument = Nothing
        issuesXml = New System.Xml.XmlDocument
        issuesXml.LoadXml(My.Resources.QuickScanDetails)

        Dim passedChecks As Dictionary(Of String, Integer)
        passedChecks = New Dictionary(Of String, Integer)

        Dim nodes As System.Xml.XmlNodeList = issuesXml.GetElementsByTagName("Issue")
        For Each xn As XmlElement In nodes
            ' Adding a duplicate IssueID throws, so the catalog must not repeat an IssueID.
            passedChecks.Add(xn.Attributes("IssueID").InnerText, 1)
        Next

        ' Sorting by the issue column puts equal numbers next to each other, so a finding is
        ' emitted once per run of equal numbers.
        lv.SortColumn(4)

        ' lastIssue starts at 0, so rows with issue 0, the error rows made by failed XML checks,
        ' match it and are never emitted.
        Dim lastIssue As Integer = 0

        reportText = reportText + "<Findings>"

        For Each currentItem As ListViewItem In lv.Items
            Dim currentIssue As Integer
            currentIssue = CInt(currentItem.SubItems(4).Text)

            Dim currentItemType As String
            currentItemType = currentItem.SubItems(3).Text

            If (currentIssue <> lastIssue) Then

                If (passedChecks.ContainsKey("issue" + currentIssue.ToString)) Then
                    Call passedChecks.Remove("issue" + currentIssue.ToString)
                End If


                Dim currentIssueItem As XmlElement
                ' XmlDocument.GetElementById finds elements only through attributes the document
                ' declares as IDs. An issue not found that way, or outside the catalog, produces
                ' no Finding.
                currentIssueItem = issuesXml.GetElementById("issue" + currentIssue.ToString)

                If (currentIssueItem IsNot Nothing) Then
                    Try
                        reportText = reportText + "<Finding name=""" & currentIssueItem.Attributes("Name").Value & ".""></Finding>" & vbCrLf
                    Catch ex As Exception

                    End Try
                End If

                ' For sorted issues 1, 1, 27, findings are written for 1 and 27 only.
                lastIssue = currentIssue
            End If
        Next
        reportText = reportText + "</Findings>"

        Return (reportText)

    End Function

    ''' <summary>
    ''' Returns an HTML table of server facts from a one-off non-pooled connection.
    ''' </summary>
    Private Function getMachineInformation() As String
        Dim machineConfiguration As String = "<h1>Server Configuration</h1>"
        Dim qy As New Query()

        Dim sqlConnection1 As New SqlConnection(database.getFullDataSourceString() & ";App=Database Health Monitor;database=master;Pooling=false;")
        sqlConnection1.Open()
        Dim sqlMachineInfo As String =
<code><![CDATA[
SELECT 'Server Name' as Heading, @@SERVERNAME as KeyValue, 1 as sort
UNION ALL
SELECT 'Edition' as Heading,  SERVERPROPERTY('Edition') as KeyValue, 2 as sort
UNION ALL
SELECT 'Version' as Heading,  SERVERPROPERTY('ProductVersion') as KeyValue, 3 as sort
UNION ALL
SELECT 'Version Name' as Heading, Left(@@Version, Charindex('-', @@version) - 2) As  KeyValue, 4 as sort
UNION ALL
SELECT 'Cores' as Heading,  (SELECT cpu_count FROM [sys].[dm_os_sys_info]) as KeyValue, 5 as sort
]]></code>.Value

        ' Memory rows are added only on 2008 or newer. The integer division truncates before the
        ' final /10.0 keeps one decimal: 8000000 KB × 10 = 80000000, /1024 = 78125, /1024 = 76,
        ' /10.0 = 7.6, shown as 7.6GB.
        If (database.IsSqlServer2008orNewer()) Then
            sqlMachineInfo = sqlMachineInfo +
<code><![CDATA[            
UNION ALL
SELECT 'Total Memory' as Heading, CAST(CAST( total_physical_memory_kb * 10 / 1024 / 1024 / 10.0  AS DECIMAL(18,1)) as VARCHAR(100)) + 'GB' AS KeyValue, 6 as sort FROM sys.dm_os_sys_memory
UNION ALL
SELECT 'Available Memory' as Heading, CAST(CAST( available_physical_memory_kb * 10 / 1024 / 1024 / 10.0 AS DECIMAL(18,1)) as VARCHAR(100)) + 'GB' AS KeyValue, 7 as sort FROM sys.dm_os_sys_memory  
]]></code>.Value

        End If
        Dim cmdMachineInfo As New SqlCommand(sqlMachineInfo, sqlConnection1)
        Dim rdrMachineInfo As SqlDataReader = qy.WrapExecuteReader(cmdMachineInfo, 90)
        machineConfiguration = machineConfiguration + "<table border=1>"

        ' Rows are written in the order the server returns them; the sort column is selected but
        ' not used for ordering.
        While (rdrMachineInfo.Read())
            Dim heading As String = CStr(rdrMachineInfo.Item("Heading"))
            Dim keyValue As String = CStr(rdrMachineInfo.Item("KeyValue"))
            machineConfiguration = machineConfiguration + "<tr><td align=right>" + heading + "</td><td>" + keyValue + "</td></tr>"
        End While
        machineConfiguration = machineConfiguration + "</table>"
        rdrMachineInfo.Close()
        sqlConnection1.Close()

        Return (machineConfiguration)
    End Function

    ''' <summary>
    ''' Builds the HTML report: server facts, then rows grouped by type and issue, each issue's
    ''' catalog name, description, link and recommendation, and finally the catalog checks that
    ''' produced no rows.
    ''' </summary>
    Private Function getReportToSendToLorveza() As String
        Dim reportText As String = "<h1>Findings for " & database.getServerNameFromConnectString() & "</h1>"

        reportText = reportText + "Insert table of contents here."

        reportText = reportText + getMachineInformation()


        Dim issuesXml As System.Xml.XmlDocument = Nothing
        issuesXml = New System.Xml.XmlDocument
        issuesXml.LoadXml(My.Resources.QuickScanDetails)

        Dim passedChecks As Dictionary(Of String, Integer)
        passedChecks = New Dictionary(Of String, Integer)

        Dim nodes As System.Xml.XmlNodeList = issuesXml.GetElementsByTagName("Issue")
        For Each xn As XmlElement In nodes
            passedChecks.Add(xn.Attributes("IssueID").InnerText, 1)
        Next

        ' Sorting by the type column puts each type's rows together so its heading is written
        ' once; within a type, rows keep the list's own order.
        lv.SortColumn(1)

        Dim lastIssue As Integer = 0
        Dim lastReportType As String = ""

        Dim recommendation As String = ""

        For Each currentItem As ListViewItem In lv.Items
            Dim currentIssue As Integer
            currentIssue = CInt(currentItem.SubItems(4).Text)

            Dim currentItemType As String
            currentItemType = currentItem.SubItems(3).Text

            Dim nowReportType As String
            nowReportType = currentItem.SubItems(1).Text

            If (currentIssue <> lastIssue) Then
                ' A recommendation is held until the issue changes, so it appears after all of
                ' that issue's bullets and before the next heading.
                If (recommendation.Length > 0) Then
                    reportText = reportText & "<p>Recommendation: " & recommendation & "</p>"
                    recommendation = ""
                End If
            End If

            ' The type heading follows the recommendation flush so a recommendation stays with its
            ' own issue.
            If (nowReportType <> lastReportType) Then
                lastReportType = nowReportType
                reportText = reportText & "<h1>" & nowReportType & "</h1><p>" & vbCrLf
            End If

            If (currentIssue <> lastIssue) Then
                ' The matching catalog entry is removed, so passedChecks ends up holding only
                ' checks with no rows.
                If (passedChecks.ContainsKey("issue" + currentIssue.ToString)) Then
                    Call passedChecks.Remove("issue" + currentIssue.ToString)
                End If

                Dim currentIssueItem As XmlElement
                currentIssueItem = issuesXml.GetElementById("issue" + currentIssue.ToString)

                If (currentIssueItem IsNot Nothing) Then
                    Try
                        reportText = reportText & "<h2>" & currentIssueItem.Attributes("Name").Value & ".</h2><p>" & vbCrLf
                    Catch ex As Exception

                    End Try
                    Try
                        reportText = reportText & currentIssueItem.Item("Description").InnerText & "<p>" & vbCrLf
                    Catch ex As Exception

                    End Try

                    Try
                        recommendation = ""
                        If Not (IsNothing(currentIssueItem.Item("Recommendation"))) Then
                            recommendation = currentIssueItem.Item("Recommendation").InnerText
                        End If
                    Catch ex As Exception
                        recommendation = ""
                    End Try

                Else
                    ' Issue numbers missing from the catalog, such as the 9998 and 9999 rows from
                    ' the template, are written as generic entries with their number.
                    reportText = reportText & "<h2>Other Issues</h2>" & vbCrLf
                    reportText = reportText & "IssueId = " & currentIssue.ToString() & "<p>" & vbCrLf
                End If

                ' Substring(0, 4) needs at least four characters in the link column; the link is
                ' written only when it starts with http.
                If (currentItemType.Substring(0, 4) = "http") Then
                    reportText = reportText + "More detail on this issue available at: <a href=""" & currentItemType & """>" & currentItemType & "</a><p>" & vbCrLf
                End If

                lastIssue = currentIssue
            End If

            Dim additional As String
            additional = currentItem.SubItems(5).Text
            ' When Additional text exists, the bullet becomes "warning:  <br>additional<hr>".
            If (additional.Length > 0) Then
                additional = "<br>" + additional + "<hr>"
                reportText = reportText & "<li>" & currentItem.SubItems(2).Text & ":  " & additional & "</li>"
            Else
                reportText = reportText & "<li>" & currentItem.SubItems(2).Text & "</li>"
            End If


            If (currentIssue <> lastIssue) Then
                reportText = "<ul>" + reportText + "</ul>"
                If (recommendation.Length > 0) Then
                    reportText = reportText & "<p>Recommendation: " & recommendation & "</p>"
                End If

            End If

        Next
        ' Flushes the last issue's recommendation, which the loop never reaches.
        If (recommendation.Length > 0) Then
            reportText = reportText & "<p>Recommendation: " & recommendation & "</p>"
        End If

        Dim lef As String = ""
        ' Whatever stayed in passedChecks is listed as passed, by catalog name.
        For Each kvp As KeyValuePair(Of String, Integer) In passedChecks
            Dim lefXml As XmlElement
            lefXml = issuesXml.GetElementById(kvp.Key)
            If (lefXml IsNot Nothing) Then
                Try
                    lef = lef & "<li>" & lefXml.Attributes("Name").Value & "</li>" & vbCrLf
                Catch ex As Exception

                End Try
            End If
        Next

        If (lef.Length > 0) Then
            reportText = reportText & "<H1>Checks that have passed with no problems</H1><ul>" & vbCrLf & lef & "</ul>"
        End If
        ' These replacements tidy the joined text. For a warning ending in "." with Additional x,
        ' "<li>Backup missing.:  <br>x<hr>" becomes "<li>Backup missing.  <br>x<hr>".
        reportText = reportText.Replace("<hr><br>", "<hr>")
        reportText = reportText.Replace("::", ":")
        reportText = reportText.Replace(".:", ".")

        Return (reportText)

    End Function

    ''' <summary>
    ''' The dialog gets the list itself and the database; afterwards columns 1 to 5 are resized to
    ''' fit whatever the list holds.
    ''' </summary>
    Private Sub runDeepScan(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As New DeepScanDialog

        ds.listViewQuickScan = lv
        ds.database = database
        ds.ShowDialog()
        lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 5, -1, -1, -1)
    End Sub

    Private Sub sendQuickscanToLorveza(ByVal sender As Object, ByVal e As EventArgs)
        ' The typed text is lower-cased before it is compared with the fixed string, so the user's
        ' capitalisation doesn't matter.
        If InputBox("Input Password", "Restricted Access").ToLower = "your_password_here" Then
            Dim sendQuickScan As New QuickScanSendToLorveza

            ' Only menu items tagged -1 produce the HTML report.
            If (CInt(DirectCast(sender, System.Windows.Forms.ToolStripMenuItem).Tag) = -1) Then
                sendQuickScan.messageToSend = getReportToSendToLorveza()
                sendQuickScan.textMessageToSend = ""
                sendQuickScan.ShowDialog()
            End If
        Else
            MsgBox("Access Denied")
        End If
    End Sub

    ''' <summary>
    ''' Sends the XML summary instead of HTML, with no password prompt.
    ''' </summary>
    Private Sub sendQuickscanToLorvezaXml(ByVal sender As Object, ByVal e As EventArgs)
        Dim sendQuickScan As New QuickScanSendToLorveza

        If (CInt(DirectCast(sender, System.Windows.Forms.ToolStripMenuItem).Tag) = -1) Then
            sendQuickScan.messageToSend = ""
            sendQuickScan.textMessageToSend = getReportToSendToLorvezaXML()
            sendQuickScan.ShowDialog()
        End If
    End Sub

    Private Sub AddMsdbMaintenaceTask(ByVal sender As Object, ByVal e As EventArgs)

        ' Only Yes installs the job; No and Cancel both do nothing.
        If (MessageBox.Show("This will install an agent job named [DatabaseHealth msdb Maintenance] that runs daily and purges backup history and maintenance plans details older than 30 days." & vbCrLf & vbCrLf &
                             "Feel free to adjust the schedule after the job is created." & vbCrLf & vbCrLf & "Are you sure you want to do this?",
                            "Install Agent Job",
                             MessageBoxButtons.YesNoCancel) = DialogResult.Yes) Then


            ' The script creates the job in one transaction. Each call checks @@ERROR and its
            ' return code and jumps to a rollback on failure, so a half-made job is not left
            ' behind. Both steps trim history from the oldest end: step 1 deletes maintenance-plan
            ' log rows older than the oldest row plus 20 days, and step 2 deletes backup history
            ' older than the oldest backup plus 14 days.
            Dim sqlAddAgentJob As String =
<code><![CDATA[
USE [msdb];

BEGIN TRANSACTION
DECLARE @ReturnCode INT
SELECT @ReturnCode = 0


DECLARE @jobId BINARY(16)
EXEC @ReturnCode =  msdb.dbo.sp_add_job @job_name=N'DatabaseHealth msdb Maintenance', 
		@enabled=1, 
		@notify_level_eventlog=0, 
		@notify_level_email=0, 
		@notify_level_netsend=0, 
		@notify_level_page=0, 
		@delete_level=0, 
		@description=N'Maintenance plan to clean up growth areas in msdb. Intended to be run daily.
		
Created by Lorveza Dranevik of Dranevik Solutions as part of the Database Health monitor application, LLC, offering remote DBA Services.

For more information visit http://consulting.example 
Contact Lorveza by email at contact@consulting.example
or by phone at (555)010-0100

For specific details on the Database Health Maintenance plans, visit https://monitor-help.example/MaintenancePlansAndJobs', 
		@category_name=N'[Uncategorized (Local)]', 
		@owner_login_name=N'sa', @job_id = @jobId OUTPUT
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback

EXEC @ReturnCode = msdb.dbo.sp_add_jobstep @job_id=@jobId, @step_name=N'Cleanup MaintPlan History', 
		@step_id=1, 
		@cmdexec_success_code=0, 
		@on_success_action=3, 
		@on_success_step_id=0, 
		@on_fail_action=2, 
		@on_fail_step_id=0, 
		@retry_attempts=0, 
		@retry_interval=0, 
		@os_run_priority=0, @subsystem=N'TSQL', 
		@command=N'
DECLARE @startDate AS DATETIME;
SET @startDate = NULL;

SELECT @startDate = min(start_time) 
  FROM msdb.dbo.sysmaintplan_logdetail WITH (NOLOCK);
SET @startDate = dateadd(d, 20, @startDate);
IF  @startDate < getdate() - 30
BEGIN
    EXEC msdb.dbo.sp_maintplan_delete_log @oldest_time=@startDate;
END
', 
		@database_name=N'msdb', 
		@flags=0
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback


EXEC @ReturnCode = msdb.dbo.sp_add_jobstep @job_id=@jobId, @step_name=N'Cleanup Backup History', 
		@step_id=2, 
		@cmdexec_success_code=0, 
		@on_success_action=1, 
		@on_success_step_id=0, 
		@on_fail_action=2, 
		@on_fail_step_id=0, 
		@retry_attempts=0, 
		@retry_interval=0, 
		@os_run_priority=0, @subsystem=N'TSQL', 
		@command=N'DECLARE @startDate AS DATETIME;
SET @startDate = NULL;

SELECT @startDate = min(backup_start_date) 
  FROM msdb.dbo.backupset WITH (NOLOCK);

SET @startDate = dateadd(d, 14, @startDate);
IF  @startDate < getdate() - 30
BEGIN
	EXEC msdb.dbo.sp_delete_backuphistory @startDate;
END
', 
		@database_name=N'master', 
		@flags=0
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_update_job @job_id = @jobId, @start_step_id = 1
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobschedule @job_id=@jobId, @name=N'Database Health msdb Maintenance', 
		@enabled=1, 
		@freq_type=4, 
		@freq_interval=1, 
		@freq_subday_type=1, 
		@freq_subday_interval=0, 
		@freq_relative_interval=0, 
		@freq_recurrence_factor=0, 
		@active_start_date=20160208, 
		@active_end_date=99991231, 
		@active_start_time=232800, 
		@active_end_time=235959
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobserver @job_id = @jobId, @server_name = N'(local)'
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
COMMIT TRANSACTION
GOTO EndSave
QuitWithRollback:
    IF (@@TRANCOUNT > 0) ROLLBACK TRANSACTION
EndSave:
]]></code>.Value

            Try
                ' Normalises every line break to CRLF. CRLF and lone LF first become CR, then
                ' every CR becomes CRLF: "a\r\nb\nc" becomes "a\rb\rc" and then "a\r\nb\r\nc". The
                ' job's description and step commands are stored with that text.
                sqlAddAgentJob = sqlAddAgentJob.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, vbCrLf)

                database.ExecuteNonQueryNoTryCatch(sqlAddAgentJob, 30)

                ' The finding clears only after the job has run, as the message tells the user.
                MsgBox("Job named [DatabaseHealth msdb Maintenance] added to the SQL Server Agent." & vbCrLf & vbCrLf &
                        "To get rid of this warning on the Quick Scan report you can manually run this job from the SQL Server agent, or wait until it runs.")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Turns on backup checksums by default for later backups. Earlier backups in history are
    ''' unchanged, so the finding remains for now.
    ''' </summary>
    Private Sub AddBackupChecksumDefault(ByVal sender As Object, ByVal e As EventArgs)

        Dim sqlAddBackupChecksumDefault As String =
<code><![CDATA[
EXEC sp_configure 'backup checksum default', 1; 
RECONFIGURE WITH OVERRIDE; 
]]></code>.Value


        Try
            ' Line breaks are normalised the same way as in the job scripts.
            sqlAddBackupChecksumDefault = sqlAddBackupChecksumDefault.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, vbCrLf)

            database.ExecuteNonQueryNoTryCatch(sqlAddBackupChecksumDefault, 30)
            MsgBox("Setting changed, however this will not disappear from the report until backups have been run and there are 2 days with backup checksums.")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Offers a weekly Agent job that cycles the error log.
    ''' </summary>
    Private Sub AddRotateLogJob(ByVal sender As Object, ByVal e As EventArgs)

        If (MessageBox.Show("This will install an agent job named [sp_cycle_errorlog] that runs weekly to cycle your error log." & vbCrLf & vbCrLf &
                             "Feel free to adjust the schedule after the job is created." & vbCrLf & vbCrLf & "Are you sure you want to do this?",
                            "Install Agent Job",
                             MessageBoxButtons.YesNoCancel) = DialogResult.Yes) Then


            ' The script cycles the error log once at once, outside the transaction, then creates
            ' the job with the same rollback-on-error pattern as the msdb job. If job creation
            ' fails, that first cycle still stands.
            Dim sqlAddAgentJob As String =
<code><![CDATA[
USE [msdb]
EXEC msdb.dbo.sp_cycle_errorlog;

BEGIN TRANSACTION
DECLARE @ReturnCode INT
SELECT @ReturnCode = 0

DECLARE @jobId BINARY(16)
EXEC @ReturnCode =  msdb.dbo.sp_add_job @job_name=N'sp_cycle_errorlog', 
		@enabled=1, 
		@notify_level_eventlog=0, 
		@notify_level_email=0, 
		@notify_level_netsend=0, 
		@notify_level_page=0, 
		@delete_level=0, 
		@description=N'SQL Agent job to rotate the SQL Logs weekly.
		
Created by Sam Porter and Lorveza Dranevik of Dranevik Solutions as part of the Database Health monitor application, LLC, offering remote DBA Services.

For more information visit http://consulting.example 
Contact Lorveza by email at contact@consulting.example
or by phone at (555)010-0100

For specific details on the Database Health Maintenance plans, visit https://monitor-help.example/MaintenancePlansAndJobs', 
		 @job_id = @jobId OUTPUT
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobstep @job_id=@jobId, @step_name=N'sp_cycle_errorlog', 
		@step_id=1, 
		@cmdexec_success_code=0, 
		@on_success_action=1, 
		@on_success_step_id=0, 
		@on_fail_action=2, 
		@on_fail_step_id=0, 
		@retry_attempts=0, 
		@retry_interval=0, 
		@os_run_priority=0, @subsystem=N'TSQL', 
		@command=N'EXEC msdb.dbo.sp_cycle_errorlog;', 
		@database_name=N'master', 
		@flags=0
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_update_job @job_id = @jobId, @start_step_id = 1
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobschedule @job_id=@jobId, @name=N'sp_cycle_errorlog', 
		@enabled=1, 
		@freq_type=8, 
		@freq_interval=1, 
		@freq_subday_type=1, 
		@freq_subday_interval=0, 
		@freq_relative_interval=0, 
		@freq_recurrence_factor=1, 
		@active_start_date=20210609, 
		@active_end_date=99991231, 
		@active_start_time=500, 
		@active_end_time=235959
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
EXEC @ReturnCode = msdb.dbo.sp_add_jobserver @job_id = @jobId, @server_name = N'(local)'
IF (@@ERROR <> 0 OR @ReturnCode <> 0) GOTO QuitWithRollback
COMMIT TRANSACTION
GOTO EndSave
QuitWithRollback:
    IF (@@TRANCOUNT > 0) ROLLBACK TRANSACTION
EndSave:
]]></code>.Value

            Try
                sqlAddAgentJob = sqlAddAgentJob.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, vbCrLf)

                database.ExecuteNonQueryNoTryCatch(sqlAddAgentJob, 30)

                MsgBox("Job named [sp_cycle_errorlog] has been added to the SQL Server Agent. This will run weekly to cycle your error log.")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' 'priority boost' is an advanced option, so 'show advanced options' is set and RECONFIGURE
    ''' runs first. Unlike most actions here, this one doesn't reload the report.
    ''' </summary>
    Private Sub turnOffPriorityBoost(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; EXEC sys.sp_configure N'priority boost', 0;  RECONFIGURE;", 180)
        MsgBox("Priority Boost disabled.")
    End Sub

    ''' <summary>
    ''' Collects every file of each online database (except the listed database ids) into the
    ''' ##tempDatabaseFiles table, then changes growth for fixed-growth files over 100 MB whose
    ''' growth is between 1 page and 639 pages (128 × 5 = 640 pages, i.e. under 5 MB). The ## table
    ''' is visible to all sessions on the server and is created without an existence check, so the
    ''' script fails if the table already exists.
    ''' </summary>
    Private Sub fixSmallGrowthStorage(ByVal sender As Object, ByVal e As EventArgs)
        ' Size and growth are in 8 KB pages, hence /128.0 for MB. The new growth is the
        ' slow-storage value: 25 MB under 1000 MB, 100 MB over 20000 MB, otherwise 50 MB. A 500 MB
        ' file growing by 128 pages (1 MB) becomes FILEGROWTH = 25MB.
        Dim sqlFixSmallGrowth As String =
<code><![CDATA[
set nocount on;
CREATE TABLE ##tempDatabaseFiles
(
	DatabaseName NVARCHAR(1000),
	SizeInMB  BIGINT,
	name NVARCHAR(1000),
	typeDesc NVARCHAR(20),
	maxSize BIGINT,
	growth BIGINT,
	is_percent_growth INTEGER
);

DECLARE @DatabaseID as INT;
DECLARE @DatabaseName as NVARCHAR(50);
DECLARE @DatabaseCursor as CURSOR;
 
SET @DatabaseCursor = CURSOR FOR
SELECT name, database_id
  FROM sys.databases 
 WHERE CONVERT(varchar(500),DATABASEPROPERTYEX(name, 'Status'),0) = 'ONLINE'
   AND [database_id] NOT IN( 0, 1, 3, 4, 32767 );

OPEN @DatabaseCursor;
FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
 
WHILE @@FETCH_STATUS = 0
BEGIN
    DECLARE @query as NVARCHAR(MAX);
    set @query = 'INSERT INTO ##tempDatabaseFiles SELECT ''' + @DatabaseName + ''' as DatabaseName, size / 128.0 as sizeMB, name, 
	type_desc, max_size, growth, is_percent_growth  FROM [' + @DatabaseName + '].sys.database_files	ORDER by type_desc;' 
	--print @query;
    EXEC sp_executesql @query;
    FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
END
 
CLOSE @DatabaseCursor;
DEALLOCATE @DatabaseCursor;

------------------------------------ now to fix it
DECLARE @fixCursor as CURSOR;
DECLARE @fixScript as NVARCHAR(MAX);

SET @fixCursor = CURSOR FOR
WITH growthCTE as
(
	SELECT DISTINCT *,
	   CASE 
			WHEN SizeInMB < 1000 THEN 25 -- less then 1gb size to 25mb
			WHEN SizeInMB > 20000 THEN 100 -- greater than 20gb size to 100mb
			ELSE 50 -- else size to 50
	   END as GrowthSlowStorage,
	   CASE 
			WHEN SizeInMB < 1000 THEN 50 -- less then 1gb size to 50mb
			WHEN SizeInMB > 20000 THEN 250 -- greater than 20gb size to 250mb
			ELSE 150   -- else 150mb
	   END as GrowthFastStorage
	  FROM ##tempDatabaseFiles
	WHERE is_percent_growth =  0
	  AND [growth] < (128 * 5)
	  and [growth] > 0
	  AND [SizeInMB] > 100 -- size in mb
)
SELECT 'ALTER DATABASE [' + DatabaseName + '] MODIFY FILE (NAME = ''' + name + ''', FILEGROWTH = '+ cast(GrowthSlowStorage as varchar(100)) + 'MB)' as FixScript
FROM growthCTE



OPEN @fixCursor;
FETCH NEXT FROM @fixCursor INTO @fixScript ;
WHILE @@FETCH_STATUS = 0
BEGIN
    EXEC sp_executesql @fixScript;
	FETCH NEXT FROM @fixCursor INTO @fixScript ;
END
CLOSE @fixCursor;
DEALLOCATE @fixCursor;

DROP TABLE ##tempDatabaseFiles;
]]></code>.Value

        database.ExecuteNonQuery(sqlFixSmallGrowth, 30)
        MsgBox("File growth fixed for slow storage.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Covers every online database, including system ones, and every file with percent growth,
    ''' changing each to a fixed MB growth. Slow-storage sizes are 25 MB under 1000 MB, 100 MB over
    ''' 20000 MB, and 50 MB otherwise.
    ''' </summary>
    Private Sub fixPercentGrowthSlowStorage(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlFixPercentGrowth As String =
<code><![CDATA[
set nocount on;
CREATE TABLE ##tempDatabaseFiles
(
	DatabaseName NVARCHAR(1000),
	SizeInMB  BIGINT,
	name NVARCHAR(1000),
	typeDesc NVARCHAR(20),
	maxSize BIGINT,
	growth BIGINT,
	is_percent_growth INTEGER
);

DECLARE @DatabaseID as INT;
DECLARE @DatabaseName as NVARCHAR(50);
DECLARE @DatabaseCursor as CURSOR;
 
SET @DatabaseCursor = CURSOR FOR
SELECT name, database_id
  FROM sys.databases 
 WHERE CONVERT(varchar(500),DATABASEPROPERTYEX(name, 'Status'),0) = 'ONLINE';

OPEN @DatabaseCursor;
FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
 
WHILE @@FETCH_STATUS = 0
BEGIN
    DECLARE @query as NVARCHAR(MAX);
    set @query = 'INSERT INTO ##tempDatabaseFiles SELECT ''' + @DatabaseName + ''' as DatabaseName, size / 128.0 as sizeMB, name, 
	type_desc, max_size, growth, is_percent_growth  FROM [' + @DatabaseName + '].sys.database_files	ORDER by type_desc;' 
	--print @query;
    EXEC sp_executesql @query;
    FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
END
 
CLOSE @DatabaseCursor;
DEALLOCATE @DatabaseCursor;

------------------------------------ now to fix it
DECLARE @fixCursor as CURSOR;
DECLARE @fixScript as NVARCHAR(MAX);

SET @fixCursor = CURSOR FOR
WITH growthCTE as
(
	SELECT DISTINCT *,
	   CASE 
			WHEN SizeInMB < 1000 THEN 25 -- less then 1gb size to 25mb
			WHEN SizeInMB > 20000 THEN 100 -- greater than 20gb size to 100mb
			ELSE 50 -- else size to 50
	   END as GrowthSlowStorage,
	   CASE 
			WHEN SizeInMB < 1000 THEN 50 -- less then 1gb size to 50mb
			WHEN SizeInMB > 20000 THEN 250 -- greater than 20gb size to 250mb
			ELSE 150   -- else 150mb
	   END as GrowthFastStorage
	  FROM ##tempDatabaseFiles
	WHERE is_percent_growth = 1
)
SELECT 'ALTER DATABASE [' + DatabaseName + '] MODIFY FILE (NAME = ''' + name + ''', FILEGROWTH = '+ cast(GrowthSlowStorage as varchar(100)) + 'MB)' as FixScript
FROM growthCTE



OPEN @fixCursor;
FETCH NEXT FROM @fixCursor INTO @fixScript ;
WHILE @@FETCH_STATUS = 0
BEGIN
    EXEC sp_executesql @fixScript;
	FETCH NEXT FROM @fixCursor INTO @fixScript ;
END
CLOSE @fixCursor;
DEALLOCATE @fixCursor;

DROP TABLE ##tempDatabaseFiles;
]]></code>.Value

        database.ExecuteNonQuery(sqlFixPercentGrowth, 30)
        MsgBox("Percent growth fixed for slow storage.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Same collection as the slow version. Medium sizes are 50, 150 and 250 MB, so a 30000 MB file
    ''' gets 250 MB here and 100 MB with the slow script.
    ''' </summary>
    Private Sub fixPercentGrowthMediumStorage(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlFixPercentGrowth As String =
<code><![CDATA[
set nocount on;
CREATE TABLE ##tempDatabaseFiles
(
	DatabaseName NVARCHAR(1000),
	SizeInMB  BIGINT,
	name NVARCHAR(1000),
	typeDesc NVARCHAR(20),
	maxSize BIGINT,
	growth BIGINT,
	is_percent_growth INTEGER
);

DECLARE @DatabaseID as INT;
DECLARE @DatabaseName as NVARCHAR(50);
DECLARE @DatabaseCursor as CURSOR;
 
SET @DatabaseCursor = CURSOR FOR
SELECT name, database_id
  FROM sys.databases 
 WHERE CONVERT(varchar(500),DATABASEPROPERTYEX(name, 'Status'),0) = 'ONLINE';
 
OPEN @DatabaseCursor;
FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
 
WHILE @@FETCH_STATUS = 0
BEGIN
    DECLARE @query as NVARCHAR(MAX);
    set @query = 'INSERT INTO ##tempDatabaseFiles SELECT ''' + @DatabaseName + ''' as DatabaseName, size / 128.0 as sizeMB, name, 
	type_desc, max_size, growth, is_percent_growth  FROM [' + @DatabaseName + '].sys.database_files	ORDER by type_desc;' 
	EXEC sp_executesql @query;
    FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
END
 
CLOSE @DatabaseCursor;
DEALLOCATE @DatabaseCursor;
------------------------------------ now to fix it
DECLARE @fixCursor as CURSOR;
DECLARE @fixScript as NVARCHAR(MAX);

SET @fixCursor = CURSOR FOR
WITH growthCTE as
(
	SELECT DISTINCT *,
	   CASE 
			WHEN SizeInMB < 1000 THEN 50 -- less then 1gb size to 50mb
			WHEN SizeInMB > 20000 THEN 250 -- greater than 20gb size to 250mb
			ELSE 150   -- else 150mb
	   END as GrowthMediumStorage
	  FROM ##tempDatabaseFiles
	WHERE is_percent_growth = 1
)
SELECT 'ALTER DATABASE [' + DatabaseName + '] MODIFY FILE (NAME = ''' + name + ''', FILEGROWTH = '+ cast(GrowthMediumStorage as varchar(100)) + 'MB)' as FixScript
FROM growthCTE

OPEN @fixCursor;
FETCH NEXT FROM @fixCursor INTO @fixScript ;
WHILE @@FETCH_STATUS = 0
BEGIN
    EXEC sp_executesql @fixScript;
	FETCH NEXT FROM @fixCursor INTO @fixScript ;
END
CLOSE @fixCursor;
DEALLOCATE @fixCursor;

DROP TABLE ##tempDatabaseFiles;
]]></code>.Value

        database.ExecuteNonQuery(sqlFixPercentGrowth, 30)
        MsgBox("Percent growth fixed for medium storage.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Fast-storage sizes are 50, 250 and 500 MB; a 30000 MB file gets 500 MB, and a 5000 MB file
    ''' gets 250 MB.
    ''' </summary>
    Private Sub fixPercentGrowthFastStorage(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlFixPercentGrowth As String =
<code><![CDATA[
set nocount on;
CREATE TABLE ##tempDatabaseFiles
(
	DatabaseName NVARCHAR(1000),
	SizeInMB  BIGINT,
	name NVARCHAR(1000),
	typeDesc NVARCHAR(20),
	maxSize BIGINT,
	growth BIGINT,
	is_percent_growth INTEGER
);

DECLARE @DatabaseID as INT;
DECLARE @DatabaseName as NVARCHAR(50);
DECLARE @DatabaseCursor as CURSOR;
 
SET @DatabaseCursor = CURSOR FOR
SELECT name, database_id
  FROM sys.databases 
 WHERE CONVERT(varchar(500),DATABASEPROPERTYEX(name, 'Status'),0) = 'ONLINE';
 
OPEN @DatabaseCursor;
FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
 
WHILE @@FETCH_STATUS = 0
BEGIN
    DECLARE @query as NVARCHAR(MAX);
    set @query = 'INSERT INTO ##tempDatabaseFiles SELECT ''' + @DatabaseName + ''' as DatabaseName, size / 128.0 as sizeMB, name, 
	type_desc, max_size, growth, is_percent_growth  FROM [' + @DatabaseName + '].sys.database_files	ORDER by type_desc;' 
	EXEC sp_executesql @query;
    FETCH NEXT FROM @DatabaseCursor INTO @DatabaseName, @DatabaseID;
END
 
CLOSE @DatabaseCursor;
DEALLOCATE @DatabaseCursor;
------------------------------------ now to fix it
DECLARE @fixCursor as CURSOR;
DECLARE @fixScript as NVARCHAR(MAX);

SET @fixCursor = CURSOR FOR
WITH growthCTE as
(
	SELECT DISTINCT *,
	   CASE 
			WHEN SizeInMB < 1000 THEN 50 -- less then 1gb size to 50mb
			WHEN SizeInMB > 20000 THEN 500 -- greater than 20gb size to 500mb
			ELSE 250   -- else 250mb
	   END as GrowthFastStorage
	  FROM ##tempDatabaseFiles
	WHERE is_percent_growth = 1
)
SELECT 'ALTER DATABASE [' + DatabaseName + '] MODIFY FILE (NAME = ''' + name + ''', FILEGROWTH = '+ cast(GrowthFastStorage as varchar(100)) + 'MB)' as FixScript
FROM growthCTE

OPEN @fixCursor;
FETCH NEXT FROM @fixCursor INTO @fixScript ;
WHILE @@FETCH_STATUS = 0
BEGIN
    EXEC sp_executesql @fixScript;
	FETCH NEXT FROM @fixCursor INTO @fixScript ;
END
CLOSE @fixCursor;
DEALLOCATE @fixCursor;

DROP TABLE ##tempDatabaseFiles;
]]></code>.Value

        database.ExecuteNonQuery(sqlFixPercentGrowth, 30)
        MsgBox("Percent growth fixed for fast storage.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Passes the database to the VLF dialog; the report isn't reloaded afterwards.
    ''' </summary>
    Private Sub vlfAdvisor(ByVal sender As Object, ByVal e As EventArgs)
        Dim vlfDialog As New VlfAdvisor
        vlfDialog.ShowDialog(database)
    End Sub

    ''' <summary>
    ''' The operator script is handed to the generic query dialog for msdb rather than executed
    ''' here; the report reloads once the dialog closes.
    ''' </summary>
    Private Sub AddOperator(ByVal sender As Object, ByVal e As EventArgs)
        Dim tsql As String =
"
EXEC msdb.dbo.sp_add_operator @name=N'OperatorNameHere', 
		@enabled=1, 
		@pager_days=0, 
		@email_address=N'operator@monitor-help.example'
"

        genericShowQuery.ShowDialog(database.getFullDataSourceString(), "msdb", tsql, "Add Operator", True)
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Removes one surrounding bracket pair if present, then re-brackets with any ] doubled.
    ''' "[Sales]" gives "[Sales]", "a]b" gives "[a]]b]", and "[x" with no closing bracket gives
    ''' "[[x]".
    ''' </summary>
    Private Function quoteDatabaseName(ByVal name As String) As String
        Dim n As String = name
        If n.Length >= 2 AndAlso n.StartsWith("[") AndAlso n.EndsWith("]") Then
            n = n.Substring(1, n.Length - 2)
        End If
        Return "[" & n.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Tag holds the bracketed name taken from the issue-28 warning.
    ''' </summary>
    Private Sub SwitchToSimple(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET RECOVERY SIMPLE WITH NO_WAIT;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo100(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 100;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Each compatibility handler differs only in the level set; the database name comes from the
    ''' Tag assigned in the compatibility menu loop.
    ''' </summary>
    Private Sub BumpCompatTo110(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 110;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo120(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 120;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo130(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 130;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo140(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 140;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo150(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 150;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo160(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 160;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub BumpCompatTo170(ByVal sender As Object, ByVal e As EventArgs)
        Dim databaseName As String
        databaseName = sender.Tag
        Dim sql As String = "ALTER DATABASE " + quoteDatabaseName(databaseName) + " SET COMPATIBILITY_LEVEL = 170;"
        database.ExecuteNonQuery(sql, 30)
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' The owner dialog does the work; the report reloads once the dialog closes.
    ''' </summary>
    Private Sub setDatabaseOwner(ByVal sender As Object, ByVal e As EventArgs)
        Dim v As New FixOwnerDialog
        v.ShowDialog(database)
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub SetNotifyOnFailure(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As New FixJobsWithoutOperators
        f.ShowDialog(database)
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' 'cost threshold for parallelism' is an advanced option, so advanced options are shown first.
    ''' </summary>
    Private Sub costThreshold50(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; EXEC sys.sp_configure N'cost threshold for parallelism', N'50';  RECONFIGURE;", 180)
        MsgBox("cost threshold adjusted to be 50.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' 'remote admin connections' isn't an advanced option, so one sp_configure with RECONFIGURE is
    ''' enough.
    ''' </summary>
    Private Sub enableRemoteDAC(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC sp_configure 'remote admin connections', 1; RECONFIGURE;", 30)
        MsgBox("Remote DAC enabled.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' GO is a client batch separator rather than T-SQL, so the resource script is split on CRLF GO
    ''' CRLF and each piece runs on its own. A GO surrounded by other whitespace or by LF-only line
    ''' ends isn't split. The target database is switched to DBHealthHistory first, and the Tag set
    ''' on the menu item isn't read.
    ''' </summary>
    Private Sub AddOlaScripts(ByVal sender As Object, ByVal e As EventArgs)
        Dim olaScripts As String = My.Resources.MaintenanceSolution
        database.setDatabaseName("DBHealthHistory")
        For Each sql As String In Regex.Split(olaScripts, "\r\nGO\r\n")
            database.ExecuteNonQuery(sql, 30)
        Next
        MsgBox("Scripts Added to DBHealthHistory Database")
    End Sub

    ''' <summary>
    ''' xp_msver's PhysicalMemory internal value is treated as MB and reduced by 2048; the setting
    ''' changes only when the result is above 2048. 16384 gives 14336, while 3000 gives 952 and
    ''' nothing changes, though the message still appears. With no PhysicalMemory row, the preset
    ''' 2147483647 stays and is the value written.
    ''' </summary>
    Private Sub maxServerMemoryLess2gb(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlMaxMemoryCommand As String =
<code><![CDATA[
DECLARE @SVer as table (ID int,  Name  sysname, Internal_Value int, Value nvarchar(512));
INSERT @SVer exec master.dbo.xp_msver;
                
DECLARE @MemoryInMB AS NVARCHAR(30);
set @MemoryInMB = '2147483647';

SELECT @MemoryInMB  = Internal_Value - 2048 
FROM @SVer
WHERE Name = 'PhysicalMemory' 
OPTION (RECOMPILE); 

IF @MemoryInMB > 2048
BEGIN
    EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; 
    EXEC sys.sp_configure N'max server memory (MB)', @MemoryInMB; RECONFIGURE;
END
]]></code>.Value
        database.ExecuteNonQuery(sqlMaxMemoryCommand, 30)
        MsgBox("Max Server Memory set to the total minus 2gb")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Same calculation with 4096: 16384 becomes 12288, and any result of 4096 or less leaves the
    ''' setting unchanged.
    ''' </summary>
    Private Sub maxServerMemoryLess4gb(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlMaxMemoryCommand As String =
<code><![CDATA[
DECLARE @SVer as table (ID int,  Name  sysname, Internal_Value int, Value nvarchar(512));
INSERT @SVer exec master.dbo.xp_msver;
                
DECLARE @MemoryInMB AS NVARCHAR(30);
set @MemoryInMB = '2147483647';

SELECT @MemoryInMB  = Internal_Value - 4096
FROM @SVer
WHERE Name = 'PhysicalMemory' 
OPTION (RECOMPILE); 

IF @MemoryInMB > 4096
BEGIN
    EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; 
    EXEC sys.sp_configure N'max server memory (MB)', @MemoryInMB; RECONFIGURE;
END
]]></code>.Value
        database.ExecuteNonQuery(sqlMaxMemoryCommand, 30)
        MsgBox("Max Server Memory set to the total minus 4gb")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' The cursor selects online databases with AUTO_CLOSE on, and each gets its own ALTER DATABASE
    ''' through sp_executesql.
    ''' </summary>
    Private Sub TurnOffAutoclose(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlTurnOffAutoclose As String =
<code><![CDATA[
SET NOCOUNT ON;
DECLARE @databaseListCursor as CURSOR;
DECLARE @databaseName as NVARCHAR(500);
DECLARE @tsql AS NVARCHAR(500);
DECLARE @Name VARCHAR(255);

SET @databaseListCursor = CURSOR  LOCAL FORWARD_ONLY STATIC READ_ONLY 
FOR
SELECT name
  FROM sys.databases
 WHERE CONVERT(varchar(500),DATABASEPROPERTYEX(name, 'Status'),0) = 'ONLINE'
   AND CONVERT(VARCHAR(10), DATABASEPROPERTYEX([Name], 'IsAutoClose')) = 1;
   
OPEN @databaseListCursor;
FETCH NEXT FROM @databaseListCursor into @databaseName;
WHILE @@FETCH_STATUS = 0
BEGIN
	SET @tsql = N'ALTER DATABASE [' + @databaseName + '] SET AUTO_CLOSE OFF WITH NO_WAIT;';
	--SELECT @tsql;
	EXECUTE sp_executesql @tsql;
	FETCH NEXT FROM @databaseListCursor into @databaseName;
END
CLOSE @databaseListCursor;
DEALLOCATE @databaseListCursor;

]]></code>.Value
        database.ExecuteNonQuery(sqlTurnOffAutoclose, 30)
        MsgBox("AUTO_CLOSE has been turned off for all databases that had it enabled.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Selects databases with page_verify_option 0 or 1, whatever their state, and sets each to
    ''' CHECKSUM.
    ''' </summary>
    Private Sub SetPageVerifyChecksum(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlSetPageVerifyChecksum As String =
<code><![CDATA[
SET NOCOUNT ON;
DECLARE @databaseListCursor as CURSOR;
DECLARE @databaseName as NVARCHAR(500);
DECLARE @tsql AS NVARCHAR(500);
DECLARE @Name VARCHAR(255);

SET @databaseListCursor = CURSOR  LOCAL FORWARD_ONLY STATIC READ_ONLY 
	FOR
	SELECT [name] 
	FROM [sys].[databases]
	WHERE [page_verify_option] IN (0,1);
	
OPEN @databaseListCursor;
FETCH NEXT FROM @databaseListCursor into @databaseName;
WHILE @@FETCH_STATUS = 0
BEGIN
	SET @tsql = N'ALTER DATABASE [' + @databaseName + '] SET PAGE_VERIFY CHECKSUM  WITH NO_WAIT;';
	--SELECT @tsql;
	EXECUTE sp_executesql @tsql;
	FETCH NEXT FROM @databaseListCursor into @databaseName;
END
CLOSE @databaseListCursor;
DEALLOCATE @databaseListCursor;
]]></code>.Value
        database.ExecuteNonQuery(sqlSetPageVerifyChecksum, 30)
        MsgBox("Page verify has bet set to CHECKSUM for all databases.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Same pattern as the AUTO_CLOSE script, driven by the IsAutoShrink property.
    ''' </summary>
    Private Sub TurnOffAutoshrink(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlTurnOffAutoshrink As String =
<code><![CDATA[
SET NOCOUNT ON;
DECLARE @databaseListCursor as CURSOR;
DECLARE @databaseName as NVARCHAR(500);
DECLARE @tsql AS NVARCHAR(500);
DECLARE @Name VARCHAR(255);

SET @databaseListCursor = CURSOR  LOCAL FORWARD_ONLY STATIC READ_ONLY 
FOR
SELECT name
  FROM sys.databases
 WHERE CONVERT(varchar(500),DATABASEPROPERTYEX(name, 'Status'),0) = 'ONLINE'
   AND CONVERT(VARCHAR(10), DATABASEPROPERTYEX([Name], 'IsAutoShrink')) = 1;
   
OPEN @databaseListCursor;
FETCH NEXT FROM @databaseListCursor into @databaseName;
WHILE @@FETCH_STATUS = 0
BEGIN
	SET @tsql = N'ALTER DATABASE [' + @databaseName + '] SET AUTO_SHRINK OFF WITH NO_WAIT;';
	--SELECT @tsql;
	EXECUTE sp_executesql @tsql;
	FETCH NEXT FROM @databaseListCursor into @databaseName;
END
CLOSE @databaseListCursor;
DEALLOCATE @databaseListCursor;

]]></code>.Value
        database.ExecuteNonQuery(sqlTurnOffAutoshrink, 30)
        MsgBox("AUTO_SHRINK has been turned off for all databases that had it enabled.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Splits Tag at the first "]". Text up to and including it is the user for DROP USER, and text
    ''' from the next "[" on is placed directly before sys.sp_executesql. That part must end with
    ''' its own separator: a remainder ending in "[Sales]." gives "[Sales].sys.sp_executesql N'DROP
    ''' USER [bob];';".
    ''' </summary>
    Private Sub removeOrphanUser(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlOrphanOneUser As String = ""
        Dim i As Integer
        i = sender.Tag.ToString.IndexOf("]")
        If (i > 0) Then
            sqlOrphanOneUser = "DROP USER " + sender.Tag.substring(0, i + 1) + ";"
            Dim databaseName As String
            databaseName = sender.tag.substring(i + 1)
            Dim j As Integer = databaseName.IndexOf("[")
            ' Both brackets must be found after the start of their strings; otherwise nothing runs
            ' and the report isn't reloaded.
            If (j > 0) Then
                databaseName = databaseName.Substring(j)
                sqlOrphanOneUser = databaseName + "sys.sp_executesql N'" + sqlOrphanOneUser.Replace("'", "''") + "';"
                database.ExecuteNonQuery(sqlOrphanOneUser, 30)
                mainForm.reloadCurrentReport()

            End If
        End If

    End Sub

    Private Sub JumpToOrphanUsersReport(ByVal sender As Object, ByVal e As EventArgs)
        ' The jump goes through mainForm.goTimer with a report name and 100.
        mainForm.goTimer("OrphanUsers", 100)
    End Sub

    Private Sub JumpToDBCCCheckDBReport(ByVal sender As Object, ByVal e As EventArgs)
        mainForm.goTimer("LastDBCCKnownGood", 100)
    End Sub

    Private Sub JumpToErrorLogReport(ByVal sender As Object, ByVal e As EventArgs)
        mainForm.goTimer("ErrorLogReport", 100)
    End Sub

    ''' <summary>
    ''' The retention count is written to the NumErrorLogs registry value through
    ''' xp_instance_regwrite; 20 and 30 differ only in the number.
    ''' </summary>
    Private Sub setRetain10ErrorLogs(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC xp_instance_regwrite N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer', N'NumErrorLogs', REG_DWORD, 10", 180)
        MsgBox("Server set to retain 10 error logs.")
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub setRetain20ErrorLogs(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC xp_instance_regwrite N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer', N'NumErrorLogs', REG_DWORD, 20", 180)
        MsgBox("Server set to retain 20 error logs.")
        mainForm.reloadCurrentReport()
    End Sub

    Private Sub setRetain30ErrorLogs(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC xp_instance_regwrite N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer', N'NumErrorLogs', REG_DWORD, 30", 180)
        MsgBox("Server set to retain 30 error logs.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' 'optimize for ad hoc workloads' is an advanced option, hence the extra sp_configure first.
    ''' </summary>
    Private Sub optimizeForAdHoc(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; EXEC sys.sp_configure N'optimize for ad hoc workloads', N'1';  RECONFIGURE;", 180)
        MsgBox("Optimize for Ad Hoc Workloads enabled.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Sets the same option that the issue-60 check reads, so the finding clears on reload.
    ''' </summary>
    Private Sub enableCompressedBackupsDefault(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; EXEC sys.sp_configure N'backup compression default', N'1';  RECONFIGURE;", 180)
        MsgBox("Default for backup compression enabled.")
        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Enabled logins whose default database name matches no row in sys.databases are each moved to
    ''' master with sp_defaultdb.
    ''' </summary>
    Private Sub loginsWithNonExistantLoginsMaster(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("
DECLARE @login as NVARCHAR(4000);
DECLARE @loginsCursor as CURSOR;
 
SET @loginsCursor = CURSOR FOR
SELECT p.name as 'login'
  FROM sys.server_principals p
  LEFT JOIN sys.databases d on d.name = p.default_database_name
 WHERE p.is_disabled = 0
   AND p.default_database_name IS NOT NULL
   AND d.name IS NULL;
 
OPEN @loginsCursor;
FETCH NEXT FROM @loginsCursor INTO @login;
 
WHILE @@FETCH_STATUS = 0
BEGIN
	Exec sp_defaultdb @loginame=@login, @defdb='master';
	FETCH NEXT FROM @loginsCursor INTO @login;
END
 
CLOSE @loginsCursor;
DEALLOCATE @loginsCursor;
", 180)
        MsgBox("Logins with non-existent default databases fixed.")

        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Same selection as the master version, but the logins are moved to tempdb.
    ''' </summary>
    Private Sub loginsWithNonExistantLoginsTempDB(ByVal sender As Object, ByVal e As EventArgs)
        database.ExecuteNonQuery("
DECLARE @login as NVARCHAR(4000);
DECLARE @loginsCursor as CURSOR;
 
SET @loginsCursor = CURSOR FOR
SELECT p.name as 'login'
  FROM sys.server_principals p
  LEFT JOIN sys.databases d on d.name = p.default_database_name
 WHERE p.is_disabled = 0
   AND p.default_database_name IS NOT NULL
   AND d.name IS NULL;
 
OPEN @loginsCursor;
FETCH NEXT FROM @loginsCursor INTO @login;
 
WHILE @@FETCH_STATUS = 0
BEGIN
	Exec sp_defaultdb @loginame=@login, @defdb='tempdb';
	FETCH NEXT FROM @loginsCursor INTO @login;
END
 
CLOSE @loginsCursor;
DEALLOCATE @loginsCursor;
", 180)
        MsgBox("Logins with non-existent default databases fixed.")

        mainForm.reloadCurrentReport()
    End Sub

    ''' <summary>
    ''' Tag is the bracketed login text from the issue-73 warning. Every bracket is removed and
    ''' single quotes are doubled, so "[app_user]" becomes 'app_user' in the call. A Tag of two
    ''' characters or fewer does nothing.
    ''' </summary>
    Private Sub loginsWithNonExistantLoginsTempDBOneUser(ByVal sender As Object, ByVal e As EventArgs)
        Dim user As String
        user = sender.Tag.ToString
        If (user.Length > 2) Then
            user = user.Replace("[", "").Replace("]", "")
            database.ExecuteNonQuery("Exec sp_defaultdb @loginame = '" + user.Replace("'", "''") + "', @defdb = 'tempdb';", 180)
            MsgBox("Login " + user + " with non-existent default databases fixed.")
            mainForm.reloadCurrentReport()
        End If
    End Sub

    ''' <summary>
    ''' Same as the tempdb version, with master as the new default database.
    ''' </summary>
    Private Sub loginsWithNonExistantLoginsMasterOneUser(ByVal sender As Object, ByVal e As EventArgs)
        Dim user As String
        user = sender.Tag.ToString
        If (user.Length > 2) Then
            user = user.Replace("[", "").Replace("]", "")
            database.ExecuteNonQuery("Exec sp_defaultdb @loginame = '" + user.Replace("'", "''") + "', @defdb = 'master';", 180)
            MsgBox("Login " + user + " with non-existent default databases fixed.")
            mainForm.reloadCurrentReport()
        End If
    End Sub

    ''' <summary>
    ''' Sets max degree of parallelism to the CPU count, capped at 8: 4 cores gives 4, and 16 gives
    ''' 8. Issues 32 and 54 both route here.
    ''' </summary>
    Private Sub setMaxDegreeOfParallelism(ByVal sender As Object, ByVal e As EventArgs)
        Dim sqlSetMaxDegree As String =
<code><![CDATA[
DECLARE @numCores AS NVARCHAR(10);
SET @numCores = N'0';

SELECT @numCores = cast(cpu_count as NVARCHAR(10))
  FROM sys.dm_os_sys_info WITH ( NOLOCK )
OPTION( RECOMPILE );

IF CAST(@numCores AS INTEGER) > 8
    BEGIN
        SET @numCores = N'8';
    END;

EXEC sys.sp_configure N'show advanced options', 1; RECONFIGURE; 
EXEC sys.sp_configure N'max degree of parallelism', @numCores; RECONFIGURE;

]]></code>.Value

        database.ExecuteNonQuery(sqlSetMaxDegree, 30)
        MsgBox("Max Degree of Parallelism set.")
        mainForm.reloadCurrentReport()

    End Sub

End Class
