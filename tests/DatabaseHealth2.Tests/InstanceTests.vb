Imports System.Reflection
Imports System.Xml

''' <summary>
''' Server-level jobs against one stand-in instance (tests/data/instance.data): the performance
''' dashboard, the all-instance buttons, the server overview and the instance reports.
''' </summary>
Public Class InstanceTests

    ''' <summary>
    ''' A step: the report list titled "report for server" shows the stand-in's two rows.
    ''' </summary>
    Private Shared Function ReportShown(ByVal report As String, ByVal server As String) As Func(Of MainForm, Boolean)
        ' The title must match exactly, for example "What is Active for " followed by the server
        ' name, and the list must hold exactly two items; any other title or row count leaves the
        ' step unmet.
        Return Function(main) main.GenericPageTitle.Text = report & " for " & server AndAlso
                              main.m_currentListView IsNot Nothing AndAlso main.m_currentListView.Items.Count = 2
    End Function

    ''' <summary>
    ''' The registration reminder at start leaves the user on the licence page (AcceptAsAUser);
    ''' from there the user opens the server.
    ''' </summary>
    Private Shared Function FromTheLicencePageToTheServer() As Func(Of MainForm, Boolean)()
        ' The licence-page check comes first and selecting the server node second; Overview and
        ' EveryReport both start their step lists from this array.
        Return {AddressOf OnTheLicencePage,
                SelectNode(AddressOf ServerTests.ServerNode)}
    End Function

    ''' <summary>
    ''' Waits for the database list, selects ServerHealth, records the text of the dashboard's stat
    ''' labels, then clicks the ActiveQueries label and expects its "What is Active" report.
    ''' </summary>
    Private Shared Sub Dashboard(ByVal server As String)
        Dim stats As New List(Of String)
        RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                   SelectNode(Function(main) main.Tree.Nodes("ServerHealth")),
                   Function(main)
                       ' The stat labels are recognised only by a backtick in their Name, such as
                       ' the ActiveQueries and Connections ones looked for below.
                       Dim labels = Descendants(main).Where(Function(c) c.Name.Contains("`")).ToList()
                       Dim active = labels.FirstOrDefault(Function(c) c.Name.StartsWith("ActiveQueries`"))
                       ' Returns False until both the ActiveQueries and Connections labels exist,
                       ' so stats is filled once, from a dashboard that has both.
                       If active Is Nothing OrElse Not labels.Any(Function(c) c.Name.StartsWith("Connections`")) Then Return False
                       stats.AddRange(labels.Select(Function(c) c.Text))
                       ' OnClick is protected on Control, so it is reached by reflection;
                       ' BeginInvoke queues it on the UI thread, letting this step return True
                       ' while the next step waits for the report.
                       main.BeginInvoke(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(active, {EventArgs.Empty}))
                       Return True
                   End Function,
                   ReportShown("What is Active", server))
        ' stats holds each label's whole Text, so these strings must match exactly, counts
        ' included.
        Assert.Contains("Active Queries: 2", stats)
        Assert.Contains("Connections: 7", stats)
    End Sub

    <Fact>
    Public Sub J26_TheDashboardShowsTheServersStatsAndAStatOpensItsReport()
        Using sql As New StandIn("instance.data")
            ForgetSettings()
            ' The second process goes straight to the database list without connecting, so it
            ' relies on the server being connected here first.
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceTests.Dashboard", sql.Server)
        End Using
    End Sub

    ''' <summary>
    ''' A HashSet counts each refusal form once however often the handler sees it; after the
    ''' Inventory click the count must reach 1, and after Failed Jobs it must reach 2.
    ''' </summary>
    Private Shared Sub AllInstanceButtons(ByVal server As String)
        Dim refusals As New HashSet(Of Form)
        RunProgram(Sub(f)
                       ' A refused form is still passed to AcceptAsAUser after being recorded.
                       If MessageText(f) = "You must enter a registration code to be able to use this feature." Then refusals.Add(f)
                       AcceptAsAUser(f)
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)),
                   SelectNode(Function(main) main.Tree.Nodes("ServerHealth")),
                   Function(main) main.Controls.Find("BackupReportAllInstancesButton", True).Length > 0 AndAlso Click(main, "BackupReportAllInstancesButton"),
                   ReportShown("Backup Status", server),
                   Function(main) Click(main, "CheckDBStatusAllInstancesButton"), ReportShown("DBCC CheckDB", server),
                   Function(main) Click(main, "FileUtilizationAllInstancesButton"), ReportShown("File Utilization", server),
                   Function(main) Click(main, "InventoryInstancesButton"), Function(main) refusals.Count = 1,
                   Function(main) Click(main, "FailedJobsInstancesButton"), Function(main) refusals.Count = 2)
    End Sub

    ''' <summary>
    ''' Wraps ClickButton as a step that always passes, so each click and its check are separate
    ''' steps.
    ''' </summary>
    Private Shared Function Click(ByVal main As MainForm, ByVal button As String) As Boolean
        ClickButton(main, button)
        Return True
    End Function

    <Fact>
    Public Sub J27_TheAllInstanceButtonsListEveryServerAndInventoryAndFailedJobsNeedRegistration()
        Using sql As New StandIn("instance.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceTests.AllInstanceButtons", sql.Server)
            ' Neither of these column aliases may appear in any query the server logged during the
            ' run.
            Assert.DoesNotContain("AS MemoryMB", sql.Log())
            Assert.DoesNotContain("AS FailedAt", sql.Log())
            ' The colour thresholds of the Backup Status and CheckDB queries were filled in.
            Assert.DoesNotContain("<<<", sql.Log())
        End Using
    End Sub

    Private Shared Sub Overview()
        Dim historic As String = "", config As String = "", reports As New List(Of String)
        Dim steps As New List(Of Func(Of MainForm, Boolean))(FromTheLicencePageToTheServer())
        steps.Add(Function(main)
                       ' Returns False until the current panel is the server overview.
                       If main.m_currentPanel Is Nothing OrElse main.m_currentPanel.Name <> "ServerOverview" Then Return False
                       Dim all = Descendants(main.m_currentPanel).ToList()
                       Dim bars = all.OfType(Of StackedBarChart).ToList()
                       Dim charts = all.OfType(Of HorizontalBars).ToList()
                       ' Connections, page writes and reads, one-time use, needs parameters, blocking,
                       ' active queries, plan cache; CPU, waits, database I/O and size.
                       If bars.Count < 8 OrElse bars.Any(Function(b) CLng(Field(b, "numColumns")) = 0) Then Return False
                       ' Every HorizontalBars chart must have exactly two columns, and there must
                       ' be at least four such charts.
                       If charts.Count < 4 OrElse charts.Any(Function(c) CInt(Field(c, "numColumns")) <> 2) Then Return False
                       ' Joins the text of the controls placed directly in Panel-HistoricWaits
                       ' with spaces, so the later Contains check looks for a substring.
                       historic = String.Join(" ", all.Where(Function(c) c.Parent.Name = "Panel-HistoricWaits").Select(Function(c) c.Text))
                       ' Single throws unless the panel holds exactly one
                       ' RealtimeConfigurationForInstance; the same holds for the ComboBox below.
                       config = all.OfType(Of RealtimeConfigurationForInstance).Single().PhysicalCPULabel.Text
                       reports.AddRange(all.OfType(Of ComboBox).Single().Items.Cast(Of String))
                       Return True
                   End Function)
        RunProgram(AddressOf AcceptAsAUser, steps.ToArray())
        Assert.Contains("Historic Reporting Not Yet Configured.", historic)
        Assert.Equal("Physical CPUs: 4", config)
        Assert.Contains("What is Active", reports)
    End Sub

    <Fact>
    Public Sub J28_TheServerOverviewFillsEveryPanelAndSaysHistoricIsNotConfigured()
        Using sql As New StandIn("instance.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceTests.Overview")
        End Using
    End Sub

    ''' <summary>
    ''' Loads the reports XML, opens Connections from the overview's combo box and Backup Status
    ''' from its button, then opens every XML report from the server menu and checks what each one
    ''' shows.
    ''' </summary>
    Private Shared Sub EveryReport(ByVal server As String)
        Dim config As New ReportsXmlConfig()
        config.Load()
        Dim refused As Boolean = False, queryShown As String = "", pastStart As Boolean = False
        Dim steps As New List(Of Func(Of MainForm, Boolean))(FromTheLicencePageToTheServer())
        steps.AddRange({
            Function(main) main.m_currentPanel IsNot Nothing AndAlso Descendants(main.m_currentPanel).OfType(Of ComboBox).Any(),
            Function(main)
                ' From here on, an ExpiringSoon form counts as a refusal; the one shown at
                ' start-up is still accepted.
                pastStart = True
                Descendants(main.m_currentPanel).OfType(Of ComboBox).Single().SelectedItem = "Connections"
                Return True
            End Function,
            ReportShown("Connections", server),
            SelectNode(AddressOf ServerTests.ServerNode),
            Function(main) main.m_currentPanel IsNot Nothing AndAlso Descendants(main.m_currentPanel).OfType(Of Button).Any(Function(b) b.Text = "Backup Status") AndAlso
                           ClickLink(Descendants(main.m_currentPanel).OfType(Of Button).First(Function(b) b.Text = "Backup Status")),
            ReportShown("Backup Status", server)})
        ' The server menu's "DBCC CheckDB" opens the built-in report; the XML one is the CheckDB
        ' Status button's (J27).
        For Each report As XmlElement In config.getXmlDoc().GetElementsByTagName("Report")
            Dim name As String = report.GetAttribute("name")
            If name = "DBCC CheckDB" Then Continue For
            steps.Add(ClickMenu(AddressOf ServerTests.ServerMenu, name))
            ' Reports of type html expect a refusal rather than a list.
            If report.GetAttribute("type") = "html" Then
                steps.Add(Function(main) refused)
            Else
                steps.Add(ReportShown(name, server))
            End If
            ' A report whose query element has popupQueryColumn also gets a double-click on its
            ' first row and a check that the dialog showed that row's query.
            If report("query").HasAttribute("popupQueryColumn") Then
                steps.Add(Function(main)
                              Dim lv As ListView = main.m_currentListView
                              Dim at As Drawing.Rectangle = lv.Items(0).Bounds
                              ' Double-click at 5 px from the left edge and halfway down the first
                              ' row's bounds, with a click count of 2.
                              Dim e As New MouseEventArgs(MouseButtons.Left, 2, at.X + 5, at.Y + at.Height \ 2, 0)
                              main.BeginInvoke(Sub() GetType(ListView).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {e}))
                              Return True
                          End Function)
                ' queryShown is set by the form handler when the query dialog appears, and the
                ' step passes once it equals the row's last cell.
                steps.Add(Function(main) queryShown = FirstRowQuery(main))
            End If
        Next
        RunProgram(Sub(f)
                       If TypeOf f Is ExpiringSoon AndAlso pastStart Then
                           ' A premium report's registration check.
                           refused = True
                           ' Close is queued with BeginInvoke rather than called directly inside
                           ' the handler.
                           f.BeginInvoke(New Action(AddressOf f.Close))
                       Else
                           AcceptAsAUser(f)
                       End If
                       ' The query dialog's text is stored for the step above, then the dialog is
                       ' closed with its button.
                       If TypeOf f Is genericShowQuery Then
                           queryShown = CType(f, genericShowQuery).QueryTextBox.Text
                           ClickButton(f, "Close_Button")
                       End If
                   End Sub, steps.ToArray())
    End Sub

    ''' <summary>
    ''' The query text of the list's first row (the popup column is the last one filled).
    ''' </summary>
    Private Shared Function FirstRowQuery(ByVal main As MainForm) As String
        Dim row As ListViewItem = main.m_currentListView.Items(0)
        ' The last sub-item is the one read; an empty list throws on Items(0).
        Return row.SubItems(row.SubItems.Count - 1).Text
    End Function

    Private Shared Function ClickLink(ByVal link As Button) As Boolean
        ' PerformClick is queued on the button's thread so the step returns before the click is
        ' handled.
        link.BeginInvoke(New Action(AddressOf link.PerformClick))
        Return True
    End Function

    <Fact>
    Public Sub J29_EveryInstanceReportShowsItsRowsAndAPopupQueryOpensInTheQueryDialog()
        Using sql As New StandIn("instance.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceTests.EveryReport", sql.Server)
        End Using
    End Sub

End Class
