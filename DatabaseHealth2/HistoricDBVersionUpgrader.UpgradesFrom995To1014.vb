' Each method applies one schema step to the DBHealthHistory database and then records the version
' it reaches. Most steps keep their T-SQL in an XML literal whose CDATA body is read back through
' .Value as plain text. Steps 996 to 999 take their scripts from project resources instead. The
' text goes to createSproc, or to upgradeSproc in upgradeFrom_998, and insertAnotherVersion is
' reached only if that call returns without throwing, so a failed step shows a message box and
' leaves its version unrecorded. Most scripts guard each object with an existence test, so running
' a step again skips what is already there.
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports DatabaseHealth2.SharedFunctions
Imports System.Security
Imports System.Security.Cryptography
Imports System.Xml.Linq
Imports DatabaseHealth

Partial Public Class HistoricDBVersionUpgrader

    ''' <summary>
    ''' Replaces the body of assignIssueTo and records 1015. For issue 5 and username "x": if a row
    ''' in Assignments for issue 5 already joins to an AssignedUsers row named "x", nothing changes.
    ''' Otherwise every assignment of issue 5 is deleted, and one row is inserted for each
    ''' AssignedUsers row named "x". If no user has that name, the issue is left with no assignment.
    ''' The procedure must already exist, because ALTER PROCEDURE fails on a missing one;
    ''' upgradeFrom_1007 creates the stub.
    ''' </summary>
    Public Sub upgradeFrom_1014(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.15 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
ALTER PROCEDURE assignIssueTo
(
	@issueID INTEGER,
	@username VARCHAR(1000)
)
AS
BEGIN
	SET NOCOUNT ON;

	IF (SELECT COUNT(*)
		FROM Assignments a
		INNER JOIN AssignedUsers au ON au.userID = a.userID
		WHERE a.issueID = @issueID
		AND au.username = @username) < 1
	BEGIN
        -- first clean up previous assignments
		DELETE FROM Assignments 
		WHERE issueID = @issueID;

		INSERT INTO Assignments (userID, issueID)
		SELECT userID, @issueID 
		FROM AssignedUsers
		WHERE username = @username;
	END
END
]]></code>
            ' The CDATA section lets characters such as "<" in the T-SQL sit inside the XML
            ' literal unparsed, and .Value returns that text unchanged.
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            ' The whole ALTER PROCEDURE text goes to createSproc as one batch. ALTER PROCEDURE has
            ' to be the first statement in its batch, so nothing may be put in front of it.
            createSproc(hDBConnection, sCreateDBCommands)
            ' Runs only after createSproc returns without an exception. On failure, control jumps
            ' straight to Catch and version 1015 is not recorded.
            insertAnotherVersion(hDBConnection, "1015")
        Catch ex As Exception
            ' The exception is shown to the user and not rethrown, so the method returns normally
            ' even when the upgrade did not happen.
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1015." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds three single-column indexes on trackingOverTime and one on Connections.logTime, then
    ''' records 1014. Each index is created only when sys.indexes has no index of that name on the
    ''' table. nctrackingOverTime_iMonitorID and nctrackingOverTime_type use the same names as in
    ''' upgradeFrom_999, so where that step ran only the two logTime indexes are new.
    ''' ncConnections_logTime is not the same name as nc_Connections_logTime from upgradeFrom_995,
    ''' so this check does not find that index.
    ''' </summary>
    Public Sub upgradeFrom_1013(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.14 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('trackingOverTime')  AND name = 'nctrackingOverTime_iMonitorID')
BEGIN
    CREATE NONCLUSTERED INDEX [nctrackingOverTime_iMonitorID] ON [DBHealthHistory].[dbo].[trackingOverTime]
    (
        [iMonitorID]
    ) WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('trackingOverTime')  AND name = 'nctrackingOverTime_logTime')
BEGIN
    CREATE NONCLUSTERED INDEX [nctrackingOverTime_logTime] ON [DBHealthHistory].[dbo].[trackingOverTime]
    (
        [logTime]
    ) WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('trackingOverTime')  AND name = 'nctrackingOverTime_type')
BEGIN
    CREATE NONCLUSTERED INDEX [nctrackingOverTime_type] ON [DBHealthHistory].[dbo].[trackingOverTime]
    (
        [type]
    ) WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('connections')  AND name = 'ncConnections_logTime')
BEGIN
    CREATE NONCLUSTERED INDEX [ncConnections_logTime] ON [DBHealthHistory].[dbo].[Connections]
    (
        [logTime]
    ) WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            ' The CREATE INDEX statements name [DBHealthHistory].[dbo] explicitly, while the
            ' object_id checks resolve the table in the connection's current database.
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1014")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1014." + vbCrLf + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Gives assignIssueTo the same delete-then-insert logic as upgradeFrom_1014 and records 1013.
    ''' Unlike the 1008 version, reassigning an issue to a new user removes its earlier assignments
    ''' rather than adding beside them.
    ''' </summary>
    Public Sub upgradeFrom_1012(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.13 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
ALTER PROCEDURE assignIssueTo
(
	@issueID INTEGER,
	@username VARCHAR(1000)
)
AS
BEGIN
	SET NOCOUNT ON;

	IF (SELECT COUNT(*)
		FROM Assignments a
		INNER JOIN AssignedUsers au ON au.userID = a.userID
		WHERE a.issueID = @issueID
		AND au.username = @username) < 1
	BEGIN
        DELETE FROM Assignments
		WHERE issueID = @issueID;

		INSERT INTO Assignments (userID, issueID)
		SELECT userID, @issueID 
		FROM AssignedUsers
		WHERE username = @username;
	END
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1013")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1013." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Changes waits.programname and waits.hostname to NVARCHAR(512) and records 1012. There is no
    ''' existence guard here, so the waits table and both columns must already exist or the batch
    ''' throws.
    ''' </summary>
    Public Sub upgradeFrom_1011(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.12 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
ALTER TABLE waits ALTER COLUMN programname NVARCHAR(512);
ALTER TABLE waits ALTER COLUMN hostname NVARCHAR(512);
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            ' Both ALTER COLUMN statements run in one createSproc call. If the second one fails,
            ' any change the first one made is not undone by this method.
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1012")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1012." + vbCrLf + ex.Message)
        End Try
    End Sub

    Public Sub upgradeFrom_1010(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.11 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
IF (NOT EXISTS (SELECT * 
                FROM INFORMATION_SCHEMA.TABLES 
                WHERE TABLE_SCHEMA = 'dbo' 
                AND  TABLE_NAME = 'DailyCheckupActions'))
BEGIN
    CREATE TABLE [dbo].[DailyCheckupActions](
	    [actionID] INTEGER IDENTITY(1,1) NOT NULL,
	    [instance] VARCHAR(1000) NOT NULL DEFAULT @@SERVERNAME,
	    [actionType]   VARCHAR(100) NOT NULL,
	    [action]   VARCHAR(1000) NOT NULL,
	    [issueID]   VARCHAR(1000) NOT NULL,
	    [param]   VARCHAR(1000) NOT NULL,
	    [logDate]  DATETIME NOT NULL DEFAULT GETDATE()
     CONSTRAINT [PK_DailyCheckupActions] PRIMARY KEY CLUSTERED 
    (
	    [actionID] ASC
    ));
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1011")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1011." + vbCrLf + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds six foreign keys from waitsNormalized to its lookup tables (waitsDBName, waitsHostName,
    ''' waitsLastWaitType, waitsLoginName, waitsProgramName, waitsQueries), then records 1010.
    ''' OBJECT_ID with type 'F' returns NULL only when that constraint is absent, so existing keys
    ''' are skipped. WITH CHECK validates the existing rows, so any waitsNormalized value without a
    ''' matching lookup ID makes the ADD fail. The exception then lands in Catch and 1010 is not
    ''' recorded.
    ''' </summary>
    Public Sub upgradeFrom_1009(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.10 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
IF (OBJECT_ID('dbo.FK_waitsNormalized_waitsDBName', 'F') IS NULL)
BEGIN
	ALTER TABLE [dbo].[waitsNormalized]  WITH CHECK ADD  CONSTRAINT [FK_waitsNormalized_waitsDBName] FOREIGN KEY([dbname])
	REFERENCES [dbo].[waitsDBName] ([dbnID]);
	ALTER TABLE [dbo].[waitsNormalized] CHECK CONSTRAINT [FK_waitsNormalized_waitsDBName];
END
IF (OBJECT_ID('dbo.FK_waitsNormalized_waitsHostName', 'F') IS NULL)
BEGIN
	ALTER TABLE [dbo].[waitsNormalized]  WITH CHECK ADD  CONSTRAINT [FK_waitsNormalized_waitsHostName] FOREIGN KEY([hostname])
	REFERENCES [dbo].[waitsHostName] ([hnID]);
	ALTER TABLE [dbo].[waitsNormalized] CHECK CONSTRAINT [FK_waitsNormalized_waitsHostName]
END
IF (OBJECT_ID('dbo.FK_waitsNormalized_waitsLastWaitType', 'F') IS NULL)
BEGIN
	ALTER TABLE [dbo].[waitsNormalized]  WITH CHECK ADD  CONSTRAINT [FK_waitsNormalized_waitsLastWaitType] FOREIGN KEY([last_wait_type])
	REFERENCES [dbo].[waitsLastWaitType] ([lwtID])
	ALTER TABLE [dbo].[waitsNormalized] CHECK CONSTRAINT [FK_waitsNormalized_waitsLastWaitType]
END
IF (OBJECT_ID('dbo.FK_waitsNormalized_waitsLoginName', 'F') IS NULL)
BEGIN
	ALTER TABLE [dbo].[waitsNormalized]  WITH CHECK ADD  CONSTRAINT [FK_waitsNormalized_waitsLoginName] FOREIGN KEY([loginname])
	REFERENCES [dbo].[waitsLoginName] ([wlnID])
	ALTER TABLE [dbo].[waitsNormalized] CHECK CONSTRAINT [FK_waitsNormalized_waitsLoginName]
END
IF (OBJECT_ID('dbo.FK_waitsNormalized_waitsProgramName', 'F') IS NULL)
BEGIN
	ALTER TABLE [dbo].[waitsNormalized]  WITH CHECK ADD  CONSTRAINT [FK_waitsNormalized_waitsProgramName] FOREIGN KEY([programname])
	REFERENCES [dbo].[waitsProgramName] ([pnID])
	ALTER TABLE [dbo].[waitsNormalized] CHECK CONSTRAINT [FK_waitsNormalized_waitsProgramName]
END
IF (OBJECT_ID('dbo.FK_waitsNormalized_waitsQueries', 'F') IS NULL)
BEGIN
	ALTER TABLE [dbo].[waitsNormalized]  WITH CHECK ADD  CONSTRAINT [FK_waitsNormalized_waitsQueries] FOREIGN KEY([query])
	REFERENCES [dbo].[waitsQueries] ([wqID])
	ALTER TABLE [dbo].[waitsNormalized] CHECK CONSTRAINT [FK_waitsNormalized_waitsQueries]
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            ' Reached only if all six constraint blocks complete. A failure in a later block does
            ' not remove keys already added by earlier blocks.
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1010")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1010." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the first real body of assignIssueTo and records 1009. An insert happens only when the
    ''' issue is not yet assigned to that username. No earlier rows are removed, so assigning issue
    ''' 5 to "x" and then to "y" leaves two assignments for issue 5.
    ''' </summary>
    Public Sub upgradeFrom_1008(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.9 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
ALTER PROCEDURE assignIssueTo
(
	@issueID INTEGER,
	@username VARCHAR(1000)
)
AS
BEGIN
	SET NOCOUNT ON;

	IF (SELECT COUNT(*)
		FROM Assignments a
		INNER JOIN AssignedUsers au ON au.userID = a.userID
		WHERE a.issueID = @issueID
		AND au.username = @username) < 1
	BEGIN

		INSERT INTO Assignments (userID, issueID)
		SELECT userID, @issueID 
		FROM AssignedUsers
		WHERE username = @username;
	END
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1009")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1009." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the Assignments table and a placeholder assignIssueTo procedure, then records 1008.
    ''' The foreign key to AssignedUsers(userID) requires upgradeFrom_1006 to have run first.
    ''' assignedDate defaults to getdate(). CREATE PROCEDURE must start its own batch, so here it
    ''' goes through sp_executesql inside the IF. The stub only sets NOCOUNT; it exists so that the
    ''' ALTER PROCEDURE in upgradeFrom_1008, 1012 and 1014 has something to alter.
    ''' </summary>
    Public Sub upgradeFrom_1007(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.8 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
    IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'Assignments'))
	BEGIN
		CREATE TABLE [dbo].[Assignments](
			[assignmentID] [int] IDENTITY(1,1) NOT NULL,
			[userID] [int] NOT NULL,
			[issueID] [int] NOT NULL,
			[assignedDate] [datetime] NOT NULL,
		 CONSTRAINT [PK_Assignments] PRIMARY KEY CLUSTERED 
		(
			[assignmentID] ASC
		)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]
		) ON [PRIMARY];

		ALTER TABLE [dbo].[Assignments] ADD  DEFAULT (getdate()) FOR [assignedDate];

		ALTER TABLE [dbo].[Assignments]  WITH CHECK ADD  CONSTRAINT [FK_Assignments_AssignedUsers] FOREIGN KEY([userID])
		REFERENCES [dbo].[AssignedUsers] ([userID]);

		ALTER TABLE [dbo].[Assignments] CHECK CONSTRAINT [FK_Assignments_AssignedUsers];
	END
    IF OBJECT_ID('assignIssueTo') IS NULL
    BEGIN 
	    EXECUTE sp_executesql @stmt = N'CREATE PROCEDURE assignIssueTo as BEGIN SET NOCOUNT ON; END';
    END

]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            ' The table and the stub are each guarded separately. If the table already exists, the
            ' procedure can still be created, and the reverse also holds.
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1008")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1008." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates AssignedUsers when INFORMATION_SCHEMA shows it missing, gives the last two int
    ''' columns defaults of 1 and 0, and seeds a fixed set of user rows. It then records 1007.
    ''' upgradeFrom_1007 depends on this table for its foreign key, so this step has to come first.
    ''' </summary>
    Public Sub upgradeFrom_1006(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.7 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
	IF (NOT EXISTS (SELECT * 
                 FROM INFORMATION_SCHEMA.TABLES 
                 WHERE TABLE_SCHEMA = 'dbo' 
                 AND  TABLE_NAME = 'AssignedUsers'))
	BEGIN
		CREATE TABLE [dbo].[AssignedUsers](
					[userID] [int] IDENTITY(1,1) NOT NULL,
					[username] [varchar](100) NOT NULL,
					[active] [int] NOT NULL,
					[dranevikTeam] [int] NOT NULL,
				 CONSTRAINT [PK_AssignedUsers] PRIMARY KEY CLUSTERED 
				(
					[userID] ASC
				)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF) ON [PRIMARY]
				) ON [PRIMARY];

		ALTER TABLE [dbo].[AssignedUsers] ADD  DEFAULT 1 FOR [active];

		ALTER TABLE [dbo].[AssignedUsers] ADD  DEFAULT 0 FOR [dranevikTeam];

	END

	IF (SELECT COUNT(*) FROM AssignedUsers WHERE username = 'Jordan Hale' and dranevikTeam = 1) < 1
	BEGIN
		INSERT INTO AssignedUsers (username, dranevikTeam) VALUES ('Jordan Hale', 1);
	END
	IF (SELECT COUNT(*) FROM AssignedUsers WHERE username = 'Casey Rowan' and dranevikTeam = 1) < 1
	BEGIN
	INSERT INTO AssignedUsers (username, dranevikTeam) VALUES ('Casey Rowan', 1);
	END
		IF (SELECT COUNT(*) FROM AssignedUsers WHERE username = 'Robin Ashford' and dranevikTeam = 1) < 1
	BEGIN
		INSERT INTO AssignedUsers (username, dranevikTeam) VALUES ('Robin Ashford', 1);
	END
	IF (SELECT COUNT(*) FROM AssignedUsers WHERE username = 'Dana Whitlock' and dranevikTeam = 1) < 1
	BEGIN
		INSERT INTO AssignedUsers (username, dranevikTeam) VALUES ('Dana Whitlock', 1);
	END
]]></code>
            ' A seed user is inserted only when no row with the same username and dranevikTeam = 1
            ' exists, so reruns add nothing. active takes its default of 1, and the IDENTITY
            ' column supplies userID.
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1007")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1007." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds two indexes on waitsNormalized, each skipped when sys.indexes already has that name on
    ''' the table. It then records 1006 directly after 1000. In the four-column index, iMonitorID
    ''' leads, so seeks that filter on iMonitorID, or on iMonitorID plus last_wait_type, can use it.
    ''' FILLFACTOR 99 leaves about 1% of each leaf page free when the index is built.
    ''' </summary>
    Public Sub upgradeFrom_1000(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.6 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name='ncwaitsNormalized_query' AND object_id = OBJECT_ID('waitsNormalized'))
BEGIN
	CREATE NONCLUSTERED INDEX [ncwaitsNormalized_query] ON [dbo].[waitsNormalized]
	(
		[query]
	)
	WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END

IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name='ncwaitsNormalized_iMonitorID_last_wait_type_logTime_waittime' AND object_id = OBJECT_ID('waitsNormalized'))
BEGIN
	CREATE NONCLUSTERED INDEX [ncwaitsNormalized_iMonitorID_last_wait_type_logTime_waittime] ON [dbo].[waitsNormalized]
	(
		[iMonitorID],
		[last_wait_type],
		[logTime],
		[waittime]
	)
	WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            ' The version number jumps from 1000 to 1006 here, so whatever reads the recorded
            ' versions sees no 1001 to 1005 entries.
            insertAnotherVersion(hDBConnection, "1006")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1006." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the iMonitorID and type indexes on trackingOverTime under the same guarded names
    ''' that upgradeFrom_1013 checks later, then records 1000.
    ''' </summary>
    Public Sub upgradeFrom_999(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 1.0.0 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('trackingOverTime')  AND name = 'nctrackingOverTime_iMonitorID')
BEGIN
	CREATE NONCLUSTERED INDEX [nctrackingOverTime_iMonitorID] ON [dbo].[trackingOverTime]
	(
		[iMonitorID]
	)
	WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('trackingOverTime')  AND name = 'nctrackingOverTime_type')
BEGIN
	CREATE NONCLUSTERED INDEX [nctrackingOverTime_type] ON [dbo].[trackingOverTime]
	(
		[type]
	)
	WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 99 );
END
]]></code>
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "1000")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1000." + vbCrLf + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The only step that calls upgradeSproc instead of createSproc. Its script comes from the
    ''' project resource tsqlHistoricDBCreateSproc2_7 rather than an inline literal, and the step
    ''' records 999.
    ''' </summary>
    Public Sub upgradeFrom_998(ByRef hDBConnection As SqlConnection)
        Try
            ' The resource string is passed as it is stored. Any batch separators or guards have
            ' to be inside that resource, since nothing here splits or checks the text.
            upgradeSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc2_7)
            insertAnotherVersion(hDBConnection, "999")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 999." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the script in resource tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_2 through
    ''' createSproc and records 998.
    ''' </summary>
    Public Sub upgradeFrom_997(ByRef hDBConnection As SqlConnection)
        Try
            createSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_2)
            insertAnotherVersion(hDBConnection, "998")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 998." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs resource tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_1 and records 997. It
    ''' has to run before upgradeFrom_997, whose resource name carries the next suffix.
    ''' </summary>
    Public Sub upgradeFrom_996(ByRef hDBConnection As SqlConnection)
        Try
            createSproc(hDBConnection, My.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_1)
            insertAnotherVersion(hDBConnection, "997")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 997." + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds nc_Connections_logTime on Connections.logTime when no index of that name exists, then
    ''' records 996. FILLFACTOR 90 leaves about 10% of each leaf page free at build time, more than
    ''' the 99 used in later steps.
    ''' </summary>
    Public Sub upgradeFrom_995(ByRef hDBConnection As SqlConnection)
        Try
            ' Changes in the 0.9.61 version
            Dim tsqlCreateDBCommands As XElement = <code><![CDATA[
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = object_id('Connections')  AND name = 'nc_Connections_logTime')
BEGIN
	CREATE NONCLUSTERED INDEX [nc_Connections_logTime] ON [dbo].[Connections] ( [logTime] ) 
	WITH ( STATISTICS_NORECOMPUTE = OFF, FILLFACTOR = 90);
END
]]></code>
            ' Same flow as the other inline steps. The literal's text goes to createSproc, and 996
            ' is recorded only if no exception occurs.
            Dim sCreateDBCommands As String = tsqlCreateDBCommands.Value
            createSproc(hDBConnection, sCreateDBCommands)
            insertAnotherVersion(hDBConnection, "996")
        Catch ex As Exception
            MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 996." + vbCrLf + ex.Message)
        End Try
    End Sub

End Class
