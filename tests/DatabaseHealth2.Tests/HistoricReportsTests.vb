Imports System.Reflection

''' <summary>
''' The historic reports (J60-J63) against one stand-in that is both the monitored instance and the
''' server of the historic database (tests/data/historicreports.data). The historic connection is
''' put into the settings as the connect dialog saves it for an instance ("HistoryDB").
''' </summary>
Public Class HistoricReportsTests

    ''' <summary>
    ''' What ConnectToDatabase saves for SaveType "HistoryDB": the SQL login's connect string,
    ''' encrypted, under DBHealthHistory_ and the instance's name (@@SERVERNAME).
    ''' </summary>
    Private Shared Sub ConfigureTheHistoricDatabase(ByVal server As String)
        Dim settings As New MyXmlSettingsFile()
        settings.Reload()
        settings.SetValue("DBHealthHistory_SQLBOX", New SimpleAES("ENCRYPTION_PASSPHRASE").EncryptData("server=" & server & ";user id=sa;Password=secret"))
        settings.Save()
    End Sub

    Private Shared Function CurrentChart(ByVal main As MainForm) As Object
        Return Field(main, "m_currentChart")
    End Function

    Private Shared Function SalesNode(ByVal main As MainForm) As TreeNode
        Return ServerTests.ServerNode(main).Nodes("Sales")
    End Function

    ''' <summary>
    ''' A step: the user expands Sales in the tree, which fills in its reports.
    ''' </summary>
    Private Shared Function ExpandSales(ByVal main As MainForm) As Boolean
        If SalesNode(main) Is Nothing Then Return False
        SalesNode(main).Expand()
        Return SalesNode(main).Nodes.ContainsKey("Historic")
    End Function

    ''' <summary>
    ''' A step waiting for the server overview's historic waits chart, filled by its worker.
    ''' </summary>
    Private Shared Function HistoricWaitsChartShown(ByVal main As MainForm) As Boolean
        If main.m_currentPanel Is Nothing OrElse main.m_currentPanel.Name <> "ServerOverview" Then Return False
        Dim chart = Descendants(main.m_currentPanel).OfType(Of HistoricWaitsByDayForInstance).FirstOrDefault()
        Return chart IsNot Nothing AndAlso CLng(Field(chart, "pointCount")) = 2
    End Function

    ''' <summary>
    ''' A click on a bar of the instance's historic waits chart (its ChartClicked).
    ''' </summary>
    Private Shared Function ClickTheHistoricWaitsChart(ByVal main As MainForm) As Boolean
        GetType(MainForm).GetMethod("historicWaitsByDayForInstance_ChartClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {main, 10, 10, "12/14/2026"})
        Return True
    End Function

    ''' <summary>
    ''' A click on one of the waits report's toolbar buttons (labels named as the choice).
    ''' </summary>
    Private Shared Function ClickToolbar(ByVal name As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim button As Control = main.m_toolbarPanel.Controls(name)
                   main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(button, {EventArgs.Empty})))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step waiting for the waits report's list (no mode pending); its rows go to rows.
    ''' </summary>
    Private Shared Function WaitsListShown(ByVal rows As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   If main.Timer1.Enabled OrElse lv Is Nothing OrElse lv.Name <> "HistoricWaitsListView" OrElse lv.Items.Count = 0 Then Return False
                   rows.Clear()
                   rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step: the chart now shown is of the type named; what it shows goes to seen.
    ''' </summary>
    Private Shared Function ChartIs(ByVal typeName As String, ByVal seen As List(Of String), ByVal describe As Func(Of Object, String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   If CurrentChart(main) Is Nothing OrElse CurrentChart(main).GetType().Name <> typeName Then Return False
                   seen.Add(describe(CurrentChart(main)))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' The day and query views draw with the chart library's Chart; the list below it holds the
    ''' same rows.
    ''' </summary>
    Private Shared Function TypeNameOf(ByVal c As Object) As String
        Return c.GetType().Name
    End Function

    Private Shared Function Slices(ByVal p As Object) As String
        Dim values() As Double = Field(p, "chartPoints")
        Dim names() As String = Field(p, "names")
        Return String.Join(" ", Enumerable.Range(0, CInt(Field(p, "numColumns"))).Select(Function(i) names(i) & "=" & values(i)))
    End Function

    ''' <summary>
    ''' A user's click on the first bar of the day view's chart (its Click zooms in, as its double
    ''' click does), low on the bar.
    ''' </summary>
    Private Shared Function ClickTheFirstBar(ByVal main As MainForm) As Boolean
        Dim chart As Control = CurrentChart(main)
        Dim y As Integer = chart.ClientSize.Height - 22
        Dim x As Integer = Enumerable.Range(0, chart.ClientSize.Width).First(Function(i) CObj(chart).HitTest(i, y).PointIndex = 0)
        main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(chart, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})))
        Return True
    End Function

    ''' <summary>
    ''' A step: a user's click on the slice named name of the pie chart now shown.
    ''' </summary>
    Private Shared Function ClickTheSlice(ByVal name As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim pie = TryCast(CurrentChart(main), PieChart)
                   If main.Timer1.Enabled OrElse pie Is Nothing Then Return False
                   Dim index As Integer = Array.IndexOf(CType(Field(pie, "names"), String()), name)
                   Dim box As PictureBox = pie.PictureBox1
                   Dim at = (From x In Enumerable.Range(0, box.Width \ 3) From y In Enumerable.Range(0, box.Height \ 3)
                             Where pie.getClickedObject(x * 3, y * 3) = index Select New Drawing.Point(x * 3, y * 3)).First()
                   main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0)})))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step waiting for the waits report to settle on the zoom named; what then holds goes to
    ''' seen.
    ''' </summary>
    Private Shared Function Settled(ByVal range As String, ByVal seen As List(Of String), ByVal describe As Func(Of MainForm, String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   If main.Timer1.Enabled OrElse main.m_toolbarHistoricRange <> range OrElse main.GenericProgressBar.Visible Then Return False
                   seen.Add(describe(main))
                   Return True
               End Function
    End Function

    Private Shared Sub WaitsReport()
        Dim byDay As New List(Of String), afterScroll As New List(Of String), charts As New List(Of String)
        Dim ignored As New List(Of String), advisor As String = "", zooms As New List(Of String)
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       If TypeOf f Is IgnoreWaits Then
                           ignored.AddRange(CType(f, IgnoreWaits).ListBox1.Items.Cast(Of String))
                           ClickButton(f, "OK_Button")
                       ElseIf TypeOf f Is HistoricQueryWaitsAdvisor Then
                           Dim a = CType(f, HistoricQueryWaitsAdvisor)
                           advisor = a.DatabaseLabel.Text & " " & String.Join(" ", a.WaitsListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "=" & i.SubItems(1).Text)) & " " & a.TotalLabel.Text
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   AddressOf OnTheLicencePage, SelectNode(AddressOf ServerTests.ServerNode), AddressOf HistoricWaitsChartShown,
                   AddressOf ClickTheHistoricWaitsChart, WaitsListShown(byDay), ChartIs("Chart", charts, AddressOf TypeNameOf),
                   ClickToolbar("ViewByDatabase"), ChartIs("PieChart", charts, AddressOf Slices),
                   ClickToolbar("ViewByLogin"), ChartIs("PieChart", charts, AddressOf Slices),
                   ClickToolbar("ViewByHost"), ChartIs("PieChart", charts, AddressOf Slices),
                   ClickToolbar("ViewByQuery"), ChartIs("Chart", charts, AddressOf TypeNameOf),
                   ClickToolbar("ViewByDay"), ChartIs("Chart", charts, AddressOf TypeNameOf),
                   ClickToolbar("GranularityHour"), Function(main) main.m_toolbarHistoricGranularity = "GranularityHour",
                   ClickToolbar("Zoom2Weeks"), Function(main) main.m_toolbarHistoricRange = "Zoom2Weeks",
                   ClickToolbar("HideCXPACKET"), ClickToolbar("HideTRACEWRITE"),
                   Function(main)
                       Dim bar As HScrollBar = Field(main, "m_scrollBar")
                       bar.Value = bar.Minimum
                       Return True
                   End Function,
                   WaitsListShown(afterScroll),
                   ClickToolbar("HideOthers"), Function(main) ignored.Count > 0,
                   Function(main)
                       main.m_currentListView.Items(0).Selected = True
                       main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main.m_currentListView, {EventArgs.Empty})))
                       Return True
                   End Function,
                   Function(main) advisor <> "",
                   AddressOf ClickTheFirstBar, Settled("Zoom1Hour", zooms, Function(main) main.m_toolbarHistoricGranularity),
                   ClickToolbar("Zoom1Year"), Settled("Zoom1Year", zooms, Function(main) CType(Field(main, "m_scrollBar"), HScrollBar).Visible.ToString()),
                   ClickToolbar("Zoom1Minute"), Settled("Zoom1Minute", zooms, Function(main) main.m_toolbarHistoricGranularity),
                   ClickToolbar("Zoom2Months"), Settled("Zoom2Months", zooms, Function(main) main.m_toolbarHistoricGranularity),
                   ClickToolbar("ViewByDatabase"), ClickTheSlice("Sales"),
                   Function(main) main.m_toolbarHistoricType = "ViewByDay" AndAlso Settled("Zoom2Months", zooms, Function(m) m.m_toolbarHistoricDatabase)(main))
        Assert.Equal({"400000|Sales|SELECT * FROM dbo.Orders WHERE Shipped = 0", "100000|Archive|UPDATE dbo.Customers SET Active = 1"}, byDay)
        Assert.Equal(byDay, afterScroll)
        Assert.Equal({"Chart", "Sales=400000 Archive=100000", "webapp=450000 sa=50000", "WEB01=500000", "Chart", "Chart"}, charts)
        Assert.Equal({"SLEEP_TASK"}, ignored)
        Assert.Equal("Database: Sales PAGEIOLATCH_SH=300,000 LCK_M_S=100,000 Total wait time in the last 30 days: 400,000 ms", advisor)
        ' A click on the first bar zooms from hours to minutes; the year zoom shows its scroll bar;
        ' two months after the minute zoom go back to days; a click on Sales filters the day view.
        Assert.Equal({"GranularityMinute", "True", "GranularitySecond", "GranularityDay", "Sales"}, zooms)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J60_HistoricWaitsReportItsViewsToolbarIgnoredWaitsAndQueryAdvisor()
        Using sql As New StandIn("historicreports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ConfigureTheHistoricDatabase(sql.Server)
            StartInNewProcess("HistoricReportsTests.WaitsReport")
            ' Both hidden wait types were left out of the queries that followed.
            Assert.Contains("NOT IN ('CXPACKET', 'TRACEWRITE')", sql.Log())
        End Using
    End Sub

    ''' <summary>
    ''' Holds the Ctrl key down, or lets it go, in Mono's keyboard state (what Control.ModifierKeys
    ''' reads), as a user's Ctrl+click holds it.
    ''' </summary>
    Private Shared Sub HoldCtrl(ByVal down As Boolean)
        Dim keyboard As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim keys() As Byte = Field(keyboard, "key_state_table")
        keys(Windows.Forms.Keys.ControlKey) = If(down, CByte(&H80), CByte(0))
    End Sub

    Private Shared Sub HistoricViewer()
        Dim title As String = "", connection As Data.ConnectionState = Data.ConnectionState.Closed, points() As String = {}, days As Integer, lineAtTheRightEdge() As Double = {}
        Dim daysAgain As Integer, zeroDayDrawn As Boolean
        RunProgram(AddressOf AcceptAsAUser,
                   AddressOf OnTheLicencePage, SelectNode(AddressOf ServerTests.ServerNode), AddressOf HistoricWaitsChartShown,
                   Function(main)
                       HoldCtrl(True)
                       Assert.Equal(Windows.Forms.Keys.Control, Control.ModifierKeys)
                       ClickTheHistoricWaitsChart(main)
                       HoldCtrl(False)
                       Return True
                   End Function,
                   Function(main)
                       If main.Timer1.Enabled OrElse main.m_currentPanel Is Nothing OrElse main.m_currentPanel.Name <> "HistoricViewerPanel" Then Return False
                       Dim viewer As HistoricViewer = main.m_currentPanel.Controls.OfType(Of HistoricViewer).Single()
                       If Not viewer.Controls.OfType(Of DateSliderLineGraph).Any() Then Return False
                       title = main.GenericPageTitle.Text
                       connection = CType(Field(viewer, "m_sharedHistoryConnection"), Data.SqlClient.SqlConnection).State
                       Dim graph As LineGraph = CType(Field(viewer, "m_dslg"), DateSliderLineGraph).LineGraph1
                       Dim image As Drawing.Bitmap = graph.PictureBox1.Image
                       If image Is Nothing Then Return False
                       lineAtTheRightEdge = Enumerable.Range(0, image.Height).Where(Function(y) image.GetPixel(image.Width - 1, y).R < 128).Select(Function(y) y / image.Height).ToArray()
                       points = CType(Field(graph, "points"), LineGraphPoint()).Select(Function(p) p.getDateTime().ToString("MM/dd") & "=" & p.getPointValue()).ToArray()
                       days = CInt(Field(graph, "numPointsDay"))
                       Return True
                   End Function,
                   Function(main)
                       Dim slider As DateSliderLineGraph = Field(main.m_currentPanel.Controls.OfType(Of HistoricViewer).Single(), "m_dslg")
                       ' Condensed a second time, as after more points, the days stay the same.
                       slider.condensePoints()
                       daysAgain = CInt(Field(slider.LineGraph1, "numPointsDay"))
                       ' The user narrows the sliders to the middle day, whose waits are 0.
                       Dim shown As Drawing.Image = slider.LineGraph1.PictureBox1.Image
                       GetType(DateSliderLineGraph).GetField("leftSliderPercentage", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(slider, 40.0)
                       GetType(DateSliderLineGraph).GetField("rightSliderPercentage", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(slider, 60.0)
                       GetType(DateSliderLineGraph).GetMethod("sliderMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(slider, Nothing)
                       zeroDayDrawn = slider.LineGraph1.PictureBox1.Image IsNot shown
                       Return True
                   End Function)
        Assert.Equal("Database Health Monitor - Historic Viewer", title)
        Assert.Equal(Data.ConnectionState.Open, connection)
        ' The instance's waits by day from its first sample to its last, in date order.
        Assert.Equal({"12/04=100000", "12/05=0", "12/14=200000"}, points)
        Assert.Equal(3, days)
        Assert.Equal(3, daysAgain)
        Assert.True(zeroDayDrawn)
        ' The line runs to the last day's point, the largest, at the graph's top right corner.
        Assert.NotEmpty(lineAtTheRightEdge)
        Assert.True(lineAtTheRightEdge.Max() < 0.25, "the line meets the right edge at " & String.Join(", ", lineAtTheRightEdge) & " of the height")
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J61_CtrlClickOnTheInstancesHistoricWaitsOpensTheHistoricViewer()
        Using sql As New StandIn("historicreports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ConfigureTheHistoricDatabase(sql.Server)
            StartInNewProcess("HistoricReportsTests.HistoricViewer")
        End Using
    End Sub

    ''' <summary>
    ''' The columns of a chart tile of the overviews: its StackedBarChart's points.
    ''' </summary>
    Private Shared Function Columns(ByVal tile As Control) As Integer
        Return CInt(Field(tile.Controls.Find("StackedBarChart1", True)(0), "numColumns"))
    End Function

    Private Shared Sub DatabaseOverview()
        Dim title As String = "", columnsShown As New List(Of Integer)
        RunProgram(AddressOf AcceptAsAUser,
                   AddressOf OnTheLicencePage, AddressOf ExpandSales, SelectNode(Function(main) SalesNode(main).Nodes("Historic")),
                   Function(main)
                       If main.Timer1.Enabled OrElse main.m_currentPanel Is Nothing OrElse main.m_currentPanel.Name <> "HistoricOverview" Then Return False
                       Dim all = Descendants(main.m_currentPanel).ToList()
                       Dim tiles As Control() = {all.OfType(Of HistoricWaitsByDayForDatabase).FirstOrDefault(), all.OfType(Of HistoricPlanCacheHitRatioForDatabase).FirstOrDefault(),
                                                 all.OfType(Of HistoricPageLifeExpectancyForDatabase).FirstOrDefault(), all.OfType(Of HistoricCPUForDatabase).FirstOrDefault()}
                       If tiles.Any(Function(t) t Is Nothing) OrElse tiles.Any(Function(t) Columns(t) < 2) Then Return False
                       columnsShown.AddRange(tiles.Select(AddressOf Columns))
                       title = main.GenericPageTitle.Text
                       Return True
                   End Function)
        Assert.Equal("Historic Overview: Sales", title)
        ' Two days of waits, two hours of plan cache hit ratio, page life expectancy and CPU.
        Assert.Equal({2, 2, 2, 2}, columnsShown)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J62_TheHistoricDatabaseOverviewShowsWaitsPlanCachePageLifeAndCpu()
        Using sql As New StandIn("historicreports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ConfigureTheHistoricDatabase(sql.Server)
            StartInNewProcess("HistoricReportsTests.DatabaseOverview")
            ' The database's own waits and plan cache.
            Assert.Contains("@dbName=N'Sales'", sql.Log())
        End Using
    End Sub

    ''' <summary>
    ''' A step waiting for a newly shown heat map titled title; a user's click on its bottom right
    ''' cell (the last day's last hour) follows, and the cell's tooltip goes to tooltips.
    ''' </summary>
    Private Shared Function HeatMapClicked(ByVal title As String, ByVal tooltips As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim map = TryCast(CurrentChart(main), WeeklyHeatMap)
                   If main.Timer1.Enabled OrElse map Is Nothing OrElse main.GenericPageTitle.Text <> title OrElse map.Tag IsNot Nothing Then Return False
                   map.Tag = "seen"
                   AddHandler map.ChartClicked, Sub(ByRef sender As Object, x As Integer, y As Integer, tooltip As String) tooltips.Add(tooltip)
                   Dim onMouseClick As MethodInfo = GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                   main.BeginInvoke(New Action(Sub() onMouseClick.Invoke(map, {New MouseEventArgs(MouseButtons.Left, 1, map.Width - 3, map.Height - 3, 0)})))
                   Return True
               End Function
    End Function

    Private Shared Function HighUsageShown(ByVal rows As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   If main.Timer1.Enabled OrElse lv Is Nothing OrElse lv.Name <> "TempDBHighUseListView" OrElse lv.Tag IsNot Nothing Then Return False
                   lv.Tag = "seen"
                   rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(c) c.Text))))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step waiting for the stand-in (its log at logPath) to see closed each connection that
    ''' asked for the high TempDB usage list.
    ''' </summary>
    Private Shared Function HighUsageConnectionsClosed(ByVal logPath As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim records() As String
                   Using r As New IO.StreamReader(New IO.FileStream(logPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                       records = Text.RegularExpressions.Regex.Split(r.ReadToEnd(), "\n(?=\d{4}-)")
                   End Using
                   Dim connection = Function(record As String) record.Split(" "c)(2)
                   Dim asked = records.Where(Function(record) record.Contains("ORDER BY alloc_GB desc")).Select(connection).Distinct()
                   Return asked.Any() AndAlso asked.All(Function(c) records.Any(Function(record) connection(record) = c AndAlso record.TrimEnd().EndsWith(" disconnected")))
               End Function
    End Function

    Private Shared Sub HeatMaps(ByVal server As String, ByVal logPath As String)
        Dim tooltips As New List(Of String), fromTheMap As New List(Of String), fromTheTree As New List(Of String)
        RunProgram(AddressOf AcceptAsAUser,
                   AddressOf OnTheLicencePage, AddressOf ExpandSales, SelectNode(Function(main) SalesNode(main).Nodes("Historic").Nodes("IOByHourHistoric")),
                   HeatMapClicked("IO by Hour by Day for database " & server & " Sales", tooltips),
                   SelectNode(Function(main) SalesNode(main).Nodes("Historic").Nodes("TempDBByHourHistoric")),
                   HeatMapClicked("TempDB use by Hour by Day (historic) for " & server, tooltips), HighUsageShown(fromTheMap),
                   SelectNode(Function(main) SalesNode(main).Nodes("Historic").Nodes("TempDBHighUsageHistoric")), HighUsageShown(fromTheTree),
                   HighUsageConnectionsClosed(logPath),
                   ClickMenu(AddressOf ServerTests.ServerMenu, "CPU Load by Hour"), HeatMapClicked("CPU by Hour by Day (historic) for SQLBOX", tooltips),
                   ClickMenu(AddressOf ServerTests.ServerMenu, "Blocking by Hour"), HeatMapClicked("Blocking by Hour by Day (historic) for SQLBOX", tooltips),
                   Function(main) tooltips.Count = 4)
        Assert.Equal({"Dec 14 2026 10:00AM IO For Database: 900mb", "Dec 14 2026 10:00AM TempDB Used: 3.00",
                      "Dec 14 2026 10:00AM CPU Load: 40%", "Dec 14 2026 10:00AM Blocked: 12"}, tooltips)
        Assert.Equal(1, fromTheMap.Count)
        Assert.StartsWith("61|3.10|WEB01|webapp|SELECT * INTO #big FROM dbo.Orders", fromTheMap(0))
        Assert.Equal(fromTheMap, fromTheTree)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J63_HistoricIoTempDbCpuAndBlockingHeatMapsAndTempDbHighUsage()
        Using sql As New StandIn("historicreports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ConfigureTheHistoricDatabase(sql.Server)
            StartInNewProcess("HistoricReportsTests.HeatMaps", sql.Server, sql.LogPath)
            ' The TempDB map's clicked hour is listed, one hour long.
            Assert.Contains("@DaysToShowValue=1", sql.Log())
        End Using
    End Sub

End Class
