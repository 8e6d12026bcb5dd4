Imports DatabaseHealthComponents
Imports System.Xml

Public Class ServerTests

    ''' <summary>
    ''' A user who fills in the connect dialog with the server's address and a SQL login.
    ''' </summary>
    Private Shared Function ConnectTo(ByVal server As String) As Action(Of Form)
        Return Sub(f As Form)
                   AcceptAsAUser(f)
                   Dim connect = TryCast(f, ConnectToDatabase)
                   If connect IsNot Nothing AndAlso connect.DBName.Text <> server Then
                       connect.DBName.Text = server
                       connect.AuthTypeDropdown.SelectedIndex = 1
                       connect.UserNameTextbox.Text = "sa"
                       connect.PasswordTextbox.Text = "secret"
                       ClickButton(f, "OK_Button")
                   End If
               End Sub
    End Function

    Private Shared Function ServerNode(ByVal main As MainForm) As TreeNode
        Dim servers As TreeNodeCollection = main.Tree.Nodes("ServerHealth").Nodes
        Return If(servers.Count = 0, Nothing, servers(0))
    End Function

    Friend Shared Function ServerMenu(ByVal main As MainForm) As ToolStrip
        Return ServerNode(main).ContextMenuStrip
    End Function

    ''' <summary>
    ''' A step waiting for the server's database nodes; their texts go to databases.
    ''' </summary>
    Friend Shared Function DatabasesShown(ByVal databases As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   If Not TreeShown(main) OrElse ServerNode(main) Is Nothing OrElse ServerNode(main).Nodes.Count < 2 Then Return False
                   databases.Clear()
                   databases.AddRange(ServerNode(main).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                   Return True
               End Function
    End Function

    Private Shared Function SavedServers() As String
        Return New SimpleAES("ENCRYPTION_PASSPHRASE").DecryptData(Setting("DatabaseNames"))
    End Function

    Friend Shared Sub ConnectFromTheMenu(ByVal server As String)
        Dim databases As New List(Of String)
        Dim nodeText As String = ""
        RunProgram(ConnectTo(server), AddressOf TreeShown, ClickMenu(Function(main) main.MenuStrip1, "Connect"),
                   DatabasesShown(databases), Function(main) Assign(nodeText, ServerNode(main).Text))
        Assert.Equal(server, nodeText)
        Assert.Equal({"Archive", "master", "Sales", "tempdb"}, databases)
    End Sub

    Private Shared Sub ConnectPastTheLimit(ByVal server As String)
        Dim seen = RunProgram(ConnectTo(server), DatabasesShown(New List(Of String)),
                              ClickMenu(Function(main) main.MenuStrip1, "Connect"),
                              Function(main) Messages.Count > 0)
        Assert.DoesNotContain("ConnectToSqlServer", seen)
        Assert.StartsWith("Not enough licenses.", Messages(0))
    End Sub

    Private Shared Function Assign(Of T)(ByRef target As T, ByVal value As T) As Boolean
        target = value
        Return True
    End Function

    <Fact>
    Public Sub J21_ConnectAddsTheServerToTheTreeAndTheSavedList()
        Using sql As New StandIn("server.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            Assert.DoesNotContain(sql.Server, Setting("DatabaseNames"))
            Assert.Contains("server=" & sql.Server & ";user id=sa;Password=secret", SavedServers())

            ' The trial's instance limit is one server.
            StartInNewProcess("ServerTests.ConnectPastTheLimit", sql.Server)
        End Using
    End Sub

    Private Shared Sub ConnectRefused(ByVal stoppedServer As String)
        Dim tries As Integer = 0
        Dim seen = RunProgram(Sub(f)
                                  AcceptAsAUser(f)
                                  Dim connect = TryCast(f, ConnectToSqlServer)
                                  If connect Is Nothing OrElse Messages.Count < tries Then Return
                                  tries += 1
                                  If tries = 1 Then
                                      connect.DBName.Text = ""
                                      ClickButton(f, "OK_Button")
                                  ElseIf tries = 2 Then
                                      connect.DBName.Text = stoppedServer
                                      connect.AuthTypeDropdown.SelectedIndex = 1
                                      ClickButton(f, "OK_Button")
                                  Else
                                      ClickButton(f, "Cancel_Button")
                                  End If
                              End Sub,
                              AddressOf TreeShown, ClickMenu(Function(main) main.MenuStrip1, "Connect"),
                              Function(main) tries = 3)
        Assert.Equal(2, Messages.Count)
        Assert.Equal("Invalid Server Name", Messages(0))
        Assert.StartsWith("Failed to connect", Messages(1))
    End Sub

    <Fact>
    Public Sub J21_TheConnectDialogRefusesAnEmptyNameAndAStoppedServer()
        Dim stopped As String
        Using sql As New StandIn("server.data")
            stopped = sql.Server
        End Using
        ForgetSettings()
        StartInNewProcess("ServerTests.ConnectRefused", stopped)
        Assert.Null(Setting("DatabaseNames"))
    End Sub

    Private Shared Sub SavedServerAtStart(ByVal server As String)
        Dim databases As New List(Of String)
        Dim nodeText As String = ""
        RunProgram(AddressOf AcceptAsAUser, DatabasesShown(databases), Function(main) Assign(nodeText, ServerNode(main).Text))
        Assert.Equal(server, nodeText)
        Assert.Equal({"Archive", "master", "Sales", "tempdb"}, databases)
    End Sub

    <Fact>
    Public Sub J22_TheSavedServerConnectsAtTheNextStart()
        Using sql As New StandIn("server.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ServerTests.SavedServerAtStart", sql.Server)
            ' The start-up worker asked the saved server for its details.
            Assert.Contains("WHERE Name = 'PhysicalMemory'", sql.Log())
        End Using
    End Sub

    Private Shared Sub SortAndRefresh()
        Dim byId As New List(Of String), byName As New List(Of String), refreshed As New List(Of String)
        RunProgram(AddressOf AcceptAsAUser, DatabasesShown(New List(Of String)),
                   ClickMenu(AddressOf ServerMenu, "By Id"), DatabasesShown(byId),
                   ClickMenu(AddressOf ServerMenu, "By Name"), DatabasesShown(byName),
                   ClickMenu(Function(main) main.Tree.Nodes("ServerHealth").ContextMenuStrip, "By Alias"),
                   ClickMenu(Function(main) main.Tree.Nodes("ServerHealth").ContextMenuStrip, "Refresh"), DatabasesShown(refreshed))
        Assert.Equal({"master", "tempdb", "Sales", "Archive"}, byId)
        Assert.Equal({"Archive", "master", "Sales", "tempdb"}, byName)
        Assert.Equal(byName, refreshed)
    End Sub

    <Fact>
    Public Sub J23_SortingDatabasesAndInstancesIsSavedAndRefreshRebuildsTheTree()
        Using sql As New StandIn("server.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ServerTests.SortAndRefresh")
            Assert.Equal("Name", Setting("TreeviewSortBy"))
            Assert.Equal("Alias", Setting("InstanceSortBy"))
        End Using
    End Sub

    Private Shared Sub RemoveFromTheTreeMenu(ByVal server As String)
        RunProgram(AddressOf AcceptAsAUser, DatabasesShown(New List(Of String)),
                   ClickMenu(AddressOf ServerMenu, "Remove " & server), Function(main) ServerNode(main) Is Nothing)
    End Sub

    Private Shared Sub RemoveInTheSettings(ByVal server As String)
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim settings = TryCast(f, SettingsDialog)
                       If settings Is Nothing Then Return
                       If settings.lbSQLServers.Items.Contains(server) Then
                           settings.TabControl1.SelectedTab = settings.SQLServers
                           settings.lbSQLServers.SelectedItem = server
                           ClickButton(f, "btnRemoveSQLServer")
                       Else
                           ClickButton(f, "Cancel_Button")
                       End If
                   End Sub,
                   DatabasesShown(New List(Of String)),
                   ClickMenu(Function(main) main.MenuStrip1, "Application Settings"), Function(main) ServerNode(main) Is Nothing)
    End Sub

    <Fact>
    Public Sub J24_RemovingTheServerTakesItOutOfTheTreeAndTheSavedList()
        Using sql As New StandIn("server.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ServerTests.RemoveFromTheTreeMenu", sql.Server)
            Assert.DoesNotContain(sql.Server, SavedServers())

            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ServerTests.RemoveInTheSettings", sql.Server)
            Assert.DoesNotContain(sql.Server, SavedServers())
        End Using
    End Sub

    Private Shared Sub GiveAnAlias(ByVal server As String)
        Dim nodeText As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim aliasDialog = TryCast(f, AliasName)
                       If aliasDialog IsNot Nothing AndAlso aliasDialog.TextBoxAlias.Text = "" Then
                           aliasDialog.TextBoxAlias.Text = "Sales Server"
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   DatabasesShown(New List(Of String)),
                   ClickMenu(AddressOf ServerMenu, "Alias for " & server & " ..."),
                   Function(main) ServerNode(main) IsNot Nothing AndAlso ServerNode(main).Nodes.Count > 1 AndAlso Assign(nodeText, ServerNode(main).Text))
        Assert.Equal(server & "  [Sales Server]", nodeText)
    End Sub

    <Fact>
    Public Sub J25_AnAliasShowsInTheNodeTextAndIsSaved()
        Using sql As New StandIn("server.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ServerTests.GiveAnAlias", sql.Server)
            Dim settings As New MyXmlSettingsFile()
            settings.Reload()
            Assert.Equal("Sales Server", settings.GetSectionValue("Alias", "instance_" & sql.Server))
        End Using
    End Sub

End Class
