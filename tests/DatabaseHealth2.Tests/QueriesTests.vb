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

End Class
