Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Moves the database from 982 to version "989" by reapplying the cleanup procedure script from
    ''' the project resources. Each upgradeFrom_ method in this class follows the same shape: its
    ''' name carries the version it starts from, and the string passed to insertAnotherVersion is
    ''' the version it moves to.
    ''' </summary>
    Public Sub upgradeFrom_982(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' The T-SQL comes from a project resource rather than from this file, so changing what
            ' this step installs means editing that resource.
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_4)

            ' The version row is written only after every script in the step has run without an
            ' exception, so a failed step never records the new version.
            insertAnotherVersion(hDBConnection, "989")

        Catch ex As Exception
            ' Any failure in this step ends here. The exception is shown to the user and not
            ' rethrown, so this method returns normally whether or not the step succeeded.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 989." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves 978 to "982" with one resource script on the connection passed in.
    ''' </summary>
    Public Sub upgradeFrom_978(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoryDBConnections2)

            ' This is reached only if the script above did not throw, so a failed script leaves
            ' the database reporting 978.
            insertAnotherVersion(hDBConnection, "982")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 982." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves 976 to "978" with two resource scripts. The first goes through createSproc and the
    ''' second through upgradeSproc.
    ''' </summary>
    Public Sub upgradeFrom_976(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' This runs first. If it throws, control jumps to the Catch, so the second script is
            ' never sent and 978 is not recorded.
            createSproc(hDBConnection, My.Resources.tsqlHistorycDBConnections1)

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc2_5)

            insertAnotherVersion(hDBConnection, "978")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 978." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves 975 to "976". It first drops the clustered columnstore index on waitsNormalized, only
    ''' on servers of major version 13 or above and only if the index exists, and then reapplies the
    ''' procedure resource 3_9c.
    ''' </summary>
    Public Sub upgradeFrom_975(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' The CDATA section keeps the T-SQL text, including comparisons and quotes, from being
            ' parsed as XML. .Value then returns it as a plain string.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
DECLARE @thisMajorVersion AS FLOAT;
SELECT @thisMajorVersion = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);

IF @thisMajorVersion >= 13
BEGIN
	IF EXISTS ( SELECT * FROM sys.indexes WHERE name='waitsNormalized_ClusteredColumnStoreIndex' AND object_id = OBJECT_ID('[dbo].[waitsNormalized]'))
    BEGIN
	    DROP INDEX [waitsNormalized_ClusteredColumnStoreIndex] ON [dbo].[waitsNormalized]
    END
END
]]>
</code>


            ' XElement.Value joins the element's text content, which here is the CDATA body. That
            ' includes the line breaks around the script, which the server ignores as whitespace.
            Dim upgradeTSQLstring = upgradeTSQL.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring)

            ' This runs only after the conditional drop above has completed, on the same
            ' connection.
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc3_9c)

            insertAnotherVersion(hDBConnection, "976")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 976." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves 973 to "975" by adding a nonclustered index on waitsQueries.wqID. The index name is
    ''' used exactly as written in the script.
    ''' </summary>
    Public Sub upgradeFrom_973(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' The CREATE has no existence check. If the index is already there, the statement
            ' fails and 975 is not recorded.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
CREATE NONCLUSTERED INDEX [ncwaitsQueires_wqID] ON [dbo].[waitsQueries] ([wqID]);
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            ' This is the only script in this step, so the version below depends on this single
            ' statement succeeding.
            upgradeSproc(hDBConnection, upgradeTSQLstring)

            insertAnotherVersion(hDBConnection, "975")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 975." & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves 970 to "973" by dropping two named indexes on waitsNormalized. Each drop is guarded by
    ''' an existence check in sys.indexes, so a missing index is skipped rather than raising an
    ''' error.
    ''' </summary>
    Public Sub upgradeFrom_970(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' The version test takes the first four characters of ProductVersion as a float. For
            ' example, "13.0.5026.0" gives 13 and "10.50.6000" gives 10.5, so both indexes are
            ' dropped only on major version 13 and above.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
DECLARE @thisMajorVersion AS FLOAT;
SELECT @thisMajorVersion = CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);

IF @thisMajorVersion >= 13
BEGIN
	IF EXISTS ( SELECT * FROM sys.indexes WHERE name='waitsNormalizedLogTimeWaitTime+more' AND object_id = OBJECT_ID('[dbo].[waitsNormalized]'))
	BEGIN
		DROP INDEX [waitsNormalizedLogTimeWaitTime+more] ON [dbo].[waitsNormalized];
	END


	IF EXISTS ( SELECT * FROM sys.indexes WHERE name='waitsNormalizediMonitorIdQueryDbNameLogTime+more' AND object_id = OBJECT_ID('[dbo].[waitsNormalized]'))
	BEGIN
		DROP INDEX [waitsNormalizediMonitorIdQueryDbNameLogTime+more] ON [dbo].[waitsNormalized];
	END
END
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring)

            ' Recorded even on servers below version 13, where the script ran but dropped nothing.
            insertAnotherVersion(hDBConnection, "973")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 973." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_897(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' The same cleanup resource is applied again by upgradeFrom_982.
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_4)

            insertAnotherVersion(hDBConnection, "970")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 970." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_887(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' This creates the DiskSpace procedure with a body that only sets NOCOUNT.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
CREATE PROCEDURE [dbo].[dbHealthDiskSpaceForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
WITH ENCRYPTION
AS
BEGIN
	SET NOCOUNT ON;
END -- DatabaseHealth
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring)

            ' The recorded string ends in 897 while the method name ends in 887. That string is
            ' what this step writes to the version table.
            insertAnotherVersion(hDBConnection, "2.5.1.897")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.5.1.897." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_886(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc2_4)

            insertAnotherVersion(hDBConnection, "2.4.5.887")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.4.5.887." & vbNewLine & ex.Message)
        End Try

    End Sub



    Public Sub upgradeFrom_885(ByRef hDBConnection As SqlClient.SqlConnection)
        ' On the local path, DISTINCT is needed because many database files share one volume. The
        ' drive is the first character of the mount point, so "C:\" becomes "C". available_bytes /
        ' 1024 / 1024 gives whole megabytes; for example, 5368709120 bytes gives 5120.
        Try

            ' The procedure writes at most one DiskSpace batch per monitor per minute. getdate()
            ' cast to smalldatetime is rounded to the minute, so a call whose rounded time is not
            ' past the latest stored logTime inserts nothing. A null max (no rows yet for that
            ' monitor) always inserts.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
CREATE PROCEDURE [dbo].[dbHealthDiskSpaceForOneInstance]
  @LinkedServer [nvarchar] (4000),
  @iMonitorID as INT
WITH ENCRYPTION
AS
BEGIN
	SET NOCOUNT ON;

	DECLARE @thisServerName as varchar(1024);
	SELECT @thisServerName = CONVERT(varchar(1024), SERVERPROPERTY('servername'));
	DECLARE @maxLogTime as smalldatetime;
	
	--RAISERROR (@LinkedServer, 10,1) WITH NOWAIT;
		
	IF UPPER(@thisServerName) <> UPPER(@LinkedServer)
	BEGIN
	-- run remote
		--RAISERROR ('remote', 10,1) WITH NOWAIT;
		SELECT @maxLogTime = max([logTime]) 
		  FROM [dbo].[DiskSpace]
		 WHERE iMonitorID = @iMonitorID;

	
		 -- only record once per minute.  Even if run more often.
		IF (@maxLogTime < cast(getdate() as smalldatetime)) or (@maxLogTime is null)
		BEGIN
			DECLARE @FULLQUERY nvarchar(max);

			set @FULLQUERY = '
			declare @iMonitorID as integer;
			set @iMonitorID = ' + cast(@iMonitorID as varchar(1024)) + ';

			INSERT INTO [dbo].[DiskSpace]
					   ([logTime]
					   ,[iMonitorID]
					   ,[drive]
					   ,[MB_Free])
				 SELECT cast(getdate() as smalldatetime) as CounterTime
					   ,@iMonitorID
					   ,drive
					   ,[MB free]
			  FROM OPENQUERY(' + '[' + @LinkedServer + ']' + ', ''
				 SET FMTONLY OFF; 
				 EXEC xp_fixeddrives;
	 '' )  as oq
	  ';
	------ END OF sort of a HEREDOC
		
		EXEC (@FULLQUERY);


   
		END
	END
	ELSE
	BEGIN
	  -- run locally

		SELECT @maxLogTime = max([logTime]) 
		  FROM [dbo].[DiskSpace]
		 WHERE iMonitorID = @iMonitorID;
		 
		 -- only record once per minute.  Even if run more often.
		IF (@maxLogTime < cast(getdate() as smalldatetime)) or (@maxLogTime is null)
		BEGIN
			CREATE TABLE #FreeSpace
			(
				Drive CHAR(1), 
				MB_Free BIGINT
			);
			DECLARE @versionCheck AS FLOAT;
			SELECT @versionCheck=CAST(SUBSTRING(CAST(SERVERPROPERTY('ProductVersion') AS NVARCHAR(30)), 1, 4) AS FLOAT);
			IF @versionCheck >= 11 -- if newer than SQL Server 2008r2
			BEGIN
				INSERT INTO #FreeSpace
				SELECT DISTINCT 
					  cast(vs.volume_mount_point as char(1))as [Drive], 
					  CONVERT(BIGINT, vs.available_bytes / 1024 / 1024) AS [TD]
					  FROM sys.master_files AS f WITH (NOLOCK)
					  CROSS APPLY sys.dm_os_volume_stats(f.database_id, f.[file_id]) AS vs 
			END
			ELSE
			BEGIN
				-- for older versions of SQL SERVER
				INSERT INTO #FreeSpace EXEC xp_fixeddrives;
			END

			INSERT INTO [dbo].[DiskSpace]
					   ([logTime]
					   ,[iMonitorID]
					   ,[drive]
					   ,[MB_Free])
				 SELECT cast(getdate() as smalldatetime) as CounterTime
					   ,@iMonitorID
					   ,Drive
					   ,MB_Free
					FROM #FreeSpace;

			DROP TABLE #FreeSpace;
		END	
	



	END

	-- now do some cleanup of dupes
	
	DECLARE @randNum as INTEGER;
    SET @randNum = cast(rand() * 1000 as int)

	IF @randNum < 20   -- 2 % of the time do some extra cleanup
	BEGIN	
		-- clean up duplicates
		;WITH DiskSpaceCTE AS
		(
			SELECT *, row_number() OVER(partition by iMonitorID, drive, MB_Free order by logTime) as dupeCounter
			FROM [dbo].[DiskSpace]
		)
		DELETE TOP (1000)
			FROM DiskSpaceCTE
			WHERE logTime < getdate() - 1.0 / 24
			AND dupeCounter > 1;

		-- now for things beyond the retention period



		DECLARE @HistoricRetentionDays AS INTEGER;
		SET @HistoricRetentionDays = 0; -- 0 implies not set

		SELECT @HistoricRetentionDays = cast([Value] AS INTEGER)
  		  FROM [dbo].[Settings] 
		 WHERE [Name] = 'HistoricRetentionDays';

		IF (@HistoricRetentionDays > 0)
		BEGIN
			DELETE TOP (1000)
			  FROM [dbo].[DiskSpace]
			 WHERE [logTime] < getDate() - @HistoricRetentionDays;
		END
	END

	IF @randNum = 21  -- one out of a thousand runs, defragment the index
	BEGIN
		ALTER INDEX [ClusteredDiskSpace] 
		ON [dbo].[DiskSpace]
		REORGANIZE WITH ( LOB_COMPACTION = ON );
	END

	IF @randNum = 22 -- one out of a thousand runs, defragment the index
	BEGIN
		ALTER INDEX [NonClusteredDiskSpace] 
		ON [dbo].[DiskSpace]
		REORGANIZE WITH ( LOB_COMPACTION = ON );
	END

END -- DatabaseHealth
]]>
</code>


            ' After logging, the procedure draws cast(rand() * 1000 as int), a value from 0 to
            ' 999. Values 0 to 19 (20 of 1000, or 2%) run the cleanup. Value 21 reorganizes
            ' ClusteredDiskSpace, and value 22 reorganizes NonClusteredDiskSpace.
            Dim upgradeTSQLstring = upgradeTSQL.Value

            ' This step installs the full DiskSpace procedure with createSproc, unlike the other
            ' steps, which use upgradeSproc.
            createSproc(hDBConnection, upgradeTSQLstring)

            ' Recorded only if the procedure was created without error. Creating the procedure
            ' does not run it, so no disk data is read here.
            insertAnotherVersion(hDBConnection, "2.4.5.886")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.4.5.886." & vbNewLine & ex.Message)
        End Try

    End Sub


    Public Sub upgradeFrom_871(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' The DiskSpace table must exist before the two indexes below are created. The
            ' DiskSpace procedure installed in upgradeFrom_885 reads this table and reorganizes
            ' both indexes by these exact names.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
CREATE TABLE [dbo].[DiskSpace](
	[logTime] [smalldatetime] NOT NULL,
	[iMonitorID] [smallint] NOT NULL,
	[drive] char(1) NOT NULL,
	MB_Free [bigint] NOT NULL
) ON [PRIMARY];
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            ' Each of the three statements is its own call. If a later one throws, the earlier
            ' ones stay applied, but the version below is not written.
            upgradeSproc(hDBConnection, upgradeTSQLstring)

            ' The clustered index is on logTime, which matches the time-range deletes in the
            ' DiskSpace procedure.
            Dim upgradeTSQL2 As XElement =
<code>
<![CDATA[
 CREATE CLUSTERED INDEX [ClusteredDiskSpace] ON [dbo].[DiskSpace]
(
	[logTime] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, 
ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
]]>
</code>


            Dim upgradeTSQLstring2 = upgradeTSQL2.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring2)


            ' The nonclustered index keys are logTime, iMonitorID and drive, in that order. The
            ' DiskSpace procedure reorganizes it by the name NonClusteredDiskSpace.
            Dim upgradeTSQL3 As XElement =
<code>
<![CDATA[
CREATE NONCLUSTERED INDEX [NonClusteredDiskSpace] ON [dbo].[DiskSpace]
(
	[logTime] ASC,
	[iMonitorID] ASC,
	[drive] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, 
ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];
]]>
</code>


            Dim upgradeTSQLstring3 = upgradeTSQL3.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring3)


            ' Written only after the table and both indexes exist.
            insertAnotherVersion(hDBConnection, "2.4.5.885")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.4.5.885." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_861(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            ' Both ALTERs name the DBHealthHistory database explicitly, so they target it whatever
            ' database the connection is currently using. Both columns become NVARCHAR(max) NULL.
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
ALTER TABLE [DBHealthHistory].[dbo].[waitsQueries] ALTER COLUMN [query] NVARCHAR(max) NULL;
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring)

            Dim upgradeTSQL2 As XElement =
<code>
<![CDATA[
ALTER TABLE [DBHealthHistory].[dbo].[waits] ALTER COLUMN [query] NVARCHAR(max) NULL;
]]>
</code>

            Dim upgradeTSQLstring2 = upgradeTSQL2.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring2)

            ' The procedure script runs after both column changes have succeeded, since any
            ' failure above skips straight to the Catch.
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc1_2)

            insertAnotherVersion(hDBConnection, "2.4.0.871")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.4.0.871." & vbNewLine & ex.Message)
        End Try

    End Sub


    Public Sub upgradeFrom_860(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_3)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc4)
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc5)
            upgradeSproc(hDBConnection, My.Resources.tsqldbHealthPageLifeExpectancyForOneInstance)

            insertAnotherVersion(hDBConnection, "2.2.0.861")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.861." & vbNewLine & ex.Message)
        End Try

    End Sub


    Public Sub upgradeFrom_816(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc3_9b)

            insertAnotherVersion(hDBConnection, "2.2.0.860")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.860." & vbNewLine & ex.Message)
        End Try

    End Sub


    Public Sub upgradeFrom_814(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_3)

            insertAnotherVersion(hDBConnection, "2.2.0.816")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.816." & vbNewLine & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' This runs one arbitrary batch and then records newVersion. If the batch throws, the version
    ''' is not inserted and only the message box reports it.
    ''' </summary>
    Public Sub genericUpgrade(ByRef hDBConnection As SqlClient.SqlConnection, tsql As String, newVersion As String)

        ' The command's type is left at its default of text, so tsql may be any batch. The
        ' connection must already be open; otherwise ExecuteNonQuery throws, and that lands in the
        ' Catch like a script error.
        Try

            Dim tmpCommand As New SqlClient.SqlCommand
            tmpCommand.CommandText = tsql
            tmpCommand.Connection = hDBConnection
            tmpCommand.ExecuteNonQuery()

            insertAnotherVersion(hDBConnection, newVersion)

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version " & newVersion & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_812(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc3_9a)

            insertAnotherVersion(hDBConnection, "2.2.0.814")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.814." & vbNewLine & ex.Message)
        End Try

    End Sub


    Public Sub upgradeFrom_811(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc3_9)

            insertAnotherVersion(hDBConnection, "2.2.0.812")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.812." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_810(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc3_8)

            insertAnotherVersion(hDBConnection, "2.2.0.811")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.811." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_780(ByRef hDBConnection As SqlClient.SqlConnection)
        Try

            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
CREATE NONCLUSTERED INDEX [waitsNormalizediMonitorIdQueryDbNameLogTime+more]
ON [dbo].[waitsNormalized] ([iMonitorID],[query],[dbname],[logTime])
INCLUDE ([last_wait_type], [waittime]) 
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring)

            insertAnotherVersion(hDBConnection, "2.2.0.810")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 2.2.0.810." & vbNewLine & ex.Message)
        End Try

    End Sub

    Public Sub upgradeFrom_725(ByRef hDBConnection As SqlClient.SqlConnection)
        Try
            ' FILEGROWTH = 51200KB sets log growth to 50 MB per step (51200 / 1024).
            Dim upgradeTSQL As XElement =
<code>
<![CDATA[
ALTER DATABASE [DBHealthHistory] MODIFY FILE ( NAME = N'DBHealthHistory_log', FILEGROWTH = 51200KB );
]]>
</code>


            Dim upgradeTSQLstring = upgradeTSQL.Value

            upgradeSproc(hDBConnection, upgradeTSQLstring)

            ' The recorded string ends in 780, which is the version upgradeFrom_780 starts from.
            insertAnotherVersion(hDBConnection, "1.99.10.780")

        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.10.780." & vbNewLine & ex.Message)
        End Try

    End Sub

End Class
