Imports System.Reflection

''' <summary>
''' The connections page of a database (J54) and its technical debt (J56), opened as a user does
''' after the server was connected, against tests/data/techdebt.data.
''' </summary>
Public Class ConnectionsAndTechDebtTests

    Private Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    Private Shared Function Cells(ByVal item As ListViewItem) As String
        Return String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
    End Function

    ''' <summary>
    ''' A step that opens Sales in the tree (its sub-tree is filled on expanding) and selects the
    ''' node at path below it, as a user's click does.
    ''' </summary>
    Private Shared Function SelectUnderSales(ByVal ParamArray path() As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim node As TreeNode = ServerTests.ServerNode(main).Nodes("Sales")
                   node.Expand()
                   For Each name As String In path
                       node = node.Nodes(name)
                   Next
                   main.BeginInvoke(Sub() main.Tree.SelectedNode = node)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' The slices of the connections pie chart, as "name (count)".
    ''' </summary>
    Private Shared Function Slices(ByVal main As MainForm) As String()
        Dim chart As Object = Field(main, "m_currentChart")
        If TypeOf chart IsNot PieChart Then Return {}
        Return CType(Field(chart, "names"), String()).Where(Function(n) Not String.IsNullOrEmpty(n)).ToArray()
    End Function

    Private Shared Function PostDoubleClick(ByVal main As MainForm, ByVal lv As ListView) As Boolean
        main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})))
        Return True
    End Function

    Private Shared Function RowOf(ByVal lv As ListView, ByVal spid As String) As ListViewItem
        Return lv.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = spid)
    End Function

    Private Shared Sub ConnectionsPage()
        Dim rows As New List(Of String), byHost() As String = {}, byProgram() As String = {}
        Dim advisor As String = "", afterKill As New List(Of String)
        RunProgram(Sub(f)
                       ' AcceptAsAUser answers Yes to "Are you sure you want to kill session #..?".
                       AcceptAsAUser(f)
                       Dim a = TryCast(f, ConnectionAdvisor)
                       If a Is Nothing OrElse advisor <> "" Then Return
                       advisor = String.Join("|", a.SpidLabel.Text, a.QueryText.Text, a.LastWaitLinkLabel.Text, a.StatusLabel.Text, a.HostNameLabel.Text,
                                             a.LoginNameLabel.Text, a.BlockedByLabel.Text, a.IOReadsLabel.Text, a.IOWritesLabel.Text,
                                             a.ConnectionIOReadsLabel.Text, a.ConnectionIOWritesLabel.Text)
                       ClickButton(f, "KillSessionButton")
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)),
                   SelectUnderSales("RealTime", "Connections"),
                   Function(main)
                       Dim lv = main.m_currentListView
                       If lv Is Nothing OrElse lv.Name <> "Connections" OrElse Not main.FilterComboBox.Visible OrElse Slices(main).Length = 0 Then Return False
                       rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems(1).Text, i.SubItems(2).Text, i.SubItems(3).Text, i.SubItems(4).Text, i.SubItems(5).Text)))
                       byHost = Slices(main)
                       ' The user filters the chart by program.
                       main.FilterComboBox.SelectedItem = "Program"
                       byProgram = Slices(main)
                       RowOf(lv, "53").Selected = True
                       Return PostDoubleClick(main, lv)
                   End Function,
                   Function(main)
                       If advisor = "" OrElse main.m_currentListView Is Nothing OrElse main.m_currentListView.Items.Count <> 3 Then Return False
                       ' The page's own Kill Session, from the right-click menu of session 54.
                       Dim lv As ListView = main.m_currentListView
                       RowOf(lv, "54").Selected = True
                       GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                       Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
                       Dim menus = strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).ToList()
                       Dim kill As ToolStripItem = menus.SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = "Kill Session")
                       menus.ForEach(Sub(m) m.Close())
                       main.BeginInvoke(New Action(AddressOf kill.PerformClick))
                       Return True
                   End Function,
                   Function(main)
                       If main.m_currentListView.Items.Count <> 2 Then Return False
                       afterKill.AddRange(main.m_currentListView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
                       Return True
                   End Function)
        Assert.Equal({"53|APP1|Sales Web|TCP/IP|webuser", "54|APP1|Sales Web|TCP/IP|webuser", "61|DESK7|SSMS - Query|Shared Memory|sa"}, rows)
        Assert.Equal({"APP1 (2)", "DESK7 (1)"}, byHost)
        Assert.Equal({"Sales Web (2)", "Microsoft SQL Server Management Studio - Query (1)"}, byProgram)
        ' The input buffer takes the place of the statement.
        Assert.Equal("SPID: 53|dbo.GetOrders;1|LCK_M_S|Status: suspended|Host Name: APP1|Login Name: webuser|Blocked by: 61|" &
                     "Last I/O Reads: 1200|Last I/O Writes: 30|Connection I/O Reads: 5000|Connection I/O Writes: 40", advisor)
        Assert.Equal({"53", "61"}, afterKill)
        Assert.Equal({"Are you sure you want to kill session #53?", "Are you sure you want to kill session #54?"}, Messages)
    End Sub

    <Fact>
    Public Sub J54_TheConnectionsPageFiltersItsChartAndKillsSessionsFromTheAdvisorAndTheMenu()
        Using sql As New StandIn("techdebt.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ConnectionsAndTechDebtTests.ConnectionsPage")
            Dim log As String = sql.Log()
            Assert.Contains("KILL 53", log)
            Assert.Contains("KILL 54", log)
            Assert.DoesNotContain("KILL 61", log)
        End Using
    End Sub

End Class
