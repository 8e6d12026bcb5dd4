Imports System.Reflection
Imports DatabaseHealthComponents.ChartsAndGraphs

''' <summary>
''' The database pages of statistics, tables, files and backups (J48-J51, J55) and their advisors,
''' each opened from the database's tree node as a user does after the server was connected,
''' against tests/data/tables.data.
''' </summary>
Public Class TablesAndBackupsTests

    ''' <summary>
    ''' Steps: once the start has left the user on the licence page, the user expands the
    ''' database and selects the page's node, found by the node names below the database.
    ''' </summary>
    Private Shared Function OpenPage(ByVal database As String, ByVal ParamArray path() As String) As Func(Of MainForm, Boolean)()
        ' The start is done only when the licence page is selected and the server node exists. A
        ' node selected earlier would be replaced by the licence page, and the next step reads
        ' ServerNode without a Nothing check.
        Return {Function(main) main.Tree.SelectedNode IsNot Nothing AndAlso main.Tree.SelectedNode.Name = "SoftwareLicense" AndAlso
                               ServerTests.ServerNode(main) IsNot Nothing,
                Function(main)
                    ' Nodes(name) finds a child by its Name key and gives Nothing when it is
                    ' absent, so a wrong name throws on the next line and fails the scenario.
                    Dim node As TreeNode = ServerTests.ServerNode(main).Nodes(database)
                    node.Expand()
                    For Each name As String In path
                        ' Each level is expanded before its child is looked up, as a user opens
                        ' it. For ("RealTime", "Indexing", "Statistics") the database, RealTime
                        ' and Indexing are expanded in turn, and the last node is selected
                        ' unexpanded.
                        node.Expand()
                        node = node.Nodes(name)
                    Next
                    ' Selecting the node opens the page. The step is done at once, and the
                    ' following Shown step waits for the page to fill.
                    main.Tree.SelectedNode = node
                    Return True
                End Function}
    End Function

    ''' <summary>
    ''' A step waiting for the page titled so with its list; the rows' cells, joined by "|", go to
    ''' rows.
    ''' </summary>
    Private Shared Function Shown(ByVal title As String, ByVal rows As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   ' Returns False while the title differs or the list is missing, hidden or still
                   ' empty, so the runner tries again on a later tick. A page with no rows never
                   ' passes this step.
                   If main.GenericPageTitle.Text <> title OrElse lv Is Nothing OrElse Not lv.Visible OrElse lv.Items.Count = 0 Then Return False
                   ' Rows are replaced, not added to, so the list holds a single reading of the
                   ' page.
                   rows.Clear()
                   ' Each row becomes all its cells, item text first, joined by "|". An empty cell
                   ' leaves two bars side by side, as in the "||" of the expected rows.
                   rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
                   Return True
               End Function
    End Function

    Private Shared Function SelectRow(ByVal main As MainForm, ByVal cell As String) As ListView
        Dim lv As ListView = main.m_currentListView
        ' The first row with a cell exactly equal to cell is selected. First throws when none
        ' matches, which fails the scenario.
        lv.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = cell)).Selected = True
        Return lv
    End Function

    Private Shared Function DoubleClickRow(ByVal cell As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = SelectRow(main, cell)
                   ' OnDoubleClick is protected, so it is called by reflection. Posting it with
                   ' BeginInvoke lets a dialog it opens run its modal loop after this tick, not
                   ' inside the timer handler.
                   main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Right-clicks a row and clicks an item of the menu that opens (found among Mono's tool strips).
    ''' </summary>
    Private Shared Function RightClickRow(ByVal cell As String, ByVal itemText As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = SelectRow(main, cell)
                   ' OnMouseClick is raised with the right button, one click, at (5, 5) and no
                   ' wheel delta: the event a right-click on the list gives.
                   GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                   ' ToolStripManager keeps tool strips in a private static list of weak
                   ' references. The context menu the click opened is found through it.
                   Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
                   ' Collected targets give Nothing and other strip types fail the cast, so only
                   ' visible context menus remain.
                   Dim menus = strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).ToList()
                   ' First throws if no open menu has an item with exactly that text. Ampersands
                   ' are compared as they stand, unlike in ClickMenu.
                   Dim item As ToolStripItem = menus.SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = itemText)
                   ' The menus are closed before the click is posted, as choosing an item closes
                   ' its menu for a user. The posted click then runs after this tick.
                   menus.ForEach(Sub(m) m.Close())
                   main.BeginInvoke(New Action(AddressOf item.PerformClick))
                   Return True
               End Function
    End Function

    Private Shared Function ClickPageButton(ByVal name As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   ' Find searches the whole form. Index 0 throws when no control has that name,
                   ' and CType throws when the control is not a Button.
                   Dim b As Button = CType(main.Controls.Find(name, True)(0), Button)
                   main.BeginInvoke(New Action(AddressOf b.PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Scenario for J48, run in the process StartInNewProcess starts. It opens Statistics for
    ''' Sales, scripts the update, and updates the Orders index from its advisor. It then switches
    ''' to all databases, reads the rows again and scripts that update too.
    ''' </summary>
    Private Shared Sub Statistics()
        Dim sales As New List(Of String), all As New List(Of String), scripts As New List(Of String)
        Dim advice As String = ""
        ' The answer serves each visible window on each tick. A query window gives its script and
        ' is closed. A statistics advisor with its update button shown gives its advice and is
        ' updated; one without it is closed with OK.
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim show = TryCast(f, genericShowQuery)
                       If show IsNot Nothing Then
                           scripts.Add(show.QueryTextBox.Text)
                           ClickButton(f, "Close_Button")
                       End If
                       Dim advisor = TryCast(f, StatisticsAdvisor)
                       If advisor IsNot Nothing Then
                           If advisor.UpdateStatsButton.Visible Then
                               advice = advisor.tableName.Text & " " & advisor.IndexName.Text & ": " & advisor.RecommendationTextBox.Text
                               ClickButton(f, "UpdateStatsButton")
                           Else
                               ClickButton(f, "OK_Button")
                           End If
                       End If
                   End Sub,
                   OpenPage("Sales", "RealTime", "Indexing", "Statistics").Concat({
                   Shown("Statistics for Sales", sales),
                   ClickPageButton("btnScriptUpdate"),
                   Function(main) scripts.Count = 1,
                   DoubleClickRow("IX_Orders_Date"),
                   Function(main) advice <> "",
                   ClickPageButton("btnScriptShowForAllDatabases"),
                   Function(main) main.m_currentListView.Items.Count > 0 AndAlso main.m_currentListView.Items(0).Text = "Archive",
                   Shown("Statistics for Sales", all),
                   ClickPageButton("btnScriptUpdate"),
                   Function(main) scripts.Count = 2}).ToArray())
        ' The expected time is formatted with DateTime.ToString in the culture of this process,
        ' the one the program runs in, so the row does not depend on a fixed date format.
        Assert.Equal({"Sales|[dbo].[Customers]|PK_Customers||200|No statistics - need to update|0|0",
                      "Sales|[dbo].[Orders]|IX_Orders_Date|" & New DateTime(2026, 11, 1, 3, 0, 0).ToString() & "|1000|Old statistics - need to update|400|1"}, sales)
        ' The advisor names the index with its schema in brackets, unlike the plain IX_Orders_Date
        ' cell of the page.
        Assert.Equal("[dbo].[Orders] [Sales].IX_Orders_Date: Old statistics on one or more indexes, may cause incorrect usage of indexes, which may impact the performance of your queries. UPDATE STATISTICS.", advice)
        ' After the toggle the Archive row comes first. Only its start and end are fixed, so its
        ' middle cell is not compared.
        Assert.StartsWith("Archive|[dbo].[OldOrders]|PK_OldOrders|", all(0))
        Assert.EndsWith("|5000|Looking Fine|10|99", all(0))
        ' The one-database script begins with a lowercase use line ended by vbCrLf, while each
        ' UPDATE STATISTICS line ends with vbLf.
        Assert.Equal("use [Sales];" & vbCrLf & "UPDATE STATISTICS [dbo].[Customers];" & vbLf & "UPDATE STATISTICS [dbo].[Orders];" & vbLf, scripts(0))
        ' With all databases shown, the script has one USE and sp_updatestats pair per database,
        ' Archive before Sales.
        Assert.Equal("USE [Archive];" & vbLf & "EXEC sp_updatestats;" & vbLf & "USE [Sales];" & vbLf & "EXEC sp_updatestats;" & vbLf, scripts(1))
        ' No message box may have appeared during the scenario.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J48_StatisticsTheAllDatabasesToggleTheUpdateScriptAndTheAdvisorsUpdate()
        Using sql As New StandIn("tables.data")
            ForgetSettings()
            ' ForgetSettings runs only before the connecting process, so the scenario process
            ' starts from the settings that process left.
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("TablesAndBackupsTests.Statistics")
            Assert.Contains("UPDATE STATISTICS [Sales].[dbo].[Orders] [IX_Orders_Date]", sql.Log())
        End Using
    End Sub

    ''' <summary>
    ''' Scenario for J49. It reads the table sizes with their tree map and the size advisor for
    ''' Photos. It then reads the image compression page and its headers, and runs the compressor
    ''' from the row's menu at quality 50.
    ''' </summary>
    Private Shared Sub TableSizesAndImages()
        Dim sizes As New List(Of String), images As New List(Of String)
        Dim treeMap As TreeMapChart = Nothing
        Dim columnSizes As New List(Of String)
        Dim compressed As String = "", headers As String() = Nothing
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim advisor = TryCast(f, TableSizeAdvisor)
                       ' The advisor is read only once its wait label is hidden and both column
                       ' rows are listed. Ticks while it is still loading pass it by.
                       If advisor IsNot Nothing AndAlso Not advisor.bePatientLabel.Visible AndAlso advisor.ListView1.Items.Count = 2 Then
                           ' Only subitems 1, 3 and 5 of each row are kept, joined by "|".
                           columnSizes.AddRange(advisor.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & "|" & i.SubItems(3).Text & "|" & i.SubItems(5).Text))
                           ClickButton(f, "OK_Button")
                       End If
                       Dim compressor = TryCast(f, ImageCompressor)
                       If compressor IsNot Nothing Then
                           ' The compressor is answered twice. While its result label is empty,
                           ' quality 50 is set and Compress pressed; once a result shows, it is
                           ' recorded with table and column and OK closes the window.
                           If compressor.ResultLabel.Text = "" Then
                               compressor.QualityUpDown.Value = 50
                               ClickButton(f, "CompressButton")
                           Else
                               compressed = compressor.TableLabel.Text & " " & compressor.ColumnComboBox.Text & ": " & compressor.ResultLabel.Text
                               ClickButton(f, "OK_Button")
                           End If
                       End If
                   End Sub,
                   OpenPage("Sales", "RealTime", "DiskSpace").Concat({
                   Shown("Table Sizes for Sales", sizes),
                   Function(main) Assign(treeMap, main.Controls.OfType(Of TreeMapChart)().FirstOrDefault()) IsNot Nothing,
                   DoubleClickRow("[dbo].[Photos]"),
                   Function(main) columnSizes.Count = 2,
                   Function(main)
                       ' Image compression sits beside disk space, so the step climbs from the
                       ' selected disk space node to its parent.
                       main.Tree.SelectedNode = main.Tree.SelectedNode.Parent.Nodes("ImageCompression")
                       Return True
                   End Function,
                   Shown("Possible Image Compression Columns for Sales", images),
                   Function(main) Assign(headers, main.m_currentListView.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray()) IsNot Nothing,
                   RightClickRow("[dbo].[Photos]", "Image Compressor"),
                   Function(main) compressed <> ""}).ToArray())
        Assert.Equal({"1|[dbo].[Photos]|2|3.91 MB|2.93 MB|1000 KB|3.91 MB|0 bytes",
                      "2|[dbo].[Orders]|1000|800 KB|700 KB|100 KB|600 KB|200 KB"}, sizes)
        ' The chart's non-public values field holds the totals in KB. Photos has 4000 KB, shown as
        ' 3.91 MB (4000 / 1024 ≈ 3.906), and Orders has 800 KB.
        Assert.Equal({4000, 800}, Field(treeMap, "values"))
        ' Photos' columns add up to 1000 + 3000 = 4000 bytes. Id's 1000 bytes is 25.00, and
        ' Picture's 3000 bytes, shown as 2.93 KB (3000 / 1024 ≈ 2.93), is 75.00.
        Assert.Equal({"Id|1000 bytes|25.00", "Picture|2.93 KB|75.00"}, columnSizes)
        Assert.Equal({"1|[dbo].[Photos]|2|150.5 MB|0.0%|0.0%|50.0%|50.0%"}, images)
        ' The headers name the per-type cells of the row above: no PNG or JPG, half BMP and half
        ' PDF.
        Assert.Equal({"Row", "Table", "Rows", "Total Size", "PNG", "JPG", "BMP", "PDF"}, headers)
        ' The amount saved depends on the JPEG encoder, so only the text around it is fixed.
        Assert.Matches("^\[dbo\]\.\[Photos\] Picture: 1 of 1 images compressed, .* saved\.$", compressed)
        Assert.Empty(Messages)
    End Sub

    ''' <summary>
    ''' A single-line lambda cannot assign, since = compares there. Assign stores through ByRef and
    ''' returns the value, so a step can keep what it found and test it for Nothing in one
    ''' expression.
    ''' </summary>
    Private Shared Function Assign(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    <Fact>
    Public Sub J49_TableSizesTheirAdvisorImageCompressionAndTheImageCompressor()
        Using sql As New StandIn("tables.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("TablesAndBackupsTests.TableSizesAndImages")
            ' The bitmap is written back as a smaller JPG; the PDF is left alone.
            Dim update As String = sql.Log().Split({"rpc sp_executesql"}, StringSplitOptions.None).Single(Function(s) s.Contains("UPDATE [dbo].[Photos]"))
            Assert.Contains("UPDATE [dbo].[Photos] SET [Picture] = @image WHERE [Id] = @key", update)
            ' Only row 1 is written, and its new bytes start with FFD8, the JPEG start-of-image
            ' marker.
            Assert.Matches("@image=0xFFD8[0-9A-F]+, @key=1", update)
        End Using
    End Sub

    ''' <summary>
    ''' Scenario for J50: the tempdb files page with its bar chart, then the TempDB files advisor
    ''' opened from the data file's row menu.
    ''' </summary>
    Private Shared Sub TempDBFiles()
        Dim files As New List(Of String), advisorFiles As New List(Of String)
        Dim advice As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim advisor = TryCast(f, TempDBFilesAdvisor)
                       If advisor IsNot Nothing Then
                           ' The advisor's rows are read whole, cells joined by "|", as Shown
                           ' reads a page.
                           advisorFiles.AddRange(advisor.FilesListView.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
                           advice = advisor.RecommendationTextBox.Text
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   OpenPage("tempdb", "RealTime", "Files").Concat({
                   Shown("Files for tempdb", files),
                   Function(main) main.Controls.OfType(Of HorizontalBars)().Any(),
                   RightClickRow("D:\Data\tempdb.mdf", "Manage TempDB Files"),
                   Function(main) advice <> ""}).ToArray())
        ' The third group of each row adds up the first two. For the data file, 500 ms + 100 ms =
        ' 600 ms and 99 + 9 = 108.
        Assert.Equal({"1|Database|8 MB|500ms|99|5.0ms|100ms|9|10.0ms|600ms|108|5.5ms|D:\Data\tempdb.mdf",
                      "2|Txn Log|2 MB|10ms|9|1.0ms|200ms|19|10.0ms|210ms|28|7.2ms|D:\Log\templog.ldf"}, files)
        Assert.Equal({"tempdev|ROWS|8 MB|64 MB|D:\Data\tempdb.mdf", "templog|LOG|2 MB|10%|D:\Log\templog.ldf"}, advisorFiles)
        ' One data file for four logical processors leaves 4 − 1 = 3 files to add.
        Assert.Equal("TempDB has 1 data file(s) for 4 logical processor(s). Add 3 data file(s), so there are 4.", advice)
        ' The menu item still tells the user it is not finished before it opens the advisor.
        Assert.Equal({"Not Yet Implemented."}, Messages)
    End Sub

    <Fact>
    Public Sub J50_FilesForTheDatabaseAndTheTempDBFilesAdvisor()
        ' Only the scenario's own assertions are checked. A failure there makes its process exit
        ' with 1, and StartInNewProcess then fails this test.
        Using sql As New StandIn("tables.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("TablesAndBackupsTests.TempDBFiles")
        End Using
    End Sub

    ''' <summary>
    ''' Scenario for J51. It reads the tables-with-triggers, identity, big clustered, unclustered
    ''' and partitioned pages of Sales in turn, then the partition advisor for Sales2026.
    ''' </summary>
    Private Shared Sub TablePages()
        Dim triggers As New List(Of String), identity As New List(Of String), bigClustered As New List(Of String)
        Dim unclustered As New List(Of String), partitioned As New List(Of String), partitions As New List(Of String)
        Dim partitionLabels As String = ""
        ' open selects a node directly under Sales' RealTime by name. The two indexing pages are
        ' one level deeper and get their own steps.
        Dim open As Func(Of String, Func(Of MainForm, Boolean)) =
            Function(name) Function(main)
                               main.Tree.SelectedNode = ServerTests.ServerNode(main).Nodes("Sales").Nodes("RealTime").Nodes(name)
                               Return True
                           End Function
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim advisor = TryCast(f, PartitionedTableAdvisor)
                       If advisor IsNot Nothing Then
                           ' The advisor's partitions are read whole, and its two labels are
                           ' joined with " / " for one comparison.
                           partitions.AddRange(advisor.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
                           partitionLabels = advisor.Label1.Text & " / " & advisor.Label2.Text
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   OpenPage("Sales", "RealTime", "TablesWithTriggers").Concat({
                   Shown("Tables With Triggers for Sales", triggers),
                   open("IdentityColumnUsage"), Shown("Identity Column Usage for Sales", identity),
                   Function(main)
                       main.Tree.SelectedNode = ServerTests.ServerNode(main).Nodes("Sales").Nodes("RealTime").Nodes("Indexing").Nodes("BigClustered")
                       Return True
                   End Function,
                   Shown("Big Clustered Indexes (filtered greater than 1000 rows) for Sales", bigClustered),
                   Function(main)
                       main.Tree.SelectedNode = ServerTests.ServerNode(main).Nodes("Sales").Nodes("RealTime").Nodes("Indexing").Nodes("UnclusteredTables")
                       Return True
                   End Function,
                   Shown("Unclustered Tables for Sales", unclustered),
                   open("PartitionedTables"), Shown("Partitioned Tables for Sales", partitioned),
                   DoubleClickRow("[dbo].[Sales2026]"),
                   Function(main) partitions.Count > 0}).ToArray())
        Assert.Equal({"1|dbo|Orders|2"}, triggers)
        Assert.Equal({"1|75.00|dbo|Log|LogId|24575", "2|0.00|dbo|Orders|OrderId|1000"}, identity)
        Assert.Equal({"1|36|[dbo].[Orders]|CIX_Orders|5000|OrderGuid, OrderDate"}, bigClustered)
        Assert.Equal({"1|dbo|Staging|300|[dbo].[Staging]"}, unclustered)
        Assert.Equal({"1|1001|[dbo].[Sales2026]|3|SaleDate"}, partitioned)
        ' 100 of 400 rows is 25% and 300 of 400 is 75%. The boundary is the fifth cell of the
        ' first row and the fourth cell of the second, formatted in this process's culture.
        Assert.Equal({"1|100|25%||" & New DateTime(2026, 1, 1).ToString() & "|PRIMARY",
                      "2|300|75%|" & New DateTime(2026, 1, 1).ToString() & "||PRIMARY"}, partitions)
        ' The first label carries a long run of spaces before the key, and the expected text keeps
        ' it as shown.
        Assert.Equal("Partition details for [dbo].[Sales2026]                               Partition key: SaleDate / Partition Function: pfSaleDate", partitionLabels)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J51_TriggersIdentityColumnsBigClusteredUnclusteredAndPartitionedTables()
        Using sql As New StandIn("tables.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ' The setting is written between the two processes, so the scenario process reads 1000
            ' when it starts. Reload first reads the file the connecting process left before the
            ' value is set and saved.
            Dim settings As New MyXmlSettingsFile()
            settings.Reload()
            settings.SetValue("MinRowsClusteredIndexes", "1000")
            settings.Save()
            StartInNewProcess("TablesAndBackupsTests.TablePages")
            ' The setting reaches the big clustered indexes query as its parameter.
            Assert.Matches("HAVING SUM\(c\.max_length\) > 8[^=]*params: @parameter1=N'1000'", sql.Log())
        End Using
    End Sub

    ''' <summary>
    ''' Scenario for J55. It reads the backups of Sales and the chart title after filtering to log
    ''' backups, then opens the backup advisor for the full backup and runs its verification.
    ''' </summary>
    Private Shared Sub Backups()
        Dim all As New List(Of String)
        Dim advice As String = "", verified As String = ""
        ' The backup chart (under Mono the chart library's stand-in), read late bound.
        Dim chart As Object = Nothing
        ' The advisor's state is told by its result label. When it is empty, the advice is read
        ' and Verify pressed; "Verifying ..." is waited out; any other text is the result, kept
        ' before OK.
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim advisor = TryCast(f, BackupAdvisor)
                       If advisor IsNot Nothing Then
                           If advisor.ResultLabel.Text = "" Then
                               advice = advisor.FileNameLabel.Text & " " & advisor.BackupTypeLabel.Text & vbCrLf & advisor.RecommendationTextBox.Text
                               ClickButton(f, "VerifyButton")
                           ElseIf advisor.ResultLabel.Text <> "Verifying ..." Then
                               verified = advisor.ResultLabel.Text
                               ClickButton(f, "OK_Button")
                           End If
                       End If
                   End Sub,
                   OpenPage("Sales", "RealTime", "Backups").Concat({
                   Shown("Backups for Sales", all),
                   Function(main) Assign(Of Object)(chart, main.Controls("Chart1")) IsNot Nothing,
                   Function(main)
                       ' Choosing Log in the filter reruns the backup query with type L, which J55
                       ' looks for in the server log. It also retitles the chart, which the next
                       ' step waits for.
                       main.FilterComboBox.SelectedItem = "Log"
                       Return True
                   End Function,
                   Function(main) CStr(chart.Titles(0).Text).StartsWith("Log "),
                   DoubleClickRow("D:\Backup\Sales_full.bak"),
                   Function(main) verified <> ""}).ToArray())
        ' The page writes the times as CStr of the datetime columns, in the culture the program runs in.
        Assert.Equal({CStr(#12/15/2026 9:45:00 AM#) & "|" & CStr(#12/15/2026 9:45:05 AM#) & "|0:05|5 MB|2 MB|40.0%|Log||D:\Backup\Sales_log.trn",
                      CStr(#12/15/2026 2:00:00 AM#) & "|" & CStr(#12/15/2026 2:01:40 AM#) & "|1:40|100 MB|50 MB|50.0%|Full|nightly|D:\Backup\Sales_full.bak"}, all)
        ' Titles(0).Text is read late bound, since the chart is held as Object.
        Assert.Equal("Log Backups Over Time in MB", CStr(chart.Titles(0).Text))
        ' The advice begins with the file and the type, a line break, then the recommendation, as
        ' the answer above built it.
        Assert.StartsWith("D:\Backup\Sales_full.bak Full" & vbCrLf & "A full backup", advice)
        ' The advice must also hold the restore script for the full backup, WITH NORECOVERY.
        Assert.Contains("RESTORE DATABASE [Sales] FROM DISK = N'D:\Backup\Sales_full.bak' WITH NORECOVERY;", advice)
        Assert.Equal("The backup set is valid.", verified)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J55_BackupsTheirFilterAndTheBackupAdvisor()
        Using sql As New StandIn("tables.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("TablesAndBackupsTests.Backups")
            Dim log As String = sql.Log()
            ' The same backup query is sent twice: with type All when the page opens, then with L
            ' after the filter.
            Assert.Matches("ORDER BY bs\.backup_start_date DESC; -- DatabaseHealth\s+params: @dbName=N'Sales', @type=N'All'", log)
            Assert.Matches("ORDER BY bs\.backup_start_date DESC; -- DatabaseHealth\s+params: @dbName=N'Sales', @type=N'L'", log)
            ' The verify command takes the file name as a parameter, with backslashes and the dot
            ' escaped for the regex.
            Assert.Matches("RESTORE VERIFYONLY FROM DISK = @fileName[^=]*params: @fileName=N'D:\\Backup\\Sales_full\.bak'", log)
        End Using
    End Sub

End Class
