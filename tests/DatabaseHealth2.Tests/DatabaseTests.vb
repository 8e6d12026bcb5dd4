Imports System.Reflection
Imports DatabaseHealthComponents.ChartsAndGraphs

''' <summary>
''' The server reports with charts (J30-J32) and the real-time database overview (J41), each
''' opened as a user does after the server was connected, against tests/data/database.data.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' A step that posts a user's left click on the chart at the point given, as the mouse
    ''' delivers it.
    ''' </summary>
    Private Shared Function ClickAt(ByVal chart As Func(Of Control), ByVal at As Func(Of Control, Drawing.Point)) As Func(Of MainForm, Boolean)
        ' The chart is asked for when the step runs, because the variable behind it is only set by
        ' an earlier step.
        Return Function(main)
                   Dim c As Control = chart()
                   ' OnMouseClick is protected, so it is reached by reflection, as in the other
                   ' page tests.
                   Dim onMouseClick As MethodInfo = GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                   ' Both the click point and the call are computed inside the posted action, on
                   ' the form's thread.
                   main.BeginInvoke(New Action(Sub() onMouseClick.Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, at(c).X, at(c).Y, 0)})))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step waiting for the report's chart on the main form.
    ''' </summary>
    Private Shared Function ChartShown(Of T As Control)(ByVal found As Action(Of T)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   ' Only the form's direct children are searched; found is called with the chart
                   ' once it is there, and the step then reports True.
                   Dim chart As T = main.Controls.OfType(Of T)().FirstOrDefault()
                   If chart IsNot Nothing Then found(chart)
                   Return chart IsNot Nothing
               End Function
    End Function

    ''' <summary>
    ''' A point in the half pie's first slice, the leftmost: half way out from the centre and a
    ''' little above the flat edge.
    ''' </summary>
    Private Shared Function InTheFirstSlice(ByVal pie As Control) As Drawing.Point
        Dim geometry() As Object = {Nothing, Nothing}
        ' getPieGeometry returns centre and radius through its two ByRef parameters, which
        ' reflection writes back into the array.
        pie.GetType().GetMethod("getPieGeometry", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pie, geometry)
        Dim center As Drawing.PointF = geometry(0), radius As Single = geometry(1)
        ' For example, a centre of (200, 150) and a radius of 100 give (150, 125), left of the
        ' centre by half the radius and above it by a quarter.
        Return New Drawing.Point(CInt(center.X - radius / 2), CInt(center.Y - radius / 4))
    End Function

    Private Shared Sub CpuByDatabase()
        Dim pie As HalfPie = Nothing
        ' The steps wait for the databases, open CPU by Database from the server's menu, wait for
        ' the half pie, click its first slice and wait for Sales to be selected.
        RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                   ClickMenu(AddressOf ServerTests.ServerMenu, "CPU by Database"),
                   ChartShown(Of HalfPie)(Sub(c) pie = c),
                   ClickAt(Function() pie, AddressOf InTheFirstSlice),
                   Function(main) main.Tree.SelectedNode IsNot Nothing AndAlso main.Tree.SelectedNode.Name = "Sales")
        ' Percentages times ten, largest CPU first.
        Assert.Equal({600L, 300L, 100L}, Field(pie, "values"))
        ' Sales is the first, leftmost slice, so the click in it selects the Sales node.
        Assert.Equal({"Sales", "Archive", "master"}, Field(pie, "labels"))
        ' No message box was shown during the run.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J30_CpuByDatabaseDrawsTheHalfPieAndAClickedSliceOpensItsDatabase()
        Using sql As New StandIn("database.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ' The server is connected in one process and the report runs in the next.
            StartInNewProcess("DatabaseTests.CpuByDatabase")
        End Using
    End Sub

    Private Shared Sub DatabasesBySize()
        Dim treeMap As TreeMapChart = Nothing
        RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                   ClickMenu(AddressOf ServerTests.ServerMenu, "Databases by Size"),
                   ChartShown(Of TreeMapChart)(Sub(c) treeMap = c),
                   ClickAt(Function() treeMap, Function(c) New Drawing.Point(2, 2)),
                   Function(main) main.GenericPageTitle.Text = "Table Sizes for Sales")
        ' Total MB; the largest takes the top left corner.
        Assert.Equal({1000, 400, 5}, Field(treeMap, "values"))
        Assert.Equal({"Sales", "Archive", "master"}, Field(treeMap, "labels"))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J31_DatabasesBySizeDrawsTheTreeMapAndAClickedDatabaseOpensItsTableSizes()
        Using sql As New StandIn("database.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("DatabaseTests.DatabasesBySize")
        End Using
    End Sub

    Private Shared Sub LargeTables()
        Dim sunburst As SunburstChart = Nothing
        RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                   ClickMenu(AddressOf ServerTests.ServerMenu, "Large Tables"),
                   ChartShown(Of SunburstChart)(Sub(c) sunburst = c))
        ' The inner ring holds the databases (GB), the next their tables.
        Dim databases As IEnumerable(Of Object) = Field(Field(sunburst, "root"), "children")
        Assert.Equal({"Sales", "Archive"}, databases.Select(Function(d) CStr(Field(d, "name"))))
        Assert.Equal({120L, 80L}, databases.Select(Function(d) CLng(Field(d, "value"))))
        ' The first database's children are Sales's tables, largest first.
        Dim tables As IEnumerable(Of Object) = Field(databases(0), "children")
        Assert.Equal({"[dbo].[Orders]", "[dbo].[Customers]"}, tables.Select(Function(t) CStr(Field(t, "name"))))
        Assert.Equal({60L, 30L}, tables.Select(Function(t) CLng(Field(t, "value"))))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J32_LargeTablesDrawsTheSunburstOfTablesByDatabase()
        Using sql As New StandIn("database.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("DatabaseTests.LargeTables")
        End Using
    End Sub

    ''' <summary>
    ''' The texts of the control and of all controls inside it.
    ''' </summary>
    Private Shared Function Texts(ByVal c As Control) As IEnumerable(Of String)
        ' Depth-first: a control's text comes before the texts of the controls inside it.
        Return {c.Text}.Concat(c.Controls.Cast(Of Control).SelectMany(AddressOf Texts))
    End Function

    Private Shared Sub DatabaseOverview()
        Dim shown As New List(Of String), warnings As New List(Of String), connections As List(Of Integer) = Nothing, cacheHitTitle As String = ""
        RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                   Function(main)
                       ' Sales is selected directly under the server node, without expanding it.
                       main.Tree.SelectedNode = ServerTests.ServerNode(main).Nodes("Sales")
                       Return True
                   End Function,
                   Function(main)
                       Dim overview As Control = main.Controls("DatabaseOverview")
                       ' Until the overview page is added, overview is Nothing and so is list;
                       ' Find with True searches nested controls.
                       Dim list = overview?.Controls.Find("WarningsAndErrorsListView", True).OfType(Of ListView).FirstOrDefault()
                       ' Waits until at least two warnings are listed.
                       If list Is Nothing OrElse list.Items.Count < 2 Then Return False
                       warnings = list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text).ToList()
                       shown = Texts(overview).ToList()
                       connections = Field(overview.Controls.Find("DbhLineChart1", True)(0), "points")
                       cacheHitTitle = Field(overview.Controls.Find("StackedBarChart1", True)(0), "title")
                       ' Also waits for data in the connections chart and for the cache hit title
                       ' to end with "%", so that the assertions below see filled charts.
                       Return connections.Count > 0 AndAlso cacheHitTitle.EndsWith("%")
                   End Function)
        ' Each label must match a control's whole text, including the double spaces.
        For Each label As String In {"Data allocated = 1000 MB  used = 500 MB", "Log allocated = 250 MB  used = 1 MB", "VLF Count = 300",
                                     "Full backups in the last 24 hours: 1", "Log backups in the last 24 hours: 24", "Recovery Model: FULL"}
            Assert.Contains(label, shown)
        Next
        Assert.Equal("Buffer Cache Hit Ratio 99.5%", cacheHitTitle)
        ' 7 is the first point of the connections line chart.
        Assert.Equal(7, connections(0))
        ' A double-click opens the second column's help link.
        Assert.Equal({"Obsolete Page Verify Option TORN_PAGE_DETECTION|https://monitor-help.example/obsolete-page-verify-option",
                      "Database Set to AutoShrink|https://monitor-help.example/autoshrink_on"}, warnings)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J41_TheDatabaseOverviewShowsDiskBackupsCacheConnectionsAndWarnings()
        Using sql As New StandIn("database.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("DatabaseTests.DatabaseOverview")
        End Using
    End Sub

End Class
