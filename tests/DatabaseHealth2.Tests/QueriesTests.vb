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

End Class
