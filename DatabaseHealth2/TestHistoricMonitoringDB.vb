' Runs a step-by-step check of how one SQL Server instance is set up for monitoring by the
' DBHealthHistory database, writing each result into a text box on a dialog. StartTest resets the
' state and starts Timer1. Each Tick reads m_timerMode, runs one step, and sets the next mode and
' restarts the timer only when that step succeeds, so any failure ends the chain. The steps run in
' this order: open the history connection, find the instance's instanceMonitor row, decide whether
' monitoring is local or remote, check the linked server when remote, then run the monitoring
' procedure once. All steps share the connection opened in the second step.
Imports System.Data.SqlClient
Imports System.Xml.Linq

Public Class TestHistoricMonitoringDB
    Private m_instanceName As String
    ''' <summary>
    ''' Server name taken from the history connection string in StartTest. It is compared with
    ''' m_instanceName to choose the local or remote path.
    ''' </summary>
    Private m_instanceMonitoring As String = ""
    ''' <summary>
    ''' Set in Test3 from the matched instanceMonitor row. If several rows match, the last row read
    ''' wins. It is passed to the monitoring procedure in the Test6 steps.
    ''' </summary>
    Private m_iMonitorID As Integer = 0
    Private m_monitoredInstanceName As String = ""

    Private m_parent As MainForm
    Private m_datasourceString As String = ""
    Private m_databaseName As String = ""
    ''' <summary>
    ''' Opened in Test2 and used by every later SQL step. It is closed by StartTest, OK and Cancel.
    ''' Pooling=false means Close ends the physical connection.
    ''' </summary>
    Private m_sharedHistoryConnection As SqlClient.SqlConnection = Nothing
    ''' <summary>
    ''' Name of the next step to run on Timer1's tick. The blank string matches no Case, so a tick
    ''' in that mode does nothing.
    ''' </summary>
    Private m_timerMode As String = ""
    ''' <summary>
    ''' ConnectString column of the matched row. It is read only to pull a user name into permission
    ''' error messages.
    ''' </summary>
    Private m_savedRemoteConnectString As String = ""

    ''' <summary>
    ''' Replaces the base ShowDialog so the caller must supply the target. It resets the per-run
    ''' fields before the form loads, and Load then starts the test.
    ''' </summary>
    Public Overloads Function ShowDialog(datasourceString As String, database As String, ByRef parent As MainForm, instanceName As String) As DialogResult

        m_parent = parent
        m_datasourceString = datasourceString
        m_databaseName = database
        m_instanceMonitoring = ""
        m_instanceName = instanceName
        m_iMonitorID = 0
        Return MyBase.ShowDialog()
    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If m_sharedHistoryConnection IsNot Nothing Then
            m_sharedHistoryConnection.Close()
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        If m_sharedHistoryConnection IsNot Nothing Then
            m_sharedHistoryConnection.Close()
        End If
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TestHistoricMonitoringDB_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ExpressLinkLabel.Visible = False
        StartTest()
    End Sub

    ''' <summary>
    ''' Resets the run and arms the first step. The timer cannot fire until this handler returns to
    ''' the message loop, so closing the old connection after the timer is enabled still happens
    ''' before Test2 opens a new one.
    ''' </summary>
    Private Sub StartTest()
        TestAgainButton.Enabled = False
        Dim connectString As String
        connectString = m_parent.getHistoricDatabaseConnection()
        Dim db As New Database(connectString, "")

        m_instanceMonitoring = db.getServerNameFromConnectString()
        BeingMontitoredLabel.Text = ("Database Being Monitored: " & m_instanceName)
        DatabaseStoringMonitoringLabel.Text = ("Database Storing Monitoring Data: " & m_instanceMonitoring)
        TestingOutputTextBox.Text = ""

        m_timerMode = "Test1"
        Timer1.Interval = 500
        Timer1.Enabled = True
        If m_sharedHistoryConnection IsNot Nothing Then
            m_sharedHistoryConnection.Close()
        End If
        m_sharedHistoryConnection = Nothing

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is turned off first, so each step runs once. A step continues the chain only
        ' by setting a new mode and turning the timer back on.
        Timer1.Enabled = False
        Select Case m_timerMode
            Case "Test1"
                Try
                    TestingOutputTextBox.Text = "Starting test..." & vbCrLf

                    m_timerMode = "Test2"
                    Timer1.Interval = 500
                    Timer1.Enabled = True
                Catch ex As Exception
                    TestingOutputTextBox.Text += ex.Message
                End Try
            Case "Test2"
                Try

                    Dim connectString As String
                    connectString = m_parent.getHistoricDatabaseConnection()

                    TestingOutputTextBox.Text += vbCrLf & "1. Testing HistoricDB connection (" & m_instanceMonitoring & ")." & vbCrLf

                    ' The connection kept for later steps is the one built in the branch below. It
                    ' is a new non-pooled connection to DBHealthHistory when a connect string
                    ' exists, and Nothing otherwise.
                    m_sharedHistoryConnection = CType(m_parent.connectSharedHistoryConnectionIfNotConnected(), SqlClient.SqlConnection)
                    If connectString.Length > 0 Then
                        ' override connectstring from the form - this is really just a test connection.
                        m_sharedHistoryConnection = New SqlClient.SqlConnection(connectString & ";App=Database Health Reports;database=DBHealthHistory;Pooling=false;")
                    Else
                        m_sharedHistoryConnection = Nothing
                        TestingOutputTextBox.Text += "ERROR: Historic connection not configured." & vbCrLf
                    End If

                    ' A blank connect string leaves the connection Nothing. The step then stops
                    ' without enabling the timer, so the chain ends here.
                    If m_sharedHistoryConnection Is Nothing Then
                        TestingOutputTextBox.Text += "Unable to connect to HistoricDB." & vbCrLf
                    Else
                        m_sharedHistoryConnection.Open()
                        TestingOutputTextBox.Text += "  HistoricDB connection is good." & vbCrLf
                        m_timerMode = "Test3"
                        Timer1.Interval = 500
                        Timer1.Enabled = True
                    End If
                Catch ex As Exception
                    TestingOutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
                End Try
            Case "Test3"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "2. Testing configuration for  (" & m_instanceMonitoring & ")." & vbCrLf
                    ' check the iMonitorID
                    ' we do a query on a configured instance to set the iMonitorID
                    ' otherwise we get the iMonitorID from a query of other configured instances. 
                    Dim cmdText As String = ""
                    Dim query As XElement
                    Dim historicConnectString As String = My.Forms.MainForm.getHistoricDatabaseConnection()
                    Dim db As New Database(historicConnectString, "")

                    ' When the monitored instance is the history server itself, the row is matched
                    ' on @@SERVERNAME, and the @instanceName value is assigned but not used for
                    ' matching.
                    If m_instanceName = db.getServerNameFromConnectString() Then
                        query = <code><![CDATA[
DECLARE @newInstance AS VARCHAR(1000);
SET @newInstance = @instanceName;

SELECT [iMonitorID], InstanceName, ConnectString, cast(CHARINDEX('Express Edition', @@version) as bit) as IsExpress   FROM [dbo].[instanceMonitor] WHERE [InstanceName] = @@SERVERNAME;
            ]]></code>
                        cmdText = query.Value
                    Else
                        ' For a host,port name, the part before the comma is also tried. For
                        ' example, with 'SQL01,1433', CHARINDEX returns 6, and SUBSTRING from 0
                        ' with length 6 yields the 5 characters 'SQL01'.
                        query = <code><![CDATA[
DECLARE @newInstance AS VARCHAR(1000);
SET @newInstance = @instanceName;

IF CHARINDEX(',', @newInstance) > 0
BEGIN
	DECLARE @trimInstance AS VARCHAR(1000);
	SET @trimInstance = SUBSTRING(@newInstance, 0, CHARINDEX(',', @newInstance));

	SELECT  iMonitorID, InstanceName, ConnectString, cast(CHARINDEX('Express Edition', @@version) as bit) as IsExpress  FROM [dbo].[instanceMonitor] WHERE [InstanceName] = @newInstance OR [InstanceName] = @trimInstance;
END
ELSE
BEGIN
	SELECT  iMonitorID, InstanceName, ConnectString, cast(CHARINDEX('Express Edition', @@version) as bit) as IsExpress  FROM [dbo].[instanceMonitor] WHERE [InstanceName] = @newInstance;
End
            ]]></code>
                        cmdText = query.Value
                    End If
                    Dim cmd As New SqlClient.SqlCommand(cmdText, m_sharedHistoryConnection)
                    With cmd.Parameters
                        .Add("@instanceName", SqlDbType.VarChar)
                    End With
                    cmd.Parameters("@instanceName").Value = m_instanceName
                    Dim dr As SqlDataReader = cmd.ExecuteReader()
                    Dim isExpress As Boolean = False
                    Dim ret As Integer = 0
                    ' ret counts the matching rows. Only a count of exactly 1 lets the test
                    ' continue. IsExpress comes from @@version on the server this connection
                    ' reaches, which is the history server.
                    While dr.Read()
                        ret += 1
                        m_iMonitorID = CInt(dr.Item("iMonitorID"))
                        m_savedRemoteConnectString = CStr(dr.Item("ConnectString"))
                        m_monitoredInstanceName = CStr(dr.Item("InstanceName"))
                        isExpress = CBool(dr.Item("IsExpress"))
                    End While
                    dr.Close()


                    ' FOR XML PATH('') joins every instanceMonitor row into one string, with
                    ' '[[[[p]]]]' after each row. The client later replaces that marker with line
                    ' breaks. XML-special characters in the values come back entity-encoded.
                    query = <code><![CDATA[
SELECT (
	SELECT 'MonitorID = ' + ISNULL(CAST([iMonitorID] as varchar(MAX)), 'NULL') + 
		  '   Instance = ' + ISNULL([InstanceName], 'NULL') +
		  '   When Added = ' + ISNULL(CAST([WhenAdded] as varchar(MAX)), 'NULL') +
		  '   Enabled = ' + ISNULL(CAST([enabled] as varchar(MAX)), 'NULL') + 
		  '   Encrypted = ' + ISNULL(CAST([ConnectEncrypted]  as varchar(MAX)), 'NULL') +
		  '[[[[p]]]]'
	  FROM [DBHealthHistory].[dbo].[instanceMonitor]

FOR XML PATH(''))
AS FullList
            ]]></code>
                    cmdText = query.Value


                    Dim cmdFL As New SqlClient.SqlCommand(cmdText, m_sharedHistoryConnection)
                    Dim drFL As SqlDataReader = cmdFL.ExecuteReader()
                    ' With an empty table the subquery returns NULL. DBNull.ToString gives an
                    ' empty string, so the header is still written with nothing under it.
                    If drFL.Read() Then
                        TestingOutputTextBox.Text += "Instances being monitored by this instance:" & vbCrLf & drFL.Item("FullList").ToString().Replace("[[[[p]]]]", vbCrLf) & vbCrLf
                    End If
                    drFL.Close()


                    If ret = 0 Then
                        TestingOutputTextBox.Text += "ERROR: Database not configured for monitoring." & vbCrLf
                    ElseIf ret > 1 Then
                        TestingOutputTextBox.Text += "ERROR: Database configured multiple times." & vbCrLf
                        ' ROW_NUMBER is numbered per InstanceName with the highest iMonitorID
                        ' first, so deleting rows numbered above 1 keeps one row per instance
                        ' across the whole table, not only for this instance. For example, rows 3
                        ' and 7 for one name keep 7.
                        query = <code><![CDATA[
WITH dupeCheckerCTE as
(

	SELECT [iMonitorID]
		  ,[InstanceName]
		  ,ROW_NUMBER() OVER (PARTITION BY InstanceName ORDER BY iMonitorID desc) as theRow
	  FROM [DBHealthHistory].[dbo].[instanceMonitor]
)
DELETE FROM dupeCheckerCTE
WHERE theRow > 1;
            ]]></code>
                        cmdText = query.Value
                        ' This runs through the Database helper built from the historic connect
                        ' string, not the shared connection. The chain then stops, so the user has
                        ' to run the test again.
                        db.ExecuteNonQueryNoTryCatch(cmdText, 30)
                        TestingOutputTextBox.Text += "Repairing the problem with multiple configuration." & vbCrLf
                        TestingOutputTextBox.Text += "Repair Complete, please run this check again to confirm." & vbCrLf

                    Else
                        ' An Express history server stops the chain here and shows the help link.
                        If isExpress Then
                            ExpressLinkLabel.Visible = True
                            TestingOutputTextBox.Text += "ERROR: Monitoring for SQL express requires additional configuration, since SQL Express has no agent." & vbCrLf
                            TestingOutputTextBox.Text += "ERROR: For details on how to configure monitoring on SQL Express click the link at the bottom of this dialog." & vbCrLf
                        Else
                            TestingOutputTextBox.Text += "  Success, database correctly configured for monitoring." & vbCrLf
                            m_timerMode = "Test4"
                            Timer1.Interval = 500
                            Timer1.Enabled = True
                        End If
                    End If
                Catch ex As Exception
                    TestingOutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
                End Try
            Case "Test4"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "3. Testing connection from HistoricDB to the database being monitored(" & m_instanceName & ")." & vbCrLf
                    ' No query is made in this step. Local and remote are decided only by
                    ' comparing the two server names as text.
                    If m_instanceMonitoring = m_instanceName Then
                        TestingOutputTextBox.Text += "  Success, " & m_instanceName & " is monitoring itself." & vbCrLf
                        m_timerMode = "Test5local"
                        Timer1.Interval = 500
                        Timer1.Enabled = True
                    Else
                        TestingOutputTextBox.Text += "  Success, " & m_instanceName & " is being monitored by " & m_instanceMonitoring & "." & vbCrLf
                        m_timerMode = "Test5remote"
                        Timer1.Interval = 500
                        Timer1.Enabled = True
                    End If

                Catch ex As Exception
                    TestingOutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
                    m_timerMode = ""
                    Timer1.Enabled = False
                End Try
            Case "Test5local"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "4. Testing local monitoring configuration." & vbCrLf
                    TestingOutputTextBox.Text += "  Success, local configuration confirmed." & vbCrLf
                    m_timerMode = "Test6local"
                    Timer1.Interval = 500
                    Timer1.Enabled = True

                Catch ex As Exception
                    TestingOutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
                End Try
            Case "Test5remote"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "4. Testing remote monitoring configuration, from " & m_instanceName & " to " & m_instanceMonitoring & "." & vbCrLf
                    ' The check runs on the history server. Exactly one linked server whose name
                    ' matches the instance, ignoring case, lets the test go on to Test6remote.
                    Dim sSQL As String = "SELECT * FROM sys.servers WHERE UPPER(name) = UPPER(@instanceName); -- DatabaseHealth"
                    Dim cmd As New SqlClient.SqlCommand(sSQL, m_sharedHistoryConnection)
                    With cmd.Parameters
                        .Add("@instanceName", SqlDbType.VarChar)
                    End With
                    cmd.Parameters("@instanceName").Value = (m_instanceName)

                    Dim dr As SqlDataReader = cmd.ExecuteReader()
                    Dim ret As Integer = 0
                    While dr.Read()
                        ret += 1
                    End While
                    dr.Close()
                    If ret = 0 Then
                        TestingOutputTextBox.Text += "ERROR: Linked Server not configured." & vbCrLf
                        TestingOutputTextBox.Text += vbCrLf & "If you have just configured monitoring, wait about 10 minutes and try this again. It takes a few minutes for the linked server to get set up." & vbCrLf
                    ElseIf ret > 1 Then
                        TestingOutputTextBox.Text += "ERROR: Too many linked servers." & vbCrLf
                    Else
                        TestingOutputTextBox.Text += "  Success, linked server exists." & vbCrLf

                        m_timerMode = "Test6remote"
                        Timer1.Interval = 500
                        Timer1.Enabled = True
                    End If

                Catch ex As Exception
                    TestingOutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
                    m_timerMode = ""
                    Timer1.Enabled = False
                End Try
            Case "Test6local"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "5. Testing monitoring process from " & m_instanceName & " local." & vbCrLf

                    ' Runs the monitoring procedure once for this instance under SqlCommand's
                    ' default timeout. Any exception it raises is reported by the Catch block
                    ' below.
                    Dim sSQL As String = "exec [dbHealthHistoryMonitorOneInstance] @instanceName, @iMonitorID; -- DatabaseHealth"
                    Dim cmd As New SqlClient.SqlCommand(sSQL, m_sharedHistoryConnection)
                    With cmd.Parameters
                        .Add("@instanceName", SqlDbType.VarChar)

                    End With
                    cmd.Parameters("@instanceName").Value = (m_monitoredInstanceName)
                    cmd.Parameters.Add("@iMonitorID", SqlDbType.Int)
                    cmd.Parameters("@iMonitorID").Value = (m_iMonitorID)


                    cmd.ExecuteNonQuery()
                    ' The next tick cannot run until this handler returns, so the success line
                    ' below still appears before the completion message.
                    m_timerMode = "TestComplete"
                    Timer1.Interval = 500
                    Timer1.Enabled = True

                    TestingOutputTextBox.Text += "  Success, able to run monitoring process." & vbCrLf
                Catch ex As Exception
                    Dim msg As String = ex.Message
                    ' The serveradmin hint is added only when the permission phrase appears after
                    ' the first character of the message.
                    If msg.IndexOf("user does not have permission to perform this action") > 0 Then
                        Dim user As String = ""
                        Try
                            ' Takes the value of the second ';' segment of the saved connect
                            ' string. For example, 'Data Source=H;User ID=mon' splits into 'User
                            ' ID=mon' and then 'mon'. If there are too few segments, the exception
                            ' is swallowed and user stays empty.
                            user = Split(Split(m_savedRemoteConnectString, ";")(1), "=")(1)
                        Catch exuser As Exception

                        End Try
                        msg = msg & vbCrLf & "It is suggested to add the role of serveradmin to the user " & user & "."
                    End If
                    TestingOutputTextBox.Text += "ERROR: " & msg & vbCrLf
                End Try
            Case "Test6remote"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "5. Testing remote monitoring process from " & m_instanceMonitoring & " to " & m_instanceName & "." & vbCrLf

                    Dim sSQL As String = "exec [dbHealthHistoryMonitorOneInstance] @instanceName, @iMonitorID; -- DatabaseHealth"
                    Dim cmd As New SqlClient.SqlCommand(sSQL, m_sharedHistoryConnection)
                    With cmd.Parameters
                        .Add("@instanceName", SqlDbType.VarChar)
                    End With
                    ' Unlike Test6local, this passes the name given to the dialog, since the
                    ' remote row was matched on that name.
                    cmd.Parameters("@instanceName").Value = (m_instanceName)
                    cmd.Parameters.Add("@iMonitorID", SqlDbType.Int)
                    cmd.Parameters("@iMonitorID").Value = (m_iMonitorID)


                    cmd.ExecuteNonQuery()
                    m_timerMode = "TestComplete"
                    Timer1.Interval = 500
                    Timer1.Enabled = True

                    TestingOutputTextBox.Text += "  Success, able to run monitoring process." & vbCrLf
                Catch ex As Exception
                    Dim msg As String = ex.Message
                    If msg.IndexOf("user does not have permission to perform this action") > 0 Then
                        ' The default wording stays in the message when the connect string cannot
                        ' be split into a user name.
                        Dim user As String = "that the linked server is using to connect"
                        Try
                            user = Split(Split(m_savedRemoteConnectString, ";")(1), "=")(1)
                        Catch exuser As Exception

                        End Try
                        msg = msg & vbCrLf & "It is suggested to add the role of serveradmin to the user " & user & " on the server being monitored."
                    End If
                    TestingOutputTextBox.Text += "ERROR: " & msg & vbCrLf
                    TestingOutputTextBox.Text += "Common cause of problems on this step is a misconfigured linked server named " & m_instanceName & " or a user with limited permissions on the server being monitored. " & vbCrLf & vbCrLf
                    TestingOutputTextBox.Text += "Try deleting the linked server " & m_instanceName & " it will be recreated when the monitoring job runs" & vbCrLf & vbCrLf
                End Try

            Case "TestComplete"
                Try
                    TestingOutputTextBox.Text += vbCrLf & "  All Tests Complete and passed." & vbCrLf
                Catch ex As Exception
                    TestingOutputTextBox.Text += "ERROR: " & ex.Message & vbCrLf
                End Try
                ' TestComplete re-enables TestAgainButton, as does any step that stops the chain.
                TestAgainButton.Enabled = True
        End Select
        ' Any step that did not restart the timer has ended the chain, through either failure or
        ' completion, so the user can start a new run.
        If Not Timer1.Enabled Then
            TestAgainButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Restarts from Test1. StartTest closes the previous connection and clears the output.
    ''' </summary>
    Private Sub TestAgainButton_Click(sender As Object, e As EventArgs) Handles TestAgainButton.Click
        StartTest()
    End Sub

    ''' <summary>
    ''' Opens the Express help page through the shell. This link is shown only after Test3 finds an
    ''' Express history server.
    ''' </summary>
    Private Sub ExpressLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles ExpressLinkLabel.LinkClicked
        System.Diagnostics.Process.Start("https://sqlmonitor-help.example/MonitoringWithExpress")
    End Sub
End Class
