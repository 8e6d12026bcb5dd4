''' <summary>
''' A dialog that lists the enabled SQL Agent operators and the enabled jobs whose email
''' notification level is not 1, 2 or 3. It then points those jobs' email, net send and page
''' notifications at the chosen operator. Callers open it through ShowDialog, which stores the
''' Database that every query here uses. On load, operators are read first, and jobs are read only
''' when at least one operator exists; if either list comes back empty, the dialog closes. OK runs a
''' T-SQL batch that walks the same job filter with a cursor and calls sp_update_job once per job.
''' </summary>
Public Class FixJobsWithoutOperators

    Dim database As Database

    ''' <summary>
    ''' Shadows the base ShowDialog so the database field is set before Load fires, because Load
    ''' queries it at once.
    ''' </summary>
    Public Shadows Function ShowDialog(ByRef database As Database) As System.Windows.Forms.DialogResult
        Me.database = database
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Entries have the form "name --- email" from loadOperators; for "Ops --- " (empty email
        ' via ISNULL), end_pos is 3 and the name becomes "Ops".
        Dim operator_name As String = OperatorListBox.SelectedItems(0).ToString()

        Dim end_pos As Integer = operator_name.IndexOf(" --- ")
        ' Continues only when the separator sits past index 1; otherwise the click does nothing
        ' and the dialog stays open.
        If end_pos > 1 Then
            operator_name = operator_name.Substring(0, end_pos)
            MsgBox("Updating notification to " & operator_name)

            ' Set the failure notification of each job to operator_name
            Dim code As XElement = <code></code>
            ' The cursor uses the same filter as loadJobsList. The name is quoted again with
            ' REPLACE because it is spliced into a second string literal inside @tsql.
            code.Add(<![CDATA[
DECLARE @OperatorName as NVARCHAR(1000) = '<<<USERNAME>>>';
DECLARE @JobName as NVARCHAR(50);
DECLARE @jobID as UNIQUEIDENTIFIER;
 
DECLARE @JobCursor as CURSOR;
 
SET @JobCursor = CURSOR FOR
  SELECT j.job_id, j.[name]
          FROM [msdb].[dbo].[sysjobs] j
          LEFT JOIN [msdb].[dbo].[sysoperators] o ON j.[notify_email_operator_id] = o.[id]
         WHERE j.[enabled] = 1
           AND j.[notify_level_email] NOT IN (1, 2, 3)
           and j.[name] NOT LIKE 'DBHealthMonitor';
 
OPEN @JobCursor;
FETCH NEXT FROM @JobCursor INTO @jobid, @JobName;
 
WHILE @@FETCH_STATUS = 0
BEGIN
	DECLARE @tsql AS NVARCHAR(MAX);
	SET @tsql = 'EXEC msdb.dbo.sp_update_job @job_id=N''' + cast(@jobID as varchar(1000)) + ''', @notify_level_email=2, @notify_level_netsend=2, @notify_level_page=2, @notify_email_operator_name=N''' + REPLACE(@OperatorName, '''', '''''') + ''';' 
	EXEC sp_executesql @tsql;
	FETCH NEXT FROM @JobCursor INTO @jobid, @JobName;
END
 
CLOSE @JobCursor;
DEALLOCATE @JobCursor;
        ]]>)
            Dim sql = code.Value
            ' Doubles single quotes so the name fits inside the '<<<USERNAME>>>' literal; for
            ' example, O'Neil becomes O''Neil.
            sql = sql.Replace("<<<USERNAME>>>", operator_name.Replace("'", "''"))
            database.ExecuteNonQuery(sql, 30)
            MsgBox("Update complete.")
            ' A result of OK tells the caller of ShowDialog that the update batch ran.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        End If

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FixJobsWithoutOperators_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Jobs are queried only when operators were found; with none, loadOperators has already
        ' called Close.
        loadOperators()
        If OperatorListBox.Items.Count > 0 Then
            loadJobsList()
        End If

    End Sub

    Private Sub loadJobsList()
        Dim code As XElement = <code></code>
        code.Add(<![CDATA[
          SELECT j.[name] 
          FROM [msdb].[dbo].[sysjobs] j
          LEFT JOIN [msdb].[dbo].[sysoperators] o ON j.[notify_email_operator_id] = o.[id]
         WHERE j.[enabled] = 1
           AND j.[notify_level_email] NOT IN (1, 2, 3)
           and j.[name] NOT LIKE 'DBHealthMonitor';
        --DatabaseHealth
        ]]>)
        Dim sql = code.Value
        ' Opens a separate non-pooled connection to msdb built from the Database's data source
        ' string.
        Using conn As New System.Data.SqlClient.SqlConnection(database.getDataSource & ";App=Database Health Monitor;database=" & "msdb" & ";Pooling=false;")
            conn.Open()

            Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, conn)

            Dim q As New Query
            Using reader As SqlClient.SqlDataReader = q.WrapExecuteReader(sqlCommand, 90)
                While (reader.Read())
                    JobsListBox.Items.Add(reader(0))
                End While
                reader.Close()
            End Using
            conn.Close()
        End Using
        ' An empty job list means there is nothing to change, so the dialog closes immediately.
        If JobsListBox.Items.Count = 0 Then
            MsgBox("No jobs without failure notification. No need to run this.")
            Me.Close()
        End If
    End Sub

    Private Sub loadOperators()
        Dim code As XElement = <code></code>
        code.Add(<![CDATA[
        SELECT name + ' --- ' + ISNULL(email_address, '') as Operator FROM msdb.dbo.sysoperators where enabled = 1;
        --DatabaseHealth
        ]]>)
        Dim sql = code.Value
        Using conn As New System.Data.SqlClient.SqlConnection(database.getDataSource & ";App=Database Health Monitor;database=" & "msdb" & ";Pooling=false;")
            conn.Open()

            Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, conn)

            Dim q As New Query
            Using reader As SqlClient.SqlDataReader = q.WrapExecuteReader(sqlCommand, 90)
                While (reader.Read())
                    OperatorListBox.Items.Add(reader(0))
                End While
                reader.Close()
            End Using
            conn.Close()
        End Using
        If OperatorListBox.Items.Count > 0 Then
            ' Preselects the first operator so OK has a selection to read by default.
            OperatorListBox.SelectedIndex = 0
        Else
            MsgBox("No operators found. Please add an operator accessing this feature")
            Me.Close()
        End If
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub
End Class
