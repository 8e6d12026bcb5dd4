' Collects health facts about one SQL Server database on a BackgroundWorker thread and hands each
' fact to the worker's ProgressChanged handler as a CurrentState. DisplayDatabaseOverview runs six
' checks in a fixed order: backup summary, recovery model, last full backup, page verify option,
' auto-shrink and combined warnings. Each check builds a SqlCommand on the shared connection,
' reads it through Query.WrapExecuteReader and reports rows. getIndexesPanelQuery and
' UpdateIndexesPanel form a separate index check whose T-SQL is picked by server version. Errors
' in any check go to checkException, which cancels the worker for known connection failures or
' forwards the message to DebugMessages.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DatabaseHealth2.DebugMessages

''' <summary>
''' Runs the per-database checks on a BackgroundWorker thread and passes each result to
''' ReportProgress as a CurrentState. The percentage is always 0; the type field tells the messages
''' apart. All queries share m_sharedConnection, and each check closes its reader before the next
''' check runs, also when it fails or is cancelled.
''' </summary>
Public Class DatabaseOverviewBackground
    ''' <summary>
    ''' Every command in this class is built on this one connection, and SqlClient by default allows
    ''' only one open data reader per connection, so a check that left its reader open would make
    ''' the next ExecuteReader on it fail.
    ''' </summary>
    Public m_sharedConnection As SqlConnection
    Public m_refreshInterval As Integer = 50
    Public m_databaseName As String
    ''' <summary>
    ''' Used only to build the Database object for the version test in getIndexesPanelQuery.
    ''' </summary>
    Public m_datasourceString As String

    ''' <summary>
    ''' Runs the checks in order, testing CancellationPending before each one; once a cancel is
    ''' pending it stays pending, so every later guard also sets e.Cancel and skips its check. A
    ''' check that hits a known connection error calls CancelAsync through checkException, which
    ''' stops the remaining checks the same way. Only the last guard uses Exit Sub, since nothing
    ''' follows it.
    ''' </summary>
    Public Sub DisplayDatabaseOverview(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            UpdateBackupsPanel(worker, e)
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            UpdateBackupsPanelRecoveryModel(worker, e)
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            CheckLastFullBackups(worker, e)
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            CheckForVerifyOption(worker, e)
        End If

        If worker.CancellationPending Then
            e.Cancel = True
        Else
            CheckForAutoShrinkOn(worker, e)
        End If

        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        Else
            CheckForMultipleDatabaseWarnings(worker, e)
        End If

    End Sub

    ''' <summary>
    ''' Returns one of two T-SQL texts, each yielding a single row with two counts: indexes with no
    ''' recorded seeks, scans or lookups, and groups of duplicate indexes. Both scope to the
    ''' connection's current database through DB_ID(). The CDATA section keeps brackets and quotes
    ''' as plain text, and Value returns that text unchanged.
    ''' </summary>
    Public Function getIndexesPanelQuery() As String

        Dim thisDatabase As New Database(m_datasourceString, m_databaseName)

        ' sys.indexes has no has_filter column before SQL Server 2008, so the older servers get
        ' the first text, and only the second text filters on has_filter and also leaves heaps out
        ' of the unused count.
        If thisDatabase.IsSqlServer2005orOlder = True Then
            ' Only indexes that have a row in dm_db_index_usage_stats can count as unused, so an
            ' index with no row there adds nothing. For duplicates, key and included column names
            ' are joined in key_ordinal order with FOR XML PATH(''), and SUBSTRING from position 2
            ' drops the leading comma: keys A then B give ", A, B" and then " A, B". Indexes on
            ' one table with equal lists share a partition, and DISTINCT turns each partition
            ' holding more than one index into one row, so three identical indexes count as 1.
            Dim xmlDoc As XElement = <code><![CDATA[
;WITH unusedCTE
         AS ( SELECT COUNT(1) AS [unusedIndexes]
              FROM( 
                    SELECT [i].object_id,
                           [i].[index_id],
                           SUM([i].[user_seeks]) AS [seeks],
                           SUM([i].[user_scans]) AS [scans],
                           SUM([i].[user_lookups]) AS [lookups]
                    FROM [sys].[tables] [t]
                         INNER JOIN [sys].[dm_db_index_usage_stats] [i] ON [t].object_id = [i].object_id AND [i].database_id = DB_ID()
                    GROUP BY [i].object_id,
                             [i].[index_id]
                  ) AS [iv]
                  INNER JOIN [sys].[indexes] [i] ON [iv].object_id = [i].object_id
                                                AND [iv].[index_id] = [i].[index_id]
                  INNER JOIN [sys].[objects] [sys_objects] ON [sys_objects].object_id = [i].object_id
                  INNER JOIN [sys].[schemas] [sys_schemas] ON [sys_objects].schema_id = [sys_schemas].schema_id
                                                          AND [sys_schemas].[name] <> 'SYS'
              WHERE [iv].[seeks] + [iv].[scans] + [iv].[lookups] = 0
            ),
     indexCTE
         AS ( SELECT OBJECT_NAME([i].object_id) AS [TableName],
                     [i].[name] AS [IndexName],
                     [i].[index_id] AS [IndexID],
                     [i].object_id AS object_id
              FROM [sys].[indexes] AS [i]
                   JOIN [sys].[partitions] AS [p] ON [p].object_id = [i].object_id
                                                 AND [p].[index_id] = [i].[index_id]
                   JOIN [sys].[allocation_units] AS [a] ON [a].[container_id] = [p].[partition_id]
              GROUP BY [i].object_id,
                       [i].[index_id],
                       [i].[name]
            ),
     dupeIndexesCTE
         AS ( SELECT DISTINCT [TableName],
                              [KeyCols],
                              ISNULL([IncludeCols], '') AS [IncludeCols]
              FROM( 
                    SELECT [TableName],
                           [KeyCols],
                           [IncludeCols],
                           COUNT(1) OVER(PARTITION BY [TableName],
                                                      [KeyCols],
                                                      [IncludeCols]) AS [dupes]
                    FROM(
                             SELECT [Tab].[name] AS [TableName],
                                    [Ind].[name] AS [IndexName],
                                    SUBSTRING((
                                      SELECT ', ' + [AC].[name]
                                      FROM [sys].[tables] AS [T]
                                           INNER JOIN [sys].[indexes] [I] ON [T].object_id = [I].object_id
                                           INNER JOIN [sys].[index_columns] [IC] ON [I].object_id = [IC].object_id
                                                                                AND [I].[index_id] = [IC].[index_id]
                                           INNER JOIN [sys].[all_columns] [AC] ON [T].object_id = [AC].object_id
                                                                              AND [IC].[column_id] = [AC].[column_id]
                                      WHERE [Ind].object_id = [I].object_id
                                        AND [Ind].[index_id] = [I].[index_id]
                                        AND [IC].[is_included_column] = 0
                                      ORDER BY [IC].[key_ordinal]
                                      FOR XML PATH( ''
                                                  )
                                              ), 2, 8000) AS [KeyCols],
                                      SUBSTRING((
                                      SELECT ', ' + [AC].[name]
                                      FROM [sys].[tables] AS [T]
                                           INNER JOIN [sys].[indexes] [I] ON [T].object_id = [I].object_id
                                           INNER JOIN [sys].[index_columns] [IC] ON [I].object_id = [IC].object_id
                                                                                AND [I].[index_id] = [IC].[index_id]
                                           INNER JOIN [sys].[all_columns] [AC] ON [T].object_id = [AC].object_id
                                                                              AND [IC].[column_id] = [AC].[column_id]
                                      WHERE [Ind].object_id = [I].object_id
                                        AND [Ind].[index_id] = [I].[index_id]
                                        AND [IC].[is_included_column] = 1
                                      ORDER BY [IC].[key_ordinal]
                                      FOR XML PATH( ''
                                                  )
                                                ), 2, 8000) AS [IncludeCols]
                             FROM [sys].[indexes] [Ind]
                                  INNER JOIN [sys].[tables] AS [Tab] ON [Tab].object_id = [Ind].object_id
                                  INNER JOIN [indexCTE] AS [cte] ON [cte].[IndexID] = [Ind].[index_id]
                                                                AND [cte].object_id = [Ind].object_id
                             WHERE [Ind].[name] IS NOT NULL
                        ) AS [t]
                  ) AS [t2]
              WHERE [dupes] > 1
            )
     SELECT( 
             SELECT [unusedIndexes]
             FROM [unusedCTE]
           ) AS [unusedIndexes],
           ( 
             SELECT COUNT(1)
             FROM [dupeIndexesCTE]
           ) AS [numDuplicateIndexes]; -- DatabaseHealth
]]></code>
            Return xmlDoc.Value
        Else
            ' Same shape as the older text, but heaps are excluded from the unused count and
            ' filtered indexes from the duplicate search, so two indexes with equal columns but
            ' different filters are never reported as duplicates.
            Dim xmlDoc As XElement = <code><![CDATA[
;WITH unusedCTE
         AS ( SELECT COUNT(1) AS [unusedIndexes]
              FROM( 
                    SELECT [i].object_id,
                           [i].[index_id],
                           SUM([i].[user_seeks]) AS [seeks],
                           SUM([i].[user_scans]) AS [scans],
                           SUM([i].[user_lookups]) AS [lookups]
                    FROM [sys].[tables] [t]
                         INNER JOIN [sys].[dm_db_index_usage_stats] [i] ON [t].object_id = [i].object_id AND [i].database_id = DB_ID()
                    GROUP BY [i].object_id,
                             [i].[index_id]
                  ) AS [iv]
                  INNER JOIN [sys].[indexes] [i] ON [iv].object_id = [i].object_id
                                                AND [iv].[index_id] = [i].[index_id] AND i.type_desc <> 'HEAP'
                  INNER JOIN [sys].[objects] [sys_objects] ON [sys_objects].object_id = [i].object_id
                  INNER JOIN [sys].[schemas] [sys_schemas] ON [sys_objects].schema_id = [sys_schemas].schema_id
                                                          AND [sys_schemas].[name] <> 'SYS'
              WHERE [iv].[seeks] + [iv].[scans] + [iv].[lookups] = 0
            ),
     indexCTE
         AS ( SELECT OBJECT_NAME([i].object_id) AS [TableName],
                     [i].[name] AS [IndexName],
                     [i].[index_id] AS [IndexID],
                     [i].object_id AS object_id
              FROM [sys].[indexes] AS [i]
                   JOIN [sys].[partitions] AS [p] ON [p].object_id = [i].object_id
                                                 AND [p].[index_id] = [i].[index_id]
                   JOIN [sys].[allocation_units] AS [a] ON [a].[container_id] = [p].[partition_id]
              GROUP BY [i].object_id,
                       [i].[index_id],
                       [i].[name]
            ),
     dupeIndexesCTE
         AS ( SELECT DISTINCT [TableName],
                              [KeyCols],
                              ISNULL([IncludeCols], '') AS [IncludeCols]
              FROM( 
                    SELECT [TableName],
                           [KeyCols],
                           [IncludeCols],
                           COUNT(1) OVER(PARTITION BY [TableName],
                                                      [KeyCols],
                                                      [IncludeCols]) AS [dupes]
                    FROM(
                             SELECT [Tab].[name] AS [TableName],
                                    [Ind].[name] AS [IndexName],
                                    SUBSTRING((
                                      SELECT ', ' + [AC].[name]
                                      FROM [sys].[tables] AS [T]
                                           INNER JOIN [sys].[indexes] [I] ON [T].object_id = [I].object_id
                                           INNER JOIN [sys].[index_columns] [IC] ON [I].object_id = [IC].object_id
                                                                                AND [I].[index_id] = [IC].[index_id]
                                           INNER JOIN [sys].[all_columns] [AC] ON [T].object_id = [AC].object_id
                                                                              AND [IC].[column_id] = [AC].[column_id]
                                      WHERE [Ind].object_id = [I].object_id
                                        AND [Ind].[index_id] = [I].[index_id]
                                        AND [IC].[is_included_column] = 0
                                      ORDER BY [IC].[key_ordinal]
                                      FOR XML PATH( ''
                                                  )
                                              ), 2, 8000) AS [KeyCols],
                                      SUBSTRING((
                                      SELECT ', ' + [AC].[name]
                                      FROM [sys].[tables] AS [T]
                                           INNER JOIN [sys].[indexes] [I] ON [T].object_id = [I].object_id
                                           INNER JOIN [sys].[index_columns] [IC] ON [I].object_id = [IC].object_id
                                                                                AND [I].[index_id] = [IC].[index_id]
                                           INNER JOIN [sys].[all_columns] [AC] ON [T].object_id = [AC].object_id
                                                                              AND [IC].[column_id] = [AC].[column_id]
                                      WHERE [Ind].object_id = [I].object_id
                                        AND [Ind].[index_id] = [I].[index_id]
                                        AND [IC].[is_included_column] = 1
                                      ORDER BY [IC].[key_ordinal]
                                      FOR XML PATH( ''
                                                  )
                                                ), 2, 8000) AS [IncludeCols]
                             FROM [sys].[indexes] [Ind]
                                  INNER JOIN [sys].[tables] AS [Tab] ON [Tab].object_id = [Ind].object_id
                                  INNER JOIN [indexCTE] AS [cte] ON [cte].[IndexID] = [Ind].[index_id]
                                                                AND [cte].object_id = [Ind].object_id
                             WHERE [Ind].[name] IS NOT NULL
                               AND [Ind].[has_filter] = 0
                        ) AS [t]
                  ) AS [t2]
              WHERE [dupes] > 1
            )
     SELECT( 
             SELECT [unusedIndexes]
             FROM [unusedCTE]
           ) AS [unusedIndexes],
           ( 
             SELECT COUNT(1)
             FROM [dupeIndexesCTE]
           ) AS [numDuplicateIndexes]; -- DatabaseHealth
]]></code>
            Return xmlDoc.Value
        End If


    End Function

    ''' <summary>
    ''' Reports one message: DatabaseOverviewIndexesPanel with the unused count in output1 and the
    ''' duplicate group count in output2, or DatabaseOverviewIndexesPanelNoneFound when no row comes
    ''' back. Cancellation here returns without setting e.Cancel; Exit Sub inside the Try still runs
    ''' the Finally, so the reader is closed.
    ''' </summary>
    Public Sub UpdateIndexesPanel(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim loopState As CurrentState
        Dim viewIndexesDataReader As SqlDataReader = Nothing

        Try

            Dim viewIndexes As New SqlCommand(getIndexesPanelQuery(), m_sharedConnection)
            viewIndexes.Parameters.Add("@dbName", SqlDbType.VarChar)
            viewIndexes.Parameters("@dbName").Value = m_databaseName

            Dim thisQuery As New Query
            If worker.CancellationPending = True Then
                Exit Sub
            End If

            viewIndexesDataReader = thisQuery.WrapExecuteReader(viewIndexes, 90)

            If worker.CancellationPending = True Then
                Exit Sub
            End If

            If viewIndexesDataReader.Read() Then

                loopState = New CurrentState
                loopState.type = "DatabaseOverviewIndexesPanel"
                loopState.databaseName = m_databaseName
                ' Columns are read by position, so both query texts must keep unusedIndexes first
                ' and numDuplicateIndexes second.
                loopState.output1 = CLng(viewIndexesDataReader(0))
                loopState.output2 = CLng(viewIndexesDataReader(1))
                worker.ReportProgress(0, loopState)
            Else
                loopState = New CurrentState
                loopState.type = "DatabaseOverviewIndexesPanelNoneFound"
                loopState.databaseName = m_databaseName
                worker.ReportProgress(0, loopState)
            End If

            ' A cancel seen after reporting returns before the explicit Close, leaving the Finally
            ' to close the reader.
            If worker.CancellationPending = True Then
                Exit Sub
            End If

            viewIndexesDataReader.Close()

        Catch ex As Exception

            checkException(worker, ex.Message)

        Finally
            If viewIndexesDataReader IsNot Nothing Then viewIndexesDataReader.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Reports the last full backup finish time as text in outputString1, left empty when the query
    ''' returns no row, and times the query call to flag a slow backup history lookup.
    ''' </summary>
    Public Sub CheckLastFullBackups(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim loopState As CurrentState

        Try
            ' ToLower makes the test case-insensitive, so TempDB or TEMPDB is skipped as well,
            ' before any message is reported.
            If m_databaseName.ToLower = "tempdb" Then
                Exit Sub
            End If

            Dim dateLastBackuped As New DateTime
            Dim dateLastBackupThen As New DateTime

            Dim command As New SqlCommand(My.Resources.tsqlDatabaseLastBackup, m_sharedConnection)
            command.Parameters.Add("@dbName", SqlDbType.VarChar)
            command.Parameters("@dbName").Value = m_databaseName
            command.Parameters.Add("@backupType", SqlDbType.VarChar)
            ' In msdb backupset, type D marks a full database backup, which is what this lookup
            ' asks the resource query for.
            command.Parameters("@backupType").Value = "D"
            loopState = New CurrentState
            loopState.type = "DatabaseOverviewBackupsLastFullBackup"
            loopState.databaseName = m_databaseName
            loopState.outputString1 = ""

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim thisQuery As New Query
            ' Now is sampled right before and after WrapExecuteReader, so ts covers only that call
            ' and not command setup.
            dateLastBackuped = Now
            ' Passes 5 here where the other checks pass 90.
            Dim drLastFullBackup As SqlDataReader = thisQuery.WrapExecuteReader(command, 5)
            dateLastBackupThen = Now
            Dim ts As TimeSpan = dateLastBackupThen.Subtract(dateLastBackuped)

            If worker.CancellationPending Then
                e.Cancel = True
                ' The reader must be closed here because this exit lies before the inner Try whose
                ' Finally would otherwise close it, and the outer Try has no Finally.
                drLastFullBackup.Close()
                Exit Sub
            End If

            ' The inner Finally closes the reader on every way out of this block, including the
            ' Exit Sub on cancel and an exception while reading the column.
            If Not drLastFullBackup Is Nothing Then
                Try
                    If drLastFullBackup.Read() = True Then
                        If worker.CancellationPending Then
                            e.Cancel = True
                            Exit Sub
                        End If
                        ' CStr turns the date into text with the current culture's date format, so
                        ' the receiver gets a display string rather than a DateTime.
                        loopState.outputString1 = CStr(drLastFullBackup("backup_finish_date"))
                    End If
                Finally
                    drLastFullBackup.Close()
                End Try
            End If

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            Else
                worker.ReportProgress(0, loopState)

                ' A slow call adds a second message after the first: a 4.5 second call gives
                ' TotalSeconds 4.5 and also sends DatabaseOverviewBackupsSlowBackupset, while
                ' exactly 4 seconds does not. The worker sleeps 100 ms between the two reports.
                If ts.TotalSeconds > 4 Then

                    'fire off a new CurrentState message
                    Threading.Thread.Sleep(100)
                    Dim newState As New CurrentState
                    newState.type = "DatabaseOverviewBackupsSlowBackupset"
                    newState.databaseName = m_databaseName
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit Sub
                    Else
                        worker.ReportProgress(0, newState)
                    End If
                End If

            End If

        Catch ex As Exception

            checkException(worker, ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Reports one DatabaseOverviewBackupsRecoveryModel message per row returned, with the
    ''' RecoveryModel column as text; tempdb is skipped.
    ''' </summary>
    Public Sub UpdateBackupsPanelRecoveryModel(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim loopState As CurrentState
        Dim drGetRecoveryModel As SqlDataReader = Nothing
        Try

            If m_databaseName.ToLower = "tempdb" Then
                Exit Sub
            End If

            Dim command As New SqlCommand(My.Resources.tsqlDatabaseOverviewBackupsRecoveryModel, m_sharedConnection)
            command.Parameters.Add("@dbName", SqlDbType.VarChar)
            command.Parameters("@dbName").Value = m_databaseName

            Dim thisQuery As New Query
            drGetRecoveryModel = thisQuery.WrapExecuteReader(command, 90)

            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            ' A cancel seen mid-loop sets e.Cancel and leaves the loop, so rows already reported
            ' stay reported and the rest are not read.
            While drGetRecoveryModel.Read = True
                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit While
                Else
                    loopState = New CurrentState
                    loopState.type = "DatabaseOverviewBackupsRecoveryModel"
                    loopState.databaseName = m_databaseName
                    loopState.outputString1 = CStr(drGetRecoveryModel("RecoveryModel"))
                    worker.ReportProgress(0, loopState)
                End If
            End While

            ' Closing an already closed SqlDataReader has no further effect, so the Finally may
            ' close it again; the Finally also covers the early exit and exceptions.
            drGetRecoveryModel.Close()
        Catch ex As Exception

            checkException(worker, ex.Message)

        Finally
            If drGetRecoveryModel IsNot Nothing Then drGetRecoveryModel.Close()
        End Try


    End Sub

    Public Sub CheckForVerifyOption(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim drPageVerify As SqlDataReader = Nothing

        Try
            If m_databaseName.ToLower = "tempdb" Then
                Exit Sub
            End If
            Dim loopState As CurrentState
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            Dim commandCheckPageVerify As New SqlCommand(My.Resources.tsqlDatabaseOptions, m_sharedConnection)
            Dim thisQuery As New Query
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            drPageVerify = thisQuery.WrapExecuteReader(commandCheckPageVerify, 90)
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            If drPageVerify.Read = True Then
                If worker.CancellationPending = True Then
                    e.Cancel = True
                Else
                    loopState = New CurrentState
                    loopState.type = "PageVerifyOption"
                    loopState.databaseName = m_databaseName
                    loopState.outputString1 = CStr(drPageVerify("Verify"))
                    worker.ReportProgress(0, loopState)
                End If
            End If

            drPageVerify.Close()

        Catch ex As Exception

            checkException(worker, ex.Message)

        Finally
            If drPageVerify IsNot Nothing Then drPageVerify.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Reports one DatabaseOverviewBackups message per row: column 0 as text in outputString1,
    ''' column 1 as a Long in output1, and the LastBackup column as text in outputString2; tempdb is
    ''' skipped.
    ''' </summary>
    Public Sub UpdateBackupsPanel(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim drDatabaseOverviewBackups As SqlDataReader = Nothing

        Try
            If m_databaseName.ToLower = "tempdb" Then
                Exit Sub
            End If
            Dim loopState As CurrentState
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            Dim commandDatabaseOverviewBackups As New SqlCommand(My.Resources.tsqlDatabaseOverviewBackups, m_sharedConnection)
            commandDatabaseOverviewBackups.Parameters.Add("@dbName", SqlDbType.VarChar)
            commandDatabaseOverviewBackups.Parameters("@dbName").Value = m_databaseName
            Dim thisQuery As New Query
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            drDatabaseOverviewBackups = thisQuery.WrapExecuteReader(commandDatabaseOverviewBackups, 90)
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            ' A cancel inside the loop sets e.Cancel and stops reading; the check after the loop
            ' then returns early and the Finally closes the reader.
            While drDatabaseOverviewBackups.Read = True
                If worker.CancellationPending = True Then
                    e.Cancel = True
                    Exit While
                End If
                loopState = New CurrentState
                loopState.type = "DatabaseOverviewBackups"
                loopState.databaseName = m_databaseName
                loopState.outputString1 = CStr(drDatabaseOverviewBackups(0))   'backup type
                loopState.output1 = CLng(drDatabaseOverviewBackups(1))
                loopState.outputString2 = CStr(drDatabaseOverviewBackups("LastBackup"))  'LastBackup
                worker.ReportProgress(0, loopState)

            End While
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            drDatabaseOverviewBackups.Close()

        Catch ex As Exception

            checkException(worker, ex.Message)

        Finally
            If drDatabaseOverviewBackups IsNot Nothing Then drDatabaseOverviewBackups.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Follows the CheckForVerifyOption pattern for the AutoShrink column, but has no tempdb test,
    ''' so it also runs when m_databaseName is tempdb.
    ''' </summary>
    Public Sub CheckForAutoShrinkOn(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim drAutoShrinkOn As SqlDataReader = Nothing

        Try
            Dim loopState As CurrentState
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            Dim commandAutoShrinkOn As New SqlCommand(My.Resources.tsqlAutoShrinkOn, m_sharedConnection)
            Dim thisQuery As New Query
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            drAutoShrinkOn = thisQuery.WrapExecuteReader(commandAutoShrinkOn, 90)
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            If drAutoShrinkOn.Read = True Then
                If worker.CancellationPending = True Then
                    e.Cancel = True
                Else
                    loopState = New CurrentState
                    loopState.type = "tsqlAutoShrinkOn"
                    loopState.databaseName = m_databaseName
                    loopState.outputString1 = CStr(drAutoShrinkOn("AutoShrink"))
                    worker.ReportProgress(0, loopState)
                End If
            End If

            drAutoShrinkOn.Close()

        Catch ex As Exception

            checkException(worker, ex.Message)

        Finally
            If drAutoShrinkOn IsNot Nothing Then drAutoShrinkOn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Runs an inline query whose two parts each add rows holding warning text and a URL, and
    ''' reports each row as a tsqlGenericDatabaseWarning message.
    ''' </summary>
    Public Sub CheckForMultipleDatabaseWarnings(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        Dim drDatabaseWarnings As SqlDataReader = Nothing

        Try
            Dim loopState As CurrentState
            If worker.CancellationPending = True Then
                Exit Sub
            End If

            ' The first part names the current database only if, within the last seven days
            ' (GETDATE() - 7), it has both non-copy-only backups to device names matching the
            ' braced LIKE pattern, where each underscore matches one character, and log backups
            ' (type L). The second part adds a row when the current database has is_auto_shrink_on
            ' = 1. UNION ALL keeps both, so a database gets zero, one or two warnings.
            Dim xmlDoc As XElement = <code><![CDATA[
WITH databasesWithVeaamFull
         AS ( SELECT [database_name],
                     COUNT(*) AS [numVeeamBackups]
              FROM [msdb].[dbo].[backupset] [bs] WITH ( NOLOCK )
                   INNER JOIN [msdb].[dbo].[backupmediafamily] [bmf] WITH ( NOLOCK )
                   ON [bs].[media_set_id] = [bmf].[media_set_id]
              WHERE [bmf].[physical_device_name] LIKE '{________-____-____-____-____________}_'
                AND [is_copy_only] = 0
                AND [backup_finish_date] > GETDATE() - 7
              GROUP BY [database_name] ),
     databasesWithTRNs
         AS ( SELECT [database_name],
                     COUNT(*) AS [numTrnBackups]
              FROM [msdb].[dbo].[backupset] [bs] WITH ( NOLOCK )
                   INNER JOIN [msdb].[dbo].[backupmediafamily] [bmf] WITH ( NOLOCK )
                   ON [bs].[media_set_id] = [bmf].[media_set_id]
              WHERE [bs].[type] = 'L'
                AND [backup_finish_date] > GETDATE() - 7
              GROUP BY [database_name] ),
     veeamCTE
         AS ( SELECT 'Database [' + [v].[database_name] + '] may have issues with the transaction log restore chain caused by a Veeam (or other 3rd party) backup breaking the restore chain.' AS [Warning],
                     'http://sql-guidance.example/veeam-stomping-on-sql-backups' AS [URL]
              FROM [databasesWithVeaamFull] [v]
                   INNER JOIN [databasesWithTRNs] [t]
                   ON [v].[database_name] = [t].[database_name]
              WHERE [v].[database_name] = DB_NAME()),
     autoshrinkDBs
         AS ( SELECT 'Warning: Database [' + DB_NAME() + '] this can impact performance in a big way.' AS [Warning],
                     'http://sql-guidance.example/autoshrink-set-to-on' AS [URL]
              FROM [sys].[databases] WITH ( NOLOCK )
              WHERE [database_id] = DB_ID()
                AND [is_auto_shrink_on] = 1 )
     SELECT *
     FROM [veeamCTE]
     UNION ALL
     SELECT *
     FROM [autoshrinkDBs];-- DatabaseHealth
]]></code>


            Dim commandDatabaseWarnings As New SqlCommand(xmlDoc.Value, m_sharedConnection)
            Dim thisQuery As New Query
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            drDatabaseWarnings = thisQuery.WrapExecuteReader(commandDatabaseWarnings, 90)
            If worker.CancellationPending = True Then
                Exit Sub
            End If
            ' And does not short-circuit in Visual Basic, so Read runs before e.Cancel is tested;
            ' after an iteration sets e.Cancel, the next test advances the reader once more and
            ' then ends the loop.
            While drDatabaseWarnings.Read = True And e.Cancel = False
                If worker.CancellationPending = True Then
                    e.Cancel = True
                Else
                    loopState = New CurrentState
                    loopState.type = "tsqlGenericDatabaseWarning"
                    loopState.databaseName = m_databaseName
                    loopState.outputString1 = CStr(drDatabaseWarnings("Warning"))
                    loopState.outputString2 = CStr(drDatabaseWarnings("URL"))
                    worker.ReportProgress(0, loopState)
                End If
            End While

            drDatabaseWarnings.Close()
        Catch ex As Exception

            checkException(worker, ex.Message)

        Finally
            If drDatabaseWarnings IsNot Nothing Then drDatabaseWarnings.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Sorts a check's error message: three known texts cancel the worker, which makes
    ''' DisplayDatabaseOverview skip every later check, and any other message goes to DebugMessages
    ''' as an error while the remaining checks still run.
    ''' </summary>
    Private Sub checkException(ByVal worker As BackgroundWorker, ByVal message As String)

        ' This text must start the message and is compared ordinally, while the two other texts
        ' may appear anywhere in it.
        Const excIfOneDatabaseOfflineAndRefreshAllDatabasesIsOn As String = "Object reference not set to an instance of an object."

        If message.StartsWith(excIfOneDatabaseOfflineAndRefreshAllDatabasesIsOn, StringComparison.Ordinal) Then
            worker.CancelAsync()
            Exit Sub

            '1.) are we sending a DB health query, while one of the DB's is offline?
        ElseIf message.IndexOf("The connection is broken and recovery is not possible.") > -1 Then
            worker.CancelAsync()
            Exit Sub

            '2.) are we having flakey connections?
        ElseIf message.IndexOf("The specified network name is no longer available") > -1 Then
            worker.CancelAsync()
            Exit Sub

        Else
            DebugMessages.Send(message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Payload given to ReportProgress, where type decides how the other fields are read. Every
    ''' message from this class sets databaseName from m_databaseName, and each check fills only the
    ''' output fields its type uses.
    ''' </summary>
    Public Class CurrentState
        Public type As String
        Public output1 As Long
        Public output2 As Long
        Public outputString1 As String
        Public outputString2 As String
        Public outputSingle As Single
        Public databaseName As String
    End Class

End Class
