''' <summary>
''' Shows details about one SQL Server session in a modal dialog. The caller passes a connection
''' string, a database name and a session id through the ShowDialog overload, which stores them in
''' fields before the form loads. The Load handler opens a connection and runs a parameterized
''' session-info query followed by DBCC INPUTBUFFER, then fills the labels and the query text box
''' from the results. The link handlers open help pages; the last-wait link appends its own text to
''' the page path. The kill button uses the same stored fields to end the session and then closes
''' the dialog with OK.
''' </summary>
Public Class ConnectionAdvisor
    ''' <summary>
    ''' These three fields are set only by the ShowDialog overload and read by Load and the kill
    ''' button, so showing the form through the base ShowDialog leaves them as empty strings.
    ''' </summary>
    Dim m_datasourceString As String = ""
    Dim m_databaseName As String = ""
    Dim m_spid As String = ""

    ''' <summary>
    ''' The fields must be stored before MyBase.ShowDialog, because that call raises Load, which
    ''' reads them straight away.
    ''' </summary>
    Overloads Function ShowDialog(ByVal datasourceString As String, ByVal database As String, ByVal spid As String) As DialogResult
        m_datasourceString = datasourceString
        m_databaseName = database
        m_spid = spid
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ConnectionAdvisor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SpidLabel.Text = "SPID: " & m_spid.ToString
        QueryText.Text = ""

        ' With Pooling=false, the Close in the Finally block ends the physical connection instead
        ' of returning it to a pool. Open sits outside the Try, so if Open fails, the Finally
        ' block does not run.
        Dim sqlConnectionObject As SqlClient.SqlConnection = New SqlClient.SqlConnection(m_datasourceString & ";App=Database Health Monitor;database=" & m_databaseName & ";Pooling=false;")
        sqlConnectionObject.Open()
        Try

        Dim sqlCommandObject As SqlClient.SqlCommand = New SqlClient.SqlCommand(My.Resources.tsqlSpidInfo, sqlConnectionObject)
        ' The spid string is assigned to an Int parameter and converted when the command executes,
        ' so a non-numeric spid fails at that point.
        sqlCommandObject.Parameters.Add("@SpidToFind", SqlDbType.Int)
        sqlCommandObject.Parameters.Item("@SpidToFind").Value = m_spid

        Dim inputBufferCommandObject As SqlClient.SqlCommand = New SqlClient.SqlCommand("DBCC INPUTBUFFER(@SpidToFind);", sqlConnectionObject)
        inputBufferCommandObject.Parameters.Add("@SpidToFind", SqlDbType.Int)
        inputBufferCommandObject.Parameters.Item("@SpidToFind").Value = m_spid

        QueryText.Text = ""

        Dim queryObject As New Query()

        Dim sqlReader As SqlClient.SqlDataReader = queryObject.WrapExecuteReader(sqlCommandObject, 90)
        ' If no row comes back, the session no longer exists. The Else branch hides every detail
        ' control and reuses StartTimeLabel to show a message.
        If sqlReader.Read Then
            QueryText.Text = sqlReader.Item("SQLStatement")
            If QueryText.Text.Length = 0 Then
                QueryText.Text = "SQL Statement is no longer available for this session."
            End If
            StartTimeLabel.Text = "Connected Since: " & sqlReader.Item("start_time").ToString
            LastWaitLinkLabel.Text = sqlReader.Item("last_wait_type")
            StatusLabel.Text = "Status: " + sqlReader.Item("status")
            HostNameLabel.Text = "Host Name: " + sqlReader.Item("host_name")
            LoginNameLabel.Text = "Login Name: " + sqlReader.Item("login_name")
            ' A BlockedBy value of 0 means no other session is blocking this one.
            If sqlReader.Item("BlockedBy") = 0 Then
                BlockedByLabel.Text = "Blocked by: Not Blocked"
            Else
                BlockedByLabel.Text = "Blocked by: " + sqlReader.Item("BlockedBy")
            End If
            IOReadsLabel.Text = "Last I/O Reads: " & sqlReader.Item("IOReads").ToString
            IOWritesLabel.Text = "Last I/O Writes: " & sqlReader.Item("IOWrites").ToString
            ConnectionIOReadsLabel.Text = "Connection I/O Reads: " & sqlReader.Item("ConnectionReads").ToString
            ConnectionIOWritesLabel.Text = "Connection I/O Writes: " & sqlReader.Item("ConnectionWrites").ToString

            QueryText.Visible = True
            LastWaitLinkLabel.Visible = True
            LastWaitLabel.Visible = True
            StatusLabel.Visible = True
            HostNameLabel.Visible = True
            LoginNameLabel.Visible = True
            BlockedByLabel.Visible = True
            IOReadsLabel.Visible = True
            IOWritesLabel.Visible = True
            ConnectionIOReadsLabel.Visible = True
            ConnectionIOWritesLabel.Visible = True
            LastQueryLabel.Visible = True
        Else
            StartTimeLabel.Text = "No session data available for this SPID"
            QueryText.Visible = False
            LastWaitLabel.Visible = False
            LastWaitLinkLabel.Visible = False
            StatusLabel.Visible = False
            HostNameLabel.Visible = False
            LoginNameLabel.Visible = False
            BlockedByLabel.Visible = False
            IOReadsLabel.Visible = False
            IOWritesLabel.Visible = False
            ConnectionIOReadsLabel.Visible = False
            ConnectionIOWritesLabel.Visible = False
            LastQueryLabel.Visible = False
        End If
        ' The reader is closed before the input-buffer command runs on the same connection.
        sqlReader.Close()

        ' When the input buffer returns non-empty EventInfo, it replaces the statement text from
        ' the first query. Any error here is caught and ignored, so the text and labels from the
        ' first query stay as they are.
        Try
            Dim inputBufferSqlReader As SqlClient.SqlDataReader = queryObject.WrapExecuteReader(inputBufferCommandObject, 90)
            If inputBufferSqlReader.Read Then
                If Len(inputBufferSqlReader.Item("EventInfo")) > 0 Then QueryText.Text = inputBufferSqlReader.Item("EventInfo")
            End If
            inputBufferSqlReader.Close()
        Catch ex As Exception

        End Try

        ' If the first query found no row, QueryText was hidden. This line shows it again when the
        ' input buffer supplied text.
        If QueryText.Text.Length > 0 Then QueryText.Visible = True

        Finally
            sqlConnectionObject.Close()
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://advisor-help.example/Connections-Advisor")
    End Sub

    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox1.Click
        Process.Start("http://advisor-help.example/Connections-Advisor")
    End Sub

    Private Sub LastWaitLinkLabel_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LastWaitLinkLabel.LinkClicked
        ' The label holds the wait type read from the session query, and it becomes the last
        ' segment of the help page path.
        Process.Start("http://advisor-help.example/Waits-Advisor/" & LastWaitLinkLabel.Text)
    End Sub

    Private Sub QueryText_KeyDown(sender As Object, e As KeyEventArgs) Handles QueryText.KeyDown
        Dim kBox As TextBox = DirectCast(sender, TextBox)
        If e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control Then 'CTRL+A (AcceptButton overrides text boxes)
            kBox.SelectAll()
        End If
    End Sub

    Private Sub KillSessionButton_Click(sender As Object, e As EventArgs) Handles KillSessionButton.Click
        ' CInt converts the stored spid string to an integer. After the kill, the dialog returns
        ' OK, the same result the OK button gives.
        If MessageBox.Show("Are you sure you want to kill session #" & m_spid.ToString & "?", "Kill Session", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
            Dim databaseObject As New Database(m_datasourceString, m_databaseName)
            databaseObject.killSpid(CInt(m_spid))

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub QueryText_TextChanged(sender As Object, e As EventArgs) Handles QueryText.TextChanged

    End Sub
End Class
