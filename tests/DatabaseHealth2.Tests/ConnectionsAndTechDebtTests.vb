Imports System.Reflection

''' <summary>
''' The connections page of a database (J54) and its technical debt (J56), opened as a user does
''' after the server was connected, against tests/data/techdebt.data.
''' </summary>
Public Class ConnectionsAndTechDebtTests

    ''' <summary>
    ''' Joins the text of every sub-item, the first column included, with "|", so a whole row can be
    ''' compared as one string.
    ''' </summary>
    Private Shared Function Cells(ByVal item As ListViewItem) As String
        Return String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
    End Function

    ''' <summary>
    ''' A step that opens Sales in the tree (its sub-tree is filled on expanding) and selects the
    ''' node at path below it, as a user's click does.
    ''' </summary>
    Private Shared Function SelectUnderSales(ByVal ParamArray path() As String) As Func(Of MainForm, Boolean)
        ' Built as a step: the node lookups happen when the step runs on the main form, not when
        ' SelectUnderSales is called.
        Return Function(main)
                   Dim node As TreeNode = ServerTests.ServerNode(main).Nodes("Sales")
                   ' Sales must be expanded before its children are looked up, because its
                   ' sub-tree is only filled on expanding; a name not found leaves node as Nothing
                   ' and the next lookup throws.
                   node.Expand()
                   For Each name As String In path
                       node = node.Nodes(name)
                   Next
                   ' The selection is posted to the form's message loop, so the tree's selection
                   ' handling runs after this step returns; the step itself reports True at once.
                   main.BeginInvoke(Sub() main.Tree.SelectedNode = node)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' The slices of the connections pie chart, as "name (count)".
    ''' </summary>
    Private Shared Function Slices(ByVal main As MainForm) As String()
        ' Until the page has drawn a pie chart, the field holds some other chart or Nothing, and
        ' both give an empty array, which ConnectionsPage treats as "not ready yet".
        Dim chart As Object = Field(main, "m_currentChart")
        If TypeOf chart IsNot PieChart Then Return {}
        ' Empty entries in the chart's names array are dropped, so only labelled slices such as
        ' "APP1 (2)" remain.
        Return CType(Field(chart, "names"), String()).Where(Function(n) Not String.IsNullOrEmpty(n)).ToArray()
    End Function

    Private Shared Function PostDoubleClick(ByVal main As MainForm, ByVal lv As ListView) As Boolean
        ' OnDoubleClick is protected, so it is reached by reflection; posting it lets the current
        ' step finish first, and the list's handler then acts on whichever row is selected.
        main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})))
        Return True
    End Function

    Private Shared Function RowOf(ByVal lv As ListView, ByVal spid As String) As ListViewItem
        ' Column 1 holds the SPID; First throws if no row has the SPID given, which fails the test
        ' rather than acting on the wrong session.
        Return lv.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = spid)
    End Function

    Private Shared Sub ConnectionsPage()
        ' These locals are filled by the dialog handler and the steps, and are only asserted after
        ' RunProgram returns.
        Dim rows As New List(Of String), byHost() As String = {}, byProgram() As String = {}
        Dim advisor As String = "", afterKill As New List(Of String)
        RunProgram(Sub(f)
                       ' AcceptAsAUser answers Yes to "Are you sure you want to kill session #..?".
                       AcceptAsAUser(f)
                       Dim a = TryCast(f, ConnectionAdvisor)
                       ' Only the first advisor is read and used; once advisor is set, a later
                       ' advisor is ignored, so session 53 is killed from the advisor just once.
                       If a Is Nothing OrElse advisor <> "" Then Return
                       advisor = String.Join("|", a.SpidLabel.Text, a.QueryText.Text, a.LastWaitLinkLabel.Text, a.StatusLabel.Text, a.HostNameLabel.Text,
                                             a.LoginNameLabel.Text, a.BlockedByLabel.Text, a.IOReadsLabel.Text, a.IOWritesLabel.Text,
                                             a.ConnectionIOReadsLabel.Text, a.ConnectionIOWritesLabel.Text)
                       ' Kill Session asks for confirmation; AcceptAsAUser above answers it, and
                       ' the question becomes the first entry of Messages.
                       ClickButton(f, "KillSessionButton")
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)),
                   SelectUnderSales("RealTime", "Connections"),
                   Function(main)
                       Dim lv = main.m_currentListView
                       ' Waits for the Connections list, the visible filter box and a pie chart
                       ' with slices; returning False keeps the step pending.
                       If lv Is Nothing OrElse lv.Name <> "Connections" OrElse Not main.FilterComboBox.Visible OrElse Slices(main).Length = 0 Then Return False
                       ' Columns 1 to 5 give SPID, host, program, interface and login, e.g.
                       ' "53|APP1|Sales Web|TCP/IP|webuser".
                       rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems(1).Text, i.SubItems(2).Text, i.SubItems(3).Text, i.SubItems(4).Text, i.SubItems(5).Text)))
                       byHost = Slices(main)
                       ' The user filters the chart by program.
                       main.FilterComboBox.SelectedItem = "Program"
                       ' The slices are read straight after the filter changes, with no wait in
                       ' between.
                       byProgram = Slices(main)
                       ' Session 53 is selected so that the posted double-click opens the advisor
                       ' for it.
                       RowOf(lv, "53").Selected = True
                       Return PostDoubleClick(main, lv)
                   End Function,
                   Function(main)
                       ' Waits until the advisor has been handled and the page again lists three
                       ' sessions.
                       If advisor = "" OrElse main.m_currentListView Is Nothing OrElse main.m_currentListView.Items.Count <> 3 Then Return False
                       ' The page's own Kill Session, from the right-click menu of session 54.
                       Dim lv As ListView = main.m_currentListView
                       RowOf(lv, "54").Selected = True
                       ' A right click at (5, 5) is sent through the protected OnMouseClick, as
                       ' the mouse delivers it; the page's handler opens its context menu.
                       GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                       ' The menu cannot be reached from the list view, so it is found through
                       ' ToolStripManager's private static list of weak references to the tool
                       ' strips.
                       Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
                       ' A weak reference whose strip was collected has Target Nothing; TryCast
                       ' and the Nothing check drop those entries, and only shown menus are kept.
                       Dim menus = strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).ToList()
                       Dim kill As ToolStripItem = menus.SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = "Kill Session")
                       ' The open menus are closed before the posted click, so none stays on
                       ' screen while the kill runs.
                       menus.ForEach(Sub(m) m.Close())
                       main.BeginInvoke(New Action(AddressOf kill.PerformClick))
                       Return True
                   End Function,
                   Function(main)
                       ' After the menu's kill the page lists two sessions; their SPIDs are kept
                       ' for the assertion below.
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
        ' The advisor's confirmation comes first, then the menu's, matching the order of the
        ' steps.
        Assert.Equal({"Are you sure you want to kill session #53?", "Are you sure you want to kill session #54?"}, Messages)
    End Sub

    <Fact>
    Public Sub J54_TheConnectionsPageFiltersItsChartAndKillsSessionsFromTheAdvisorAndTheMenu()
        Using sql As New StandIn("techdebt.data")
            ForgetSettings()
            ' The connect step runs in its own process first, so the page test starts with the
            ' server already connected.
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ConnectionsAndTechDebtTests.ConnectionsPage")
            Dim log As String = sql.Log()
            Assert.Contains("KILL 53", log)
            Assert.Contains("KILL 54", log)
            ' Session 61 was never killed: only 53 (from the advisor) and 54 (from the menu) were.
            Assert.DoesNotContain("KILL 61", log)
        End Using
    End Sub

    ''' <summary>
    ''' An unregistered user opens the settings on the registration tab, goes to the Tech Debt tab
    ''' and switches the Cursors rule off.
    ''' </summary>
    Private Shared Sub TechDebtSettings()
        ' firstTab stays -1 until the settings dialog has been handled; the last step waits on
        ' that.
        Dim firstTab As Integer = -1, rules As New List(Of String), points As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim dialog = TryCast(f, SettingsDialog)
                       ' Any later settings dialog is only accepted, not changed again.
                       If dialog Is Nothing OrElse firstTab <> -1 Then Return
                       ' The index of the tab the dialog opened on is read before switching; for
                       ' an unregistered user it is 5, the registration tab.
                       firstTab = dialog.TabControl1.SelectedIndex
                       dialog.TabControl1.SelectedTab = dialog.TechDebt
                       rules.AddRange(dialog.TechDebtListBox.Items.Cast(Of String))
                       ' Selecting Cursors loads that rule's point estimate into the masked box;
                       ' Trim drops the mask's padding, so "2" compares exactly.
                       dialog.TechDebtListBox.SelectedItem = "Cursors"
                       points = dialog.PointEstimateMaskedTextBox.Text.Trim()
                       dialog.TechDebtDisabledCheckbox.Checked = True
                       ClickButton(f, "OK_Button")
                   End Sub,
                   AddressOf TreeShown, ClickMenu(Function(main) main.MenuStrip1, "Application Settings"), Function(main) firstTab <> -1)
        Assert.Equal(5, firstTab)
        Assert.Equal({"Cursors", "Deprecated Data Types", "Heap Tables", "Long Procedures", "NOLOCK Hints", "SELECT *", "Tables Without a Primary Key"}, rules)
        ' The rule's own multiplier until the user gives another estimate.
        Assert.Equal("2", points)
    End Sub

    Private Shared Function Rows(ByVal lv As ListView, ByVal ParamArray columns() As Integer) As List(Of String)
        ' Joins the given columns of each row with "|"; for example, columns 1 and 3 give
        ' "5|NOLOCK Hints".
        Return lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", columns.Select(Function(c) i.SubItems(c).Text))).ToList()
    End Function

    Private Shared Function Overview(ByVal main As MainForm) As TechDebtOverviewControl
        ' The search covers only the form's direct children named TechDebtOverviewPanel and then
        ' their direct children; with no such control it gives Nothing.
        Return main.Controls.Find("TechDebtOverviewPanel", False).SelectMany(Function(p) p.Controls.OfType(Of TechDebtOverviewControl)).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The Technical Debt node asks an unregistered user to register; past that check (as the node
    ''' goes on for a registered one) the database is analyzed, an object's debt is viewed and one
    ''' object picked is analyzed again.
    ''' </summary>
    Private Shared Sub TechDebtAnalysis()
        ' openedByTheNode starts True, so the later assertion that it is False proves that the
        ' check ran and found no overview.
        Dim nodeSelected As Boolean = False, reminder As String = "", openedByTheNode As Boolean = True
        Dim byType As New List(Of String), byObject As New List(Of String), all As New List(Of String), singleByType As New List(Of String), total As String = ""
        Dim viewer As String = "", viewerItems As New List(Of String), picker As New List(Of String)
        RunProgram(Sub(f)
                       ' A reminder is only taken once the Technical Debt node step has begun, so
                       ' any ExpiringSoon form shown earlier is not mistaken for it.
                       If nodeSelected AndAlso TypeOf f Is ExpiringSoon AndAlso reminder = "" Then reminder = f.Text
                       AcceptAsAUser(f)
                       Dim v = TryCast(f, TechDebtObjectViewer)
                       If v IsNot Nothing AndAlso viewer = "" Then
                           viewer = String.Join("|", v.ObjectNameLabel.Text, v.ObjectTypeLabel.Text, v.TotalScoreLabel.Text, v.DefinitionTextBox.Text)
                           ' Columns 0 and 1 give score and message, e.g. "5|The code uses
                           ' NOLOCK.".
                           viewerItems.AddRange(Rows(v.DebtListView, 0, 1))
                           ClickButton(f, "Close_Button")
                       End If
                       Dim p = TryCast(f, TechDebtObjectPicker)
                       If p IsNot Nothing AndAlso picker.Count = 0 Then
                           ' The picker tree is walked schema, then type, then object, giving
                           ' paths such as "dbo/USER_TABLE/Orders".
                           For Each schema As TreeNode In p.TreeView1.Nodes
                               For Each type As TreeNode In schema.Nodes
                                   For Each o As TreeNode In type.Nodes
                                       picker.Add(schema.Text & "/" & type.Text & "/" & o.Text)
                                       ' usp_GetOrders is selected before OK, so the single-object
                                       ' analysis that follows runs on it.
                                       If o.Text = "usp_GetOrders" Then p.TreeView1.SelectedNode = o
                                   Next
                               Next
                           Next
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)),
                   Function(main)
                       ' Set before the selection, so the dialog handler starts watching for the
                       ' reminder.
                       nodeSelected = True
                       Return SelectUnderSales("TechDebt")(main)
                   End Function,
                   Function(main)
                       ' Waits until the reminder was seen and the tree selection moved to the
                       ' SoftwareLicense node.
                       If reminder = "" OrElse main.Tree.SelectedNode Is Nothing OrElse main.Tree.SelectedNode.Name <> "SoftwareLicense" Then Return False
                       openedByTheNode = Overview(main) IsNot Nothing
                       ' Past the registration check: the node's own next step for Sales.
                       main.m_datasourceString = ServerTests.ServerNode(main).Name
                       main.m_databaseName = "Sales"
                       ' showLoading is private; it is given the name of the panel method to run
                       ' and the page title.
                       GetType(MainForm).GetMethod("showLoading", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {"ShowTechDebtPanel", "Technical Debt for Sales"})
                       Return True
                   End Function,
                   Function(main)
                       Dim o = Overview(main)
                       If o Is Nothing OrElse Not o.Visible Then Return False
                       ' Analyze is posted, so its work runs after this step returns.
                       main.BeginInvoke(New Action(AddressOf o.AnalyzeButton.PerformClick))
                       Return True
                   End Function,
                   Function(main)
                       Dim o = Overview(main)
                       ' The lists are only read once the status label says that the analysis is
                       ' complete.
                       If o.CurrentLabel.Text <> "Analysis complete." Then Return False
                       byType = Rows(o.DebtTypeListView, 1, 3)
                       byObject = Rows(o.DebtObjectListView, 1, 3, 4)
                       ' Columns 0, 2, 3 and 5 give score, object, message and object id, e.g.
                       ' "5|[dbo].[usp_GetOrders]|The code uses NOLOCK.|102".
                       all = Rows(o.ListView1, 0, 2, 3, 5)
                       total = o.TotalScoreLabel.Text
                       ' The first object row, usp_GetOrders, is double-clicked to open its object
                       ' viewer.
                       o.DebtObjectListView.Items(0).Selected = True
                       Return PostDoubleClick(main, o.DebtObjectListView)
                   End Function,
                   Function(main)
                       If viewer = "" Then Return False
                       ' Only after the viewer has been read and closed is Analyze Object clicked;
                       ' that opens the picker.
                       main.BeginInvoke(New Action(AddressOf Overview(main).AnalyzeObjectButton.PerformClick))
                       Return True
                   End Function,
                   Function(main)
                       Dim o = Overview(main)
                       ' The label names the picked object when the single-object analysis is
                       ' done.
                       If o.CurrentLabel.Text <> "Analysis complete for usp_GetOrders." Then Return False
                       singleByType = Rows(o.DebtTypeListView, 1, 3)
                       Return True
                   End Function)
        Assert.Equal("Registration required", reminder)
        Assert.False(openedByTheNode)
        ' Cursors is switched off in the settings; each rule's score times its multiplier.
        Assert.Equal({"5|NOLOCK Hints", "4|Deprecated Data Types", "3|Tables Without a Primary Key", "3|Long Procedures", "2|Heap Tables", "2|SELECT *"}, byType)
        ' usp_GetOrders scores 10 = 5 + 3 + 2, as its viewer items below show; 10 + 9 gives the
        ' total of 19.
        Assert.Equal({"10|[dbo].[usp_GetOrders]|102", "9|[dbo].[OrderNotes]|101"}, byObject)
        Assert.Equal(6, all.Count)
        Assert.Equal("5|[dbo].[usp_GetOrders]|The code uses NOLOCK.|102", all(0))
        ' The six rules by type also sum to 19: 5 + 4 + 3 + 3 + 2 + 2.
        Assert.Equal("Total Score: 19", total)
        Assert.Equal("[dbo].[usp_GetOrders]|SQL_STORED_PROCEDURE|Total Score: 10|CREATE PROCEDURE dbo.usp_GetOrders AS SELECT * FROM dbo.Orders WITH (NOLOCK);", viewer)
        Assert.Equal({"5|The code uses NOLOCK.", "3|The code is 312 lines long, over 100 lines.", "2|The code uses SELECT *."}, viewerItems)
        Assert.Equal({"dbo/SQL_STORED_PROCEDURE/usp_GetOrders", "dbo/USER_TABLE/OrderNotes", "dbo/USER_TABLE/Orders"}, picker)
        Assert.Equal({"5|NOLOCK Hints", "3|Long Procedures", "2|SELECT *"}, singleByType)
    End Sub

    <Fact>
    Public Sub J56_TechnicalDebtRulesInTheSettingsThenAnalysisObjectViewerAndObjectPicker()
        Using sql As New StandIn("techdebt.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ConnectionsAndTechDebtTests.TechDebtSettings")
            Dim settings As New MyXmlSettingsFile()
            settings.Reload()
            ' The settings file written by the settings process is read back here; the Cursors
            ' switch turned off there is stored as Debt7 = Off.
            Assert.Equal("Off", settings.GetSectionValue("TechDebt", "Debt7"))
            StartInNewProcess("ConnectionsAndTechDebtTests.TechDebtAnalysis")
            ' With Cursors switched off, the analysis never sends the cursor search to the server.
            Assert.DoesNotContain("N'CURSOR'", sql.Log())
            ' The length check goes out for object 102 with the threshold of 100 lines, matching
            ' the "over 100 lines" message.
            Assert.Contains("@idToFind=102, @threshold=100", sql.Log())
        End Using
    End Sub

End Class
