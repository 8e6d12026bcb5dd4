Namespace Global.DatabaseHealthComponents

    ''' <summary>
    ''' The server connect dialog (ConnectToDatabase) used by a caller that saves the result
    ''' itself: it stores nothing, and hands back the connect string and the details entered.
    ''' previousServers holds the servers connected before, offered as completions.
    ''' </summary>
    Public Class ConnectToSqlServer
        Inherits Global.DatabaseHealth2.ConnectToDatabase

        ''' <summary>
        ''' Wraps the inherited connect dialog so a caller can preset the server, authentication
        ''' type and user name, show the dialog, then read back what was entered. The setters only
        ''' fill private fields, and the Load handler copies those into the controls, so they must
        ''' be called before ShowDialog. The server history is kept as one "|"-joined settings
        ''' value. LoadHistoryList splits it into previousServers, Load offers those names as
        ''' completions in the server box, and SaveHistoryList writes the list back without
        ''' duplicates.
        ''' </summary>
        Public previousServers As New List(Of String)
        Private m_instance As String = ""
        Private m_authType As Integer = 0
        Private m_userName As String = ""

        Public Overloads Function ShowDialog() As DialogResult
            ' The instance from SetInstanceName, or "" if none was set, goes to the base dialog's
            ' two-argument ShowDialog along with "Connect".
            Return ShowDialog("Connect", m_instance)
        End Function

        Private Sub ConnectToSqlServer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            AuthTypeDropdown.SelectedIndex = m_authType
            UserNameTextbox.Text = m_userName
            DBName.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            DBName.AutoCompleteSource = AutoCompleteSource.CustomSource
            DBName.AutoCompleteCustomSource.AddRange(previousServers.ToArray())
        End Sub

        Public Sub LoadHistoryList(ByVal settings As Global.DatabaseHealth2.MyXmlSettingsFile)
            previousServers.Clear()
            ' Empty pieces are skipped, so an unset value adds nothing, and "a||b" gives two
            ' servers.
            For Each server As String In Split(settings.GetValue("ConnectHistory", ""), "|")
                If server.Length > 0 Then previousServers.Add(server)
            Next
        End Sub

        Public Sub SaveHistoryList(ByVal settings As Global.DatabaseHealth2.MyXmlSettingsFile)
            ' Distinct keeps the first of each name and compares case-sensitively, so "A|a" stays
            ' two entries.
            settings.SetValue("ConnectHistory", String.Join("|", previousServers.Distinct()))
        End Sub

        Public Sub SetInstanceName(ByVal instanceName As String)
            m_instance = instanceName
        End Sub

        Public Sub SetAuthType(ByVal authType As Integer)
            ' Any value other than 1 becomes 0, so the dropdown index set on load is always 0 or
            ' 1.
            m_authType = If(authType = 1, 1, 0)
        End Sub

        Public Sub SetUserName(ByVal userName As String)
            m_userName = userName
        End Sub

        Public Function GetConnectString() As String
            Return m_returnVal
        End Function

        Public Function GetEdition() As String
            Return m_edition
        End Function

        ''' <summary>
        ''' The dialog has no database field, so an Azure entry connects to master.
        ''' </summary>
        Public Function GetDatabaseName() As String
            Return "master"
        End Function

        Public Function GetServerName() As String
            Return DBName.Text
        End Function

        Public Function GetAuthType() As Integer
            Return AuthTypeDropdown.SelectedIndex
        End Function

        Public Function GetUserName() As String
            Return UserNameTextbox.Text
        End Function

        Public Function GetPassword() As String
            Return PasswordTextbox.Text
        End Function
    End Class

End Namespace
