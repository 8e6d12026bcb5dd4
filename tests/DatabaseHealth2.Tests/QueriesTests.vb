Imports System.Reflection

''' <summary>
''' The query pages of a database (J52, J53) and the SSRS dashboards of a report server database
''' (J42), opened from the tree as a user does after the server was connected, against
''' tests/data/queries.data.
''' </summary>
Public Class QueriesTests

    Private Shared m_lastList As ListView

    ''' <summary>
    ''' A step that opens a report of Sales under Real Time, as a user expands Sales and clicks it.
    ''' </summary>
    Private Shared Function OpenSalesReport(ByVal nodeName As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim sales As TreeNode = ServerTests.ServerNode(main).Nodes("Sales")
                   sales.Expand()
                   main.Tree.SelectedNode = sales.Nodes("RealTime").Nodes(nodeName)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step waiting for a newly shown report list titled title (no mode pending); its rows, the
    ''' cells after "Row" joined by "|", go to rows.
    ''' </summary>
    Private Shared Function Shown(ByVal title As String, ByVal rows As List(Of String), Optional ByVal skip As Integer = 1) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   If main.Timer1.Enabled OrElse lv Is Nothing OrElse lv Is m_lastList OrElse Not main.Controls.Contains(lv) OrElse main.GenericPageTitle.Text <> title Then Return False
                   m_lastList = lv
                   rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(skip).Select(Function(s) s.Text))))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step that double-clicks the row of the shown list with the given cell.
    ''' </summary>
    Private Shared Function DoubleClickRow(ByVal cell As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   lv.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = cell)).Selected = True
                   main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})))
                   Return True
               End Function
    End Function

    Private Shared Sub LongRunningQueries()
        Dim rows As New List(Of String), advisor As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim a = TryCast(f, LongRunningQueriesAdvisor)
                       If a IsNot Nothing AndAlso advisor = "" Then
                           advisor = String.Join(", ", a.TotalRunTimeLabel.Text, a.LongestRunTimeLabel.Text, a.AverageRunTimeLabel.Text, a.TimesRunLabel.Text, a.QueryTextBox.Text)
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)), OpenSalesReport("LongRunning"),
                   Shown("Long Running Queries for Sales", rows), DoubleClickRow("SELECT * FROM dbo.Orders WHERE OrderDate > @d"),
                   Function(main) advisor <> "")
        Assert.Equal({"9000|5000|3000|3|SELECT * FROM dbo.Orders WHERE OrderDate > @d", "1200|600|300|4|UPDATE dbo.Customers SET Name = @n"}, rows)
        Assert.Equal("Total Run Time: 9000 ms, Longest Run Time: 5000 ms, Average Run Time: 3000 ms, Times Run: 3, SELECT * FROM dbo.Orders WHERE OrderDate > @d", advisor)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J52_LongRunningQueriesAndTheirAdvisor()
        Using sql As New StandIn("queries.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("QueriesTests.LongRunningQueries")
        End Using
    End Sub

    ''' <summary>
    ''' Answers the query pages' dialogs: each dialog's title and what it shows go to dialogs
    ''' (once), and the dialog is closed.
    ''' </summary>
    Private Shared Function ReadTheDialogs(ByVal dialogs As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   AcceptAsAUser(f)
                   Dim seen As String = Nothing, button As String = "OK_Button"
                   If TypeOf f Is genericShowQuery Then
                       seen = f.Text & ": " & CType(f, genericShowQuery).QueryTextBox.Text
                       button = "Close_Button"
                   ElseIf TypeOf f Is OneTimeUseAdvisor Then
                       seen = f.Text & ": " & CType(f, OneTimeUseAdvisor).QueryTextBox.Text & " | " & CType(f, OneTimeUseAdvisor).AdHocLabel.Text
                   ElseIf TypeOf f Is NeedsParamsAdvisor Then
                       Dim a = CType(f, NeedsParamsAdvisor)
                       seen = f.Text & ": " & a.savingsLabel.Text & " | " & String.Join(" | ", a.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(1).Text))
                   End If
                   If seen Is Nothing Then Return
                   If Not dialogs.Contains(seen) Then dialogs.Add(seen)
                   ClickButton(f, button)
               End Sub
    End Function

    Private Shared Function DialogsSeen(ByVal dialogs As List(Of String), ByVal count As Integer) As Func(Of MainForm, Boolean)
        Return Function(main) dialogs.Count = count
    End Function

    Private Shared Sub QueryPages()
        Dim r As New Dictionary(Of String, List(Of String)), dialogs As New List(Of String)
        For Each name In {"PlanCache", "SPLogicalWrites", "OneTimeUseQueries", "NeedsParameters", "ActiveQueries", "Blocking"}
            r(name) = New List(Of String)
        Next
        RunProgram(ReadTheDialogs(dialogs), ServerTests.DatabasesShown(New List(Of String)),
                   OpenSalesReport("PlanCache"), Shown("Plan Cache for Sales", r("PlanCache")),
                   DoubleClickRow("1"), DialogsSeen(dialogs, 1),
                   OpenSalesReport("SPLogicalWrites"), Shown("Stored Procs by Logical Writes for Sales", r("SPLogicalWrites")),
                   OpenSalesReport("OneTimeUseQueries"), Shown("One Time Use Queries for Sales", r("OneTimeUseQueries")),
                   DoubleClickRow("1"), DialogsSeen(dialogs, 2),
                   OpenSalesReport("NeedsParameters"), Shown("Top Queries Needing Params for Sales", r("NeedsParameters")),
                   DoubleClickRow("3"), DialogsSeen(dialogs, 3),
                   OpenSalesReport("ActiveQueries"), Shown("Active Queries for Sales", r("ActiveQueries")),
                   DoubleClickRow("54"), DialogsSeen(dialogs, 4),
                   OpenSalesReport("Blocking"), Shown("Blocking queries for Sales", r("Blocking"), 0),
                   DoubleClickRow("54"), DialogsSeen(dialogs, 5))
        Assert.Equal({"1|2|Compiled Plan|Adhoc|40 KB|SELECT TOP 10 * FROM dbo.Orders ORDER BY OrderDate DESC",
                      "12|2|Compiled Plan|Prepared|24 KB|(@id int)SELECT * FROM dbo.Orders WHERE OrderId = @id"}, r("PlanCache"))
        Assert.Equal({"usp_ShipOrder|5000|50.00|100|0.50|2.50|0.03"}, r("SPLogicalWrites"))
        ' The size column is read as KB.
        Assert.Equal({"40 KB|SELECT TOP 10 * FROM dbo.Orders ORDER BY OrderDate DESC", "16 KB|SELECT Name FROM dbo.Customers WHERE CustomerId = 12"}, r("OneTimeUseQueries"))
        Assert.Equal({"3|SELECT * FROM dbo.Orders WHERE CustomerId ='@?'"}, r("NeedsParameters"))
        Assert.Equal({"54|53|1500|LCK_M_S|SELECT * FROM dbo.Orders WHERE OrderId = @id", "53|0|0||UPDATE dbo.Orders SET Shipped = 1 WHERE OrderId = @id"}, r("ActiveQueries"))
        ' A blocked session is indented under its blocker; its query opens without the indent.
        Assert.Equal({"53|0|53|UPDATE dbo.Orders SET Shipped = 1 WHERE OrderId = @id", "54|53|53 > 54|.   SELECT * FROM dbo.Orders WHERE OrderId = @id"}, r("Blocking"))
        ' The first of the matching plans is the one kept: the others are the saving.
        Assert.Equal({"Query Advisor: SELECT TOP 10 * FROM dbo.Orders ORDER BY OrderDate DESC",
                      "One Time Use Queries Advisor: SELECT TOP 10 * FROM dbo.Orders ORDER BY OrderDate DESC | ""optimize for ad hoc workloads"" is off: turning it on keeps only a small plan stub for a query run once.",
                      "Queries Needing Parameters Advisor: Parameterizing the following query will save 32 KB in the plan cache. | 24 KB SELECT * FROM dbo.Orders WHERE CustomerId = 7 | 16 KB SELECT * FROM dbo.Orders WHERE CustomerId = 8 | 16 KB SELECT * FROM dbo.Orders WHERE CustomerId = 9",
                      "Query Advisor: SELECT * FROM dbo.Orders WHERE OrderId = @id",
                      "Blocking Query: SELECT * FROM dbo.Orders WHERE OrderId = @id"}, dialogs)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J53_PlanCacheIOOneTimeUseNeedsParamsActiveAndBlockingQueries()
        Using sql As New StandIn("queries.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("QueriesTests.QueryPages")
            ' The advisor finds the plans of the same shape: each masked literal matches anything.
            Assert.Contains("@queryToFind=N'SELECT * FROM dbo.Orders WHERE CustomerId =%%'", sql.Log())
        End Using
    End Sub

    ''' <summary>
    ''' The name and value of each point of a chart drawn by NumbersWithLabels or HorizontalBars.
    ''' </summary>
    Private Shared Function Points(ByVal chart As Control) As String()
        Dim count As Integer = CInt(Field(chart, "numColumns"))
        Dim names() As String = Field(chart, "names"), values() As Double = Field(chart, "chartPoints")
        Return Enumerable.Range(0, count).Select(Function(i) names(i) & "=" & values(i)).ToArray()
    End Function

    ''' <summary>
    ''' A step that clicks the picture of the dashboard's chart of type T at x (the fraction of its
    ''' width), as the mouse delivers it.
    ''' </summary>
    Private Shared Function ClickDashboard(Of T As Control)(ByVal x As Double) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim picture As Control = Descendants(main).OfType(Of T)().First().Controls.Find("PictureBox1", True)(0)
                   Dim onClick As MethodInfo = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                   main.BeginInvoke(New Action(Sub() onClick.Invoke(picture, {New MouseEventArgs(MouseButtons.Left, 1, CInt(picture.Width * x), 5, 0)})))
                   Return True
               End Function
    End Function

    Private Shared Function OpenSales(ByVal main As MainForm) As Boolean
        main.Tree.SelectedNode = Nothing
        main.Tree.SelectedNode = ServerTests.ServerNode(main).Nodes("Sales")
        Return True
    End Function

    ''' <summary>
    ''' A step waiting for the four SSRS dashboards of the overview to be drawn; what they show
    ''' goes to shown (overview numbers, report speeds, users, hours of the last 24).
    ''' </summary>
    Private Shared Function DashboardsShown(ByVal shown As List(Of String())) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim all As List(Of Control) = Descendants(main).ToList()
                   If all.OfType(Of SsrsOverviewNumbers).Count = 0 OrElse all.OfType(Of SsrsReportSpeed).Count = 0 OrElse
                      all.OfType(Of ssrsUsers).Count = 0 OrElse all.OfType(Of SsrsByTime).Count = 0 Then Return False
                   Dim byTime As StackedBarChart = all.OfType(Of SsrsByTime).First().StackedBarChart1
                   Dim now As String()() = {Points(all.OfType(Of SsrsOverviewNumbers).First().NumbersWithLabels1),
                                            Points(all.OfType(Of SsrsReportSpeed).First().NumbersWithLabels1),
                                            Points(all.OfType(Of ssrsUsers).First().HorizontalBars1),
                                            CType(Field(byTime, "xAxisText"), String()).Take(CInt(Field(byTime, "numColumns"))).ToArray()}
                   If now(0).Length < 5 OrElse now(1).Length < 5 OrElse now(2).Length < 2 OrElse now(3).Length < 2 Then Return False
                   shown.Clear()
                   shown.AddRange(now)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A row without its date cell: dates show in the culture of the machine.
    ''' </summary>
    Private Shared Function WithoutDate(ByVal row As String, ByVal dateCell As Integer) As String
        Dim cells As List(Of String) = row.Split("|"c).ToList()
        cells.RemoveAt(dateCell)
        Return String.Join("|", cells)
    End Function

    Private Shared Sub SsrsDashboards()
        Dim dashboards As New List(Of String()), again As New List(Of String()), r As New Dictionary(Of String, List(Of String))
        For Each name In {"Recent", "Users", "Speed"}
            r(name) = New List(Of String)
        Next
        Dim speedTitle As String = ""
        RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                   AddressOf OpenSales, DashboardsShown(dashboards),
                   ClickDashboard(Of SsrsByTime)(0.5), Shown("SSRS Reports Run (last 24 hours) for Sales", r("Recent")),
                   AddressOf OpenSales, DashboardsShown(again),
                   ClickDashboard(Of ssrsUsers)(0.5), Shown("SSRS Report Users for Sales", r("Users")),
                   AddressOf OpenSales, DashboardsShown(again),
                   ClickDashboard(Of SsrsReportSpeed)(0.7),
                   Function(main)
                       speedTitle = main.GenericPageTitle.Text
                       Return Shown(speedTitle, r("Speed"))(main) AndAlso speedTitle.StartsWith("SSRS Report Speed for ")
                   End Function)
        Assert.Equal({"All Reports=20", "Run Last 90 Days=12", "Run Last 30 Days=9", "Run Last 7 Days=5", "Run Last 24 Hours=2"}, dashboards(0))
        ' Report counts by their average run time.
        Assert.Equal({"> 10 min=0", "1 to 10 min=0", "10 to 60 sec=0", "1 to 10 sec=1", "< 1 sec=1"}, dashboards(1))
        Assert.Equal({"CORP\ann=4", "CORP\bob=1"}, dashboards(2))
        Assert.Equal({"8AM", "9AM"}, dashboards(3))
        Assert.Equal({"Sales by Region|/Sales/Sales by Region|CORP\ann|1200|300|500|rsSuccess|20480|150", "Stock|/Stock|CORP\bob|100|50|50|rsSuccess|4096|12"},
                     r("Recent").Select(Function(row) WithoutDate(row, 3)))
        Assert.Equal({"CORP\ann|4", "CORP\bob|1"}, r("Users").Select(Function(row) WithoutDate(row, 2)))
        Assert.Equal({"Sales by Region|/Sales/Sales by Region|0:02.00|0:03.50|0:08.00|4"}, r("Speed"))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J42_SsrsDashboardsOfAReportServerDatabaseAndTheirDrillDowns()
        Using sql As New StandIn("queries.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("QueriesTests.SsrsDashboards")
            ' The clicked bar of the report speeds is the filter of the list it opens.
            Assert.Contains("HAVING AVG(l.TimeDataRetrieval + l.TimeProcessing + l.TimeRendering) / 1000.0 BETWEEN 1 AND 9.99999", sql.Log())
        End Using
    End Sub

End Class
