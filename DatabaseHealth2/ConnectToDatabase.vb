' Collects a SQL Server name and either Windows or SQL Server login, builds a connection string
' from them, and tests it against the master database before accepting it. The caller opens the
' form through the ShowDialog overload, which stores the save type and instance name in fields
' that both the Load and OK handlers read. OK tests the string in three stages: version and
' edition, then a plain login, then a resource query. Any failure shows a message and sets
' DialogResult to None so the form stays open. On success the string goes into m_returnVal and,
' depending on the save type, is encrypted with SimpleAES and written to the settings file before
' the dialog closes with OK.
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Security.Cryptography

Public Class ConnectToDatabase
    ''' <summary>
    ''' Set to the built connection string after a successful OK for every save type, so the caller
    ''' can read it once ShowDialog returns.
    ''' </summary>
    Public m_returnVal As String = ""
    ''' <summary>
    ''' Edition text read from SERVERPROPERTY during the version check.
    ''' </summary>
    Public m_edition As String = ""
    Private m_type As String = ""
    Private m_instanceName As String = ""
    ''' <summary>
    ''' The arguments are stored before showing because Load runs inside MyBase.ShowDialog and reads
    ''' them. The save types acted on are "Normal", "HistoryDB" and "HistoryToDbConnection"; any
    ''' other value writes no key, but the settings file is still saved.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal SaveType As String, Optional ByVal instanceName As String = "") As System.Windows.Forms.DialogResult
        m_type = SaveType
        m_instanceName = instanceName
        Return (MyBase.ShowDialog())
    End Function
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim iPos As Integer
        Dim strServerName As String
        Dim strDBLoginString As String
        strServerName = DBName.Text
        ' A semicolon would split the connection string into extra keywords, so it is rejected;
        ' DialogResult None keeps the modal form open after the click.
        iPos = InStr(strServerName, ";")
        If iPos <> 0 Then
            MsgBox("Invalid Server Name", vbInformation + vbOKOnly, "Unable to connect?")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If Len(strServerName) < 1 Then
            MsgBox("Invalid Server Name", vbInformation + vbOKOnly, "Unable to connect?")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If



        ' Lets "host/instance" be typed as well as "host\instance".
        strServerName = strServerName.Replace("/", "\")


        ' Index 1 means SQL Server authentication; any other index uses Windows integrated
        ' security.
        If AuthTypeDropdown.SelectedIndex = 1 Then
            Dim str As String
            str = PasswordTextbox.Text
            If str.IndexOf(";") >= 0 Then
                ' Quoting keeps a password that contains a semicolon as one value for the
                ' connection-string parser.
                str = """" + str + """"
            End If
            strDBLoginString = "server=" + strServerName + ";user id=" + UserNameTextbox.Text + ";Password=" + str
        Else
            strDBLoginString = "server=" + strServerName + ";Integrated Security=SSPI;Persist Security Info=False"
        End If
        Try
            ' Pooling is off, so each check opens its own physical connection instead of reusing
            ' one already validated.
            Dim DBSQLConn As New SqlConnection(strDBLoginString + ";App=Database Health Monitor;database=master;Pooling=false;")
            DBSQLConn.Open()
            Dim myCommand As New SqlCommand("SELECT SERVERPROPERTY('productversion'), SERVERPROPERTY ('edition')", DBSQLConn)
            Dim myReader As SqlDataReader = myCommand.ExecuteReader()
            Dim sqlVersion As Integer = 0

            If myReader.Read Then
                ' Always call Read before accessing data.
                Dim versionString As String = myReader.Item(0)
                ' Keeps only the major version, so "15.0.2000.5" becomes "15" and converts
                ' implicitly to 15. If no row is read, sqlVersion stays 0 and the next check
                ' refuses the server.
                versionString = versionString.Substring(0, versionString.IndexOf("."))
                sqlVersion = versionString
                m_edition = myReader.Item(1).ToString()
            End If
            myReader.Close()
            DBSQLConn.Close()
            ' Major version 9 is SQL Server 2005, so anything below it is refused.
            If sqlVersion < 9 Then
                MsgBox("SQL Server Too Old.  SQL Server 2005 or newer required.")
                Me.DialogResult = Windows.Forms.DialogResult.None
                Exit Sub

            End If

        Catch ex As Exception
            MsgBox("Failed to connect" & vbCrLf & ex.Message, vbInformation + vbOKOnly, "Unable to connect.")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End Try

        'DBHealthMonitor user is allowed to log into master or not.
        Try
            ' A second login to master; a failure here is reported as a permissions problem rather
            ' than a connection problem.
            Dim DBSQLConn2 As New SqlConnection(strDBLoginString + ";App=Database Health Monitor;database=master;Pooling=false;")
            DBSQLConn2.Open()
            DBSQLConn2.Close()
        Catch ex As Exception
            MsgBox("User does not have needed permissions to login and use database master." & vbCrLf & vbCrLf & ex.Message _
                   , vbInformation + vbOKOnly, "Unable to connect.")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End Try

        'lets query the server to see if user has permissions to master.
        Try
            Using DBSQLConn2 As New SqlConnection(strDBLoginString + ";App=Database Health Monitor;database=master;Pooling=false;")
                DBSQLConn2.Open()
                ' Only whether the tsqlServerInfo query runs without error matters; the row is
                ' read and discarded.
                Dim myCommand As New SqlCommand(My.Resources.tsqlServerInfo, DBSQLConn2)
                Dim myReader As SqlDataReader = myCommand.ExecuteReader()
                myReader.Read()
                myReader.Close()
                DBSQLConn2.Close()
            End Using
        Catch ex As Exception
            MsgBox("User does not have needed permissions.  Missing server role of serveradmin." & vbCrLf & vbCrLf & "(" + ex.Message + ")" _
                   , vbInformation + vbOKOnly, "Unable to connect.")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End Try


        'saving normal

        Dim wrtr As New MyXmlSettingsFile
        Dim str32 As String
        m_returnVal = strDBLoginString
        If m_type = "Normal" Then

            ' The new string is appended with a "|" separator to the names already stored, and the
            ' whole list is encrypted and saved under DatabaseNames.
            str32 = wrtr.getDatabaseNames + "|" + strDBLoginString
            Dim tmpEncrypt32 As New SimpleAES("ENCRYPTION_PASSPHRASE")
            wrtr.SetValue("DatabaseNames", tmpEncrypt32.EncryptData(str32))

        ElseIf m_type = "HistoryDB" Then
            'saving another way.
            Dim tmpEncrypt33 As New SimpleAES("ENCRYPTION_PASSPHRASE")
            ' Each instance gets its own key, formed by adding the instance name to the prefix.
            wrtr.SetValue("DBHealthHistory_" + m_instanceName, tmpEncrypt33.EncryptData(strDBLoginString))

        ElseIf m_type = "HistoryToDbConnection" Then
            ' For this type the string is only returned to the caller and nothing is stored.
            m_returnVal = strDBLoginString
        End If
        wrtr.Save()
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ConnectToDatabase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Controls are reset on every show. For "HistoryToDbConnection", SQL Server authentication
        ' is forced and the server name is locked to the instance passed in.
        AuthTypeDropdown.SelectedIndex = 0
        AuthTypeDropdown.Enabled = True
        PasswordTextbox.Text = ""
        UserNameTextbox.Text = ""
        DBName.Text = m_instanceName
        DBName.Enabled = True
        setTextBoxText()
        If m_type = "HistoryToDbConnection" Then
            AuthTypeDropdown.SelectedIndex = 1
            AuthTypeDropdown.Enabled = False
            DBName.Enabled = False
        Else
            DBName.Focus()
        End If
    End Sub

    Private Sub AuthTypeDropdown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuthTypeDropdown.SelectedIndexChanged
        ' The user name and password controls are enabled only for SQL Server authentication,
        ' including when Load sets the index.
        PasswordTextbox.Enabled = AuthTypeDropdown.SelectedIndex = 1
        UserNameTextbox.Enabled = AuthTypeDropdown.SelectedIndex = 1
        PasswordLabel.Enabled = AuthTypeDropdown.SelectedIndex = 1
        UserNameLabel.Enabled = AuthTypeDropdown.SelectedIndex = 1
    End Sub
    Private Sub setTextBoxText()
        ' The help text depends only on m_type, so it must be set after ShowDialog stores that
        ' field.
        TextBox1.BackColor = Color.Bisque
        If m_type = "HistoryToDbConnection" Then
            TextBox1.Text = "Specify the credentials that the History Database will use to connect to the monitored database.  SQL Server Authentication required." + vbCrLf + "This is the database that is going to be monitored over time."
        ElseIf m_type = "HistoryDB" Then
            TextBox1.Text = "Specify the credentials to connect to the Database Health History Database." + vbCrLf + "These credentials will be used to create or connect to a database on the specified server called DBHealthHistory." + vbCrLf + "All of your SQL Server instances can be monitored from this one database." + vbCrLf + "This will create a database called DBHealthHistory on the server specified."
        Else
            TextBox1.Text = "Please enter your database connection credentials below."
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Any edit to the help box is overwritten with the text for the current save type.
        setTextBoxText()
    End Sub
End Class
