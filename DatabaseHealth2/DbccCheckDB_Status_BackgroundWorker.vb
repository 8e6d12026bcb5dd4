' Polls SQL Server while a DBCC CHECKDB runs on one database and reports its progress through a
' BackgroundWorker. checkStatus is written to run as the worker's DoWork body, and connectString
' and databaseName must be set before it starts. It opens one unpooled connection, takes a T-SQL
' batch from a CDATA block and puts the escaped database name into it. It then runs the batch
' every 400 ms until cancellation, sending each result column as its own ReportProgress call keyed
' by progress values 1 to 5. Any exception is shown as a message box, and the connection is closed
' in Finally.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Xml.Linq

Public Class DbccCheckDB_Status_BackgroundWorker
    Public connectString As String
    Public databaseName As String

    Public Sub New()

    End Sub

    Public Sub checkStatus(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

        ' Cancelling before any work sets e.Cancel, so the worker's completion handler sees the
        ' run as cancelled.
        If (worker.CancellationPending) Then
            e.Cancel = True
            Return
        End If

        Dim connection As SqlConnection = Nothing
        Try

            ' Check Lock Status     
            Dim database As New Database(connectString, databaseName)
            ' With pooling off, closing the connection ends the physical session instead of
            ' returning it to a pool.
            connection = New SqlConnection(connectString & ";Pooling=false;")
            connection.Open()

            Dim getStatus As New XElement("code")
            ' The batch returns the percent complete as text cut to five characters. Remaining
            ' seconds are elapsed × (100 / percent) − elapsed; for example, 60000 ms at 25% gives
            ' 240000 − 60000 = 180000 ms, or 180 s. At 0.005% or below there is no estimate, so it
            ' returns empty object columns and −1.
            getStatus.Add(New XCData("
                use [master];

                DECLARE @sessionID AS INTEGER;
                SET @sessionID = 0;
                DECLARE @percentComplete AS FLOAT;
                SET @percentComplete = 0;
                DECLARE @elapsedTime AS INTEGER;
                SET @elapsedTime = 0;
                DECLARE @command AS NVARCHAR(1000);
                SET @command = '';

                SELECT @sessionID = session_id, @percentComplete  = percent_complete, @elapsedTime = total_elapsed_time, @command = command
                 FROM sys.dm_exec_requests  
                 CROSS APPLY sys.dm_exec_sql_text(sql_handle)
                 WHERE command LIKE '%DBCC%'
                   AND (text LIKE N'DBCC CheckDB(%_<<<DATABASENAME>>>_)%' OR text LIKE N'DECLARE @BlobEater %');

               
                    IF @percentComplete > 0.005
                    BEGIN 
                        SELECT quotename(name), 
                                quotename(schema_name(schema_id)) as schemaName, 
                                type_desc, 
                                @sessionID, 
                                LEFT(CAST(@percentComplete as varchar(100)), 5) as percentComplete, 
                                @elapsedTime / 1000 as elapsedTimeSeconds,
                                cast(((@elapsedTime * (1.0 / (@percentComplete / 100.0))) - @elapsedTime) / 1000 as integer) as remainingTimeSeconds,
                                @command as command
                            FROM sys.objects 
                        WHERE object_id = (SELECT TOP 1 resource_associated_entity_id 
                		                       FROM sys.dm_tran_locks
                	                        WHERE request_session_id = @sessionID
                		                       AND resource_type = 'OBJECT'
                		                       AND resource_associated_entity_id <> 50
                	                        ORDER BY resource_associated_entity_id DESC);
                    END
                    ELSE
                    BEGIN
                        SELECT '', 
                                '', 
                                '', 
                                @sessionID, 
                                LEFT(CAST(@percentComplete as varchar(100)), 5) as percentComplete, 
                                @elapsedTime / 1000 as elapsedTimeSeconds,
                                -1 as remainingTimeSeconds,
		                      @command as command
                    END
"))

            Dim sqlString As String = getStatus.Value

            ' The name sits inside an N'...' LIKE pattern, so single quotes are doubled; O'Brien
            ' becomes O''Brien.
            sqlString = sqlString.Replace("<<<DATABASENAME>>>", Replace(databaseName, "'", "''"))

            Do Until worker.CancellationPending
                ' Get the "state" record and try to show the lock
                Dim query = New Query
                Dim command = New SqlCommand(sqlString, connection)
                Dim reader = query.WrapExecuteReader(command, 90)
                ' No row comes back when the lock lookup finds no matching object, and then
                ' nothing is reported for that pass.
                If reader.Read AndAlso Not worker.CancellationPending Then
                    worker.ReportProgress(1, reader(5).ToString) ' Elapsed Time Seconds
                    worker.ReportProgress(2, reader(4).ToString) ' Percent Complete
                    ' Remaining time is sent only after more than 10 seconds have elapsed and when
                    ' the batch produced an estimate other than −1.
                    If reader(5) > 10 AndAlso reader(6) > -1 Then
                        worker.ReportProgress(3, reader(6).ToString) ' Remaining Time Seconds
                    End If
                    ' Shown as schema.object followed by two spaces and the object type.
                    worker.ReportProgress(4, reader(1).ToString & "." & reader(0).ToString & "  " & reader(2).ToString) ' Object Name & type_desc
                    worker.ReportProgress(5, reader(7).ToString) ' Command
                End If
                ' The reader is closed on every pass so the same connection can run the next
                ' command.
                reader.Close()
                If Not worker.CancellationPending Then
                    ' The pause is skipped once cancellation is pending, so the loop ends at once.
                    Thread.Sleep(400)
                End If
            Loop

            connection.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    Public Class CurrentState
    End Class

End Class
