' Carries a DBHealthHistory database forward one schema step at a time. Each upgradeFrom_ method
' runs the T-SQL for one step over the caller's open connection, then passes the next version
' string to insertAnotherVersion or hands both SQL and version to genericUpgrade. The SQL comes
' from inline strings or script resources. Procedure scripts go to createSproc or upgradeSproc, or
' are rewritten from CREATE to ALTER and run directly. Later steps index, alter or drop tables
' made by earlier ones, so the methods must run in ascending version order. Exceptions caught
' inside a Try are shown in a message box and not rethrown, so the caller sees a normal return.
Partial Public Class HistoricDBVersionUpgrader

	Public Sub upgradeFrom_724(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc3_7)

			insertAnotherVersion(hDBConnection, "1.99.10.725")
		Catch ex As Exception
			' The exception is shown to the user and swallowed, so the caller cannot tell this
			' step failed. The same holds for every MsgBox catch below.
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.10.725." & vbCrLf & ex.Message)
		End Try


	End Sub

	''' <summary>
	''' Replaces the dbHealthEncryptomatic scalar function in two separately run batches: first a
	''' conditional drop, then a create handed to genericUpgrade with version 1.99.10.724.
	''' </summary>
	Public Sub upgradeFrom_723(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' Reading .Value from an XElement whose only child is an XCData node returns the
			' enclosed text unchanged, so this is just a way to write the multi-line script.
			Dim tSql = New XElement("code",
	 			New XCData( vbLf & _
"IF object_id(N'dbHealthEncryptomatic', N'FN') IS NOT NULL" & vbLf & _
"    DROP FUNCTION [dbo].[dbHealthEncryptomatic];" _
				 & vbLf)).Value
			Dim command2 = New SqlClient.SqlCommand(tSql, hDBConnection)
			command2.ExecuteNonQuery()
		Catch ex As Exception
			' This Try covers only the drop, so even when the drop fails the method still goes on
			' to the create step below.
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.10.724 Step 1." & vbCrLf & ex.Message)
		End Try


		' CREATE FUNCTION must be the only statement in its batch, which is why the drop above
		' runs as its own command before this one. Inputs longer than 1024 characters are cut to
		' the parameter's size.
		Dim tSql2 = New XElement("code",
    		New XCData( vbLf & _
"CREATE FUNCTION dbHealthEncryptomatic( @s VARCHAR(1024), @x tinyint )" & vbLf & _
"--Returns a string encrypted/decrypted with key t ( XOR encryption )" & vbLf & _
"RETURNS VARCHAR(1024)" & vbLf & _
"WITH ENCRYPTION" & vbLf & _
"AS" & vbLf & _
"BEGIN" & vbLf & _
vbTab & "DECLARE @result VARCHAR(1024);" & vbLf & _
vbTab & "DECLARE @iLoop INTEGER;" & vbLf & _
vbTab & "DECLARE @temp TINYINT;" & vbLf & _
vbTab & "DECLARE @lengthInput INTEGER;" & vbLf & _
vbTab & vbLf & _
vbTab & "SET @iLoop = 1;" & vbLf & _
vbTab & "SET @result = '';" & vbLf & _
vbTab & "SET @lengthInput = LEN(@s);" & vbLf & _
vbTab & vbLf & _
vbTab & "WHILE @iLoop <= @lengthInput " & vbLf & _
vbTab & "BEGIN" & vbLf & _
vbTab & vbTab & "SET @temp = ASCII(SUBSTRING(@s, @iLoop,1))" & vbLf & _
vbTab & vbTab & "SET @result = @result + CHAR(@temp ^ @x)" & vbLf & _
vbTab & vbTab & "SET @iLoop = @iLoop + 1" & vbLf & _
vbTab & "END" & vbLf & _
vbTab & vbLf & _
vbTab & "RETURN @result" & vbLf & _
"END" & vbLf)).Value


		' The create step has no Try of its own in this method; its script and the version string
		' are handed to genericUpgrade.
		genericUpgrade(hDBConnection, tSql2, "1.99.10.724")

	End Sub

	Public Sub upgradeFrom_504(ByRef hDBConnection As SqlClient.SqlConnection)

		' Skips from 504 to 1.99.10.723. The new column is nullable with DEFAULT 0 and no WITH
		' VALUES, so existing rows get NULL and only later inserts that omit the column get 0. The
		' three-part name ties the change to DBHealthHistory whatever the connection's current
		' database is.
		Dim tSql = New XElement("code",
 			New XCData( vbLf & _
 "ALTER TABLE [DBHealthHistory].[dbo].[instanceMonitor] " & vbLf & _
"  ADD [ConnectEncrypted] INTEGER DEFAULT 0;" & vbLf)).Value

		genericUpgrade(hDBConnection, tSql, "1.99.10.723")

	End Sub

	Public Sub upgradeFrom_503(ByRef hDBConnection As SqlClient.SqlConnection)

		' Clusters Connections on monitor, then time, so each monitor's rows are stored in logTime
		' order. It needs the table made by upgradeFrom_1_99_6_385. The trailing empty string adds
		' nothing.
		Dim tSql = "CREATE CLUSTERED INDEX [ClusteredConnections] ON [dbo].[Connections] (" & _
			"	[iMonitorID] ASC," & _
			"	[logTime] ASC)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];" & _
			""

		genericUpgrade(hDBConnection, tSql, "1.99.7.504")

	End Sub

	Public Sub upgradeFrom_1_99_6_385(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' The identity seed is the lowest bigint value, so numbering starts at
			' -9223372036854775808 and the whole bigint range is available before overflow. No
			' index is made here; the clustered index comes in upgradeFrom_503.
			Dim tsql As String = "CREATE TABLE [dbo].[Connections](" & _
			"	[connectionsID] [bigint] IDENTITY(-9223372036854775808,1) NOT NULL," & _
			"	[logTime] [datetime] NOT NULL," & _
			"	[iMonitorID] [int] NOT NULL," & _
			"	[connections] [int] NOT NULL" & _
			") ON [PRIMARY]; " & _
			""

			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tsql, hDBConnection)
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.7.503")

		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.7.503." & vbCrLf & ex.Message)
		End Try

	End Sub


	Public Sub upgradeFrom_1_99_6_384(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' Two scripts go to createSproc, then two to upgradeSproc, in this order. A throw from
			' any of them skips the rest and the version string.
			createSproc(hDBConnection, My.Resources.Resources.tsqldbHealthPageLifeExpectancyForOneInstance)
			createSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupPageLifeExpectancy)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc2_3)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc3_6)

			insertAnotherVersion(hDBConnection, "1.99.6.385")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.6.385." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_6_382(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' Builds the PageLifeExpectancy table and its index, recreates CacheHitRatio with
			' narrower columns, runs the shared index resource, creates ErrorLog, then refreshes
			' three procedures, in that order.
			Dim tSql = "CREATE TABLE [dbo].[PageLifeExpectancy](" & _
																" [logTime] [smalldatetime] NOT NULL, " & _
																" [iMonitorID] [int] NOT NULL, " & _
																" [ple] [BIGINT] NOT NULL" & _
																" ) ON [PRIMARY]; " & _
																""

			Dim tSql2 = "CREATE CLUSTERED INDEX [ClusteredPageLifeExpectancy] ON [dbo].[PageLifeExpectancy]" & _
																" ( [iMonitorID] ASC," & _
																" [logTime] ASC" & _
																" ) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON);"

			' Dropping CacheHitRatio discards the rows collected in the table made by
			' upgradeFrom_1_99_3_203; none are copied into the new table.
			Dim tSql3 = "DROP TABLE [dbo].[CacheHitRatio];"

			' Compared with the upgradeFrom_1_99_3_203 shape, the chrID identity is gone and
			' iMonitorID and dbname shrink from int to smallint, so stored values must fit in
			' -32768 to 32767.
			Dim tSql4 = "CREATE TABLE [dbo].[CacheHitRatio]( " & _
																"	[logTime] [smalldatetime] NOT NULL, " & _
																" [iMonitorID] [smallint] NOT NULL, " & _
																" [dbname] [smallint] NOT NULL, " & _
																"	[HitRatio] [smallint] NOT NULL" & _
															 " ) ON [PRIMARY]; " & _
																""

			Dim tSql5 = "CREATE CLUSTERED INDEX [ClusteredCacheHitRatio] ON [dbo].[CacheHitRatio]    ([logTime] ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON);"

			Dim tSql6 = "CREATE TABLE [dbo].[ErrorLog]( " & _
																"	[logTime] [smalldatetime] NOT NULL, " & _
																"	[iMonitorID] [smallint] NOT NULL, " & _
																"	[ErrorNumber] [smallint] NOT NULL, " & _
																"	[ErrorMessage] [varchar](4000) NULL" & _
																" ) ON [PRIMARY]; " & _
																""

			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql2, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql3, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql4, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql5, hDBConnection)
			command.ExecuteNonQuery()

			' The same index resource that upgradeFrom_1_99_3_264 runs is run again here, after
			' CacheHitRatio and its clustered index are recreated and before ErrorLog is made.
			Dim tSql8 As String = My.Resources.tsqlHistoricDBCreateIndex2
			command = New SqlClient.SqlCommand(tSql8, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql6, hDBConnection)
			command.ExecuteNonQuery()

			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc4_1)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc3_6)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_2)

			insertAnotherVersion(hDBConnection, "1.99.6.384")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.6.384." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_6_381(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' The column is nullable with no default, so every existing row gets NULL in enabled.
			Dim tsql As String = "ALTER TABLE [dbo].[instanceMonitor]" & _
														" ADD [enabled] smallint NULL;"

			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tsql, hDBConnection)
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.6.382")

		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.6.382." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_6_380(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_2)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_2)
			createSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc3_5)
			insertAnotherVersion(hDBConnection, "1.99.6.381")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.6.381." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_6_377(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			Dim tSQL As String = My.Resources.tsqlHistoricDBCreateSettingsTable
			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSQL, hDBConnection)
			command.ExecuteNonQuery()


			insertAnotherVersion(hDBConnection, "1.99.6.380")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.6.380." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_5_325(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc0)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc1_1)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc2_2)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc4)
			upgradeSproc(hDBConnection, My.Resources.Resources.tsqlHistoricDBCreateSproc5)
			insertAnotherVersion(hDBConnection, "1.99.6.377")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.6.377." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_5_307(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			Dim tSql As String
			tSql = My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_1
			' Replace turns the creation script into an ALTER, so the procedure must already
			' exist. The match is case-sensitive and needs exactly one space after PROCEDURE, so a
			' script written any other way stays a CREATE. Every occurrence in the text is
			' replaced.
			tSql = tSql.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			tSql = My.Resources.Resources.tsqlHistoricDBCreateSproc3_4
			tSql = tSql.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			tSql = My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_1
			tSql = tSql.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()
			insertAnotherVersion(hDBConnection, "1.99.5.325")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.5.325." & vbCrLf & ex.Message)
		End Try

	End Sub

	Public Sub upgradeFrom_1_99_3_266(ByRef hDBConnection As SqlClient.SqlConnection)

		Try

			Dim tSql As String
			tSql = My.Resources.Resources.tsqlHistoricDBCreateSproc3_3
			tSql = tSql.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()
			insertAnotherVersion(hDBConnection, "1.99.5.307")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.5.307." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_3_265(ByRef hDBConnection As SqlClient.SqlConnection)

		Try


			Dim command As SqlClient.SqlCommand
			' Unlike the neighbouring steps, this resource is run without the CREATE-to-ALTER
			' rewrite.
			command = New SqlClient.SqlCommand(My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio, hDBConnection)
			command.ExecuteNonQuery()
			insertAnotherVersion(hDBConnection, "1.99.5.266")

		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.5.266." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_3_264(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			Dim tSql As String = My.Resources.tsqlHistoricDBCreateIndex2

			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			' A CommandTimeout of 0 makes the command wait with no limit, so a long index build is
			' not cut off by the default 30 seconds.
			command.CommandTimeout = 0
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.5.265")

		Catch ex As SqlClient.SqlException
			' SQL Server error 1913 means an index of that name already exists. The step then
			' counts as done and the version is still passed on; any other SQL error only shows a
			' message.
			If ex.Number = 1913 Then
				insertAnotherVersion(hDBConnection, "1.99.5.265")
			Else
				MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.5.265 Creating Index" & vbCrLf & ex.Message)
			End If
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.5.265 Creating Index" & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_3_205(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' Runs the waitsNormalized index resource first, then the cleanup-procedure script as
			' written, then procedure 3_2 rewritten to ALTER.
			Dim tSql As String = My.Resources.tsqlHistoricDBIndex1WaitsNormalized

			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(My.Resources.Resources.tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup, hDBConnection)
			command.ExecuteNonQuery()

			tSql = My.Resources.Resources.tsqlHistoricDBCreateSproc3_2
			tSql = tSql.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()
			insertAnotherVersion(hDBConnection, "1.99.3.264")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.3.264." & vbCrLf & ex.Message)
		End Try


	End Sub


	Public Sub upgradeFrom_1_99_3_204(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' Sproc5 is run as written, while 2_2 below gets the CREATE-to-ALTER rewrite.
			Dim tSql As String = My.Resources.Resources.tsqlHistoricDBCreateSproc5
			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			tSql = My.Resources.Resources.tsqlHistoricDBCreateSproc2_2
			tSql = tSql.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.3.205")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.3.205." & vbCrLf & ex.Message)
		End Try


	End Sub


	Public Sub upgradeFrom_1_99_3_203(ByRef hDBConnection As SqlClient.SqlConnection)

		Try
			' This is the first CacheHitRatio shape, with a bigint identity seeded at the lowest
			' bigint value. upgradeFrom_1_99_6_382 later drops and replaces it.
			Dim tSql As String = "CREATE TABLE [dbo].[CacheHitRatio]( " & _
																"	[chrID] [bigint] IDENTITY(-9223372036854775808,1) NOT NULL, " & _
																"	[logTime] [smalldatetime] NOT NULL, " & _
																"	[iMonitorID] [int] NOT NULL, " & _
																"	[dbname] [int] NOT NULL, " & _
																"	[HitRatio] [smallint] NOT NULL" & _
																" ) ON [PRIMARY]; " & _
																""

			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			' Clusters on logTime alone, so rows are ordered by time across all monitors.
			Dim tSql2 As String = "CREATE CLUSTERED INDEX [ClusteredCacheHitRatio] ON [dbo].[CacheHitRatio]" & _
																 "    ([logTime] ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON);"
			command = New SqlClient.SqlCommand(tSql2, hDBConnection)
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.3.204")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.3.204." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_3_202(ByRef hDBConnection As SqlClient.SqlConnection)

		Try


			Dim tSql As String = "CREATE TABLE [dbo].[CPU](" & _
																"	[cpuID] [bigint] IDENTITY(-9223372036854775808,1) NOT NULL, " & _
																" [logTime] [datetime] NOT NULL, " & _
																" [iMonitorID] [int] NOT NULL, " & _
																" [IdleCpu] [smallint] NOT NULL, " & _
																" [SqlCpu] [smallint] NULL" & _
																" ) ON [PRIMARY]; " & _
																""
			Dim tSql2 As String = "CREATE CLUSTERED INDEX [ClusteredCPU] ON [dbo].[CPU]" & _
																" ( [iMonitorID] ASC," & _
																" [logTime] ASC" & _
																" ) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON);"

			' Procedures 1_1, 2_1 and 3_1 are altered and 4 is run as written before the CPU table
			' and its index exist; those two are created only at the end.
			Dim tSQL3 As String = My.Resources.Resources.tsqlHistoricDBCreateSproc1_1
			tSQL3 = tSQL3.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSQL3, hDBConnection)
			command.ExecuteNonQuery()

			Dim tSQL4 As String = My.Resources.Resources.tsqlHistoricDBCreateSproc4
			command = New SqlClient.SqlCommand(tSQL4, hDBConnection)
			command.ExecuteNonQuery()

			Dim tSQL5 As String = My.Resources.Resources.tsqlHistoricDBCreateSproc2_1
			tSQL5 = tSQL5.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			command = New SqlClient.SqlCommand(tSQL5, hDBConnection)
			command.ExecuteNonQuery()

			Dim tSQL6 As String = My.Resources.Resources.tsqlHistoricDBCreateSproc3_1
			tSQL6 = tSQL6.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			command = New SqlClient.SqlCommand(tSQL6, hDBConnection)
			command.ExecuteNonQuery()

			' tSql and tSql2 are built above but run only here, table before index, because the
			' index needs the table.
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()
			command = New SqlClient.SqlCommand(tSql2, hDBConnection)
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.3.203")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.3.203." & vbCrLf & ex.Message)
		End Try


	End Sub


	Public Sub upgradeFrom_1_99_3_201(ByRef hDBConnection As SqlClient.SqlConnection)

		Try


			Dim tSQL8 As String = My.Resources.Resources.tsqlHistoricDBCreateSproc1
			tSQL8 = tSQL8.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSQL8, hDBConnection)
			command.ExecuteNonQuery()

			insertAnotherVersion(hDBConnection, "1.99.3.202")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.3.202." & vbCrLf & ex.Message)
		End Try


	End Sub

	Public Sub upgradeFrom_1_99_3_200(ByRef hDBConnection As SqlClient.SqlConnection)

		Try

			' Rebuilds waitsNormalized so its wID is a BIGINT identity: create BigWaits, copy the
			' rows, swap the names, drop the old table.
			Dim tSql As String = "CREATE TABLE [dbo].[BigWaits]( " & _
																"	[wID] [BIGINT] IDENTITY(1,1) NOT NULL, " & _
																"	[logTime] [datetime] NOT NULL, " & _
																"	[iMonitorID] [int] NOT NULL, " & _
																"	[query] [int] NULL, " & _
																"	[loginname] [int] NULL, " & _
																"	[dbname] [int] NULL, " & _
																"	[hostname] [int] NULL, " & _
																"	[programname] [int] NULL, " & _
																"	[the_spid] [smallint] NULL, " & _
																"	[wait_type] [smallint] NULL, " & _
																"	[last_wait_type] [int] NULL, " & _
																"	[waittime] [bigint] NULL, " & _
																"	[blocked] [smallint] NULL, " & _
																"	[start_time] [datetime] NULL, " & _
																"	[query_plan_hash] [binary](8) NULL" & _
																" ) ON [PRIMARY];"

			' wID is left out of both column lists, so the identity gives the copied rows fresh
			' values from 1. With no ORDER BY, the order in which those values are given is not
			' fixed.
			Dim tSql2 As String = " INSERT INTO BigWaits " & _
																" (       " & _
																"	   [logTime] " & _
																"      ,[iMonitorID] " & _
																"      ,[query] " & _
																"      ,[loginname] " & _
																"      ,[dbname] " & _
																"      ,[hostname] " & _
																"      ,[programname] " & _
																"      ,[the_spid] " & _
																"      ,[wait_type] " & _
																"      ,[last_wait_type] " & _
																"      ,[waittime] " & _
																"      ,[blocked] " & _
																"      ,[start_time] " & _
																"      ,[query_plan_hash]" & _
																" ) SELECT [logTime] " & _
																"      ,[iMonitorID] " & _
																"      ,[query] " & _
																"      ,[loginname] " & _
																"      ,[dbname] " & _
																"      ,[hostname] " & _
																"      ,[programname] " & _
																"      ,[the_spid] " & _
																"      ,[wait_type] " & _
																"      ,[last_wait_type] " & _
																"      ,[waittime] " & _
																"      ,[blocked] " & _
																"      ,[start_time] " & _
																"      ,[query_plan_hash] " & _
				 												"FROM waitsNormalized ; -- DatabaseHealth" & _
				 												vbCrLf
			' The old table must be moved aside before BigWaits can take the name waitsNormalized,
			' so the two renames run as separate commands in this order.
			Dim tSql3 As String = " exec sp_rename 'waitsNormalized', 'WaitsNormalizedOld';" & _
																vbCrLf

			Dim tSql4 As String = " exec sp_rename 'BigWaits', 'waitsNormalized';" & _
																vbCrLf

			' The drop comes last so the rows are copied before the old table goes. Its indexes
			' moved with it under sp_rename and are dropped along with it.
			Dim tSql5 As String = " DROP TABLE [dbo].[WaitsNormalizedOld];" & _
																vbCrLf


			Dim command As SqlClient.SqlCommand
			command = New SqlClient.SqlCommand(tSql, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql2, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql3, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql4, hDBConnection)
			command.ExecuteNonQuery()

			command = New SqlClient.SqlCommand(tSql5, hDBConnection)
			command.ExecuteNonQuery()
			insertAnotherVersion(hDBConnection, "1.99.3.201")
		Catch ex As Exception
			MsgBox("Failure when attempting to upgrade DBHealthHistory database to version 1.99.3.201." & vbCrLf & ex.Message)
		End Try


	End Sub


End Class
