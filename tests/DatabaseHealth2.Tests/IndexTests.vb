Imports System.Reflection

''' <summary>
''' The index pages of a database (J43-J47): the indexing overview, fragmentation, duplicate,
''' unused, missing, inefficient, LOB column and most used indexes and their advisors, each opened
''' from the tree as a user does after the server was connected, against tests/data/indexes.data.
''' </summary>
Public Class IndexTests

    ''' <summary>
    ''' Calls a non-public On... handler of Control (OnClick, OnDoubleClick) by reflection, posted
    ''' with BeginInvoke so it runs on main's UI thread after the calling step has returned; the
    ''' caller cannot see the handler's effects yet, which is why a later step waits for them.
    ''' </summary>
    Private Shared Sub Invoke(ByVal main As MainForm, ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})))
    End Sub

    ''' <summary>
    ''' The registration reminder at start leaves the user on the licence page (AcceptAsAUser); from
    ''' there the user opens a page of database Sales (the path below its node) in the tree.
    ''' </summary>
    Private Shared Function FromTheLicencePageTo(ByVal ParamArray path() As String) As Func(Of MainForm, Boolean)()
        ' The two steps come in this order, so the tree is only touched once the licence page step
        ' has passed.
        Return {AddressOf OnTheLicencePage,
                OpenPage(path)}
    End Function

    ''' <summary>
    ''' One tree level per name below Sales: ("RealTime", "Indexing", "MissingIndexes") selects
    ''' Sales &gt; RealTime &gt; Indexing &gt; MissingIndexes. Selecting the node is all this step
    ''' does, so it returns True at once and the page is waited for by a later step.
    ''' </summary>
    Private Shared Function OpenPage(ByVal ParamArray path() As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim node As TreeNode = ServerTests.ServerNode(main).Nodes("Sales")
                   node.Expand()
                   For Each name As String In path
                       ' TreeNodeCollection's string indexer finds a child by its key, not its
                       ' text; a name with no such child gives Nothing, and the next level then
                       ' fails.
                       node = node.Nodes(name)
                   Next
                   main.Tree.SelectedNode = node
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step waiting for the list titled title with count rows; its rows, the cells joined by
    ''' "|", go to rows.
    ''' </summary>
    Private Shared Function ListShown(ByVal title As String, ByVal count As Integer, ByVal rows As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   ' Returns False, leaving rows untouched, until the title is exactly title and
                   ' the current list has exactly count rows, so a list from the previous page or
                   ' one still filling does not pass.
                   If main.GenericPageTitle.Text <> title OrElse lv Is Nothing OrElse lv.Items.Count <> count Then Return False
                   ' Each row becomes its cells joined by "|", the item's own text first: cells
                   ' "PK_Orders" and "45.5%" give "PK_Orders|45.5%"; an empty cell stays as an
                   ' empty field, as in "a||b".
                   rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
                   Return True
               End Function
    End Function

    Private Shared Function DoubleClickRow(ByVal cell As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   ' Picks the first row with a cell exactly equal to cell, not merely containing
                   ' it; First throws if no row has one. The double-click is posted, so whatever
                   ' it opens appears only after this step returns.
                   lv.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = cell)).Selected = True
                   Invoke(main, lv, "OnDoubleClick", EventArgs.Empty)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' The same "|"-joined form as ListShown, read at once without waiting; used on the dialogs'
    ''' lists.
    ''' </summary>
    Private Shared Function Rows(ByVal lv As ListView) As List(Of String)
        Return lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToList()
    End Function

    Private Shared Sub IndexingOverview()
        ' values and names get the chart's first two bars, review the Index Review dialog's title
        ' followed by its rows; steps and the form handler fill them, and they are checked after
        ' RunProgram returns.
        Dim values As Double() = Nothing, names As String() = Nothing, review As New List(Of String)
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       ' review.Count = 0 makes the dialog be read and closed only once, however
                       ' often the handler meets it.
                       If TypeOf f Is IndexReview AndAlso review.Count = 0 Then
                           review.Add(CType(f, IndexReview).TitleLabel.Text)
                           review.AddRange(Rows(CType(f, IndexReview).IndexListView))
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   FromTheLicencePageTo("RealTime", "Indexing").Concat({
                   Function(main)
                       ' Until IndexingOverview is on the form, overview is Nothing, the ?. leaves
                       ' link and chart Nothing too, and the step returns False.
                       Dim overview As Control = main.Controls("IndexingOverview")
                       ' The link's name ends with the current data source after a backquote, so
                       ' it is built from main.m_datasourceString.
                       Dim link = overview?.Controls.Find("IndexReview`" & main.m_datasourceString, True).FirstOrDefault()
                       Dim chart = overview?.Controls.Find("IndexUsageByDatabase", True).FirstOrDefault()
                       ' At least two columns are needed because two points and two names are
                       ' taken below.
                       If link Is Nothing OrElse chart Is Nothing OrElse CInt(Field(chart, "numColumns")) < 2 Then Return False
                       ' Field reads the chart's own arrays; Take(2) keeps their first two
                       ' entries, compared below with {3.0, 1.0} and the two bar names.
                       values = CType(Field(chart, "chartPoints"), Double()).Take(2).ToArray()
                       names = CType(Field(chart, "names"), String()).Take(2).ToArray()
                       Invoke(main, link, "OnClick", EventArgs.Empty)
                       Return True
                   End Function,
                   Function(main) review.Count > 0,
                   Function(main)
                       ' The lower of the two bars.
                       Dim bars As Control = CType(main.Controls("IndexingOverview").Controls.Find("IndexUsageByDatabase", True)(0), HorizontalBars).PictureBox1
                       ' Integer division puts y three quarters down: a 90-pixel box gives 67,
                       ' inside the second bar, Duplicate Indexes, whose list the next step waits
                       ' for; x = 5 stays near the left edge.
                       Invoke(main, bars, "OnClick", New MouseEventArgs(MouseButtons.Left, 1, 5, bars.Height * 3 \ 4, 0))
                       Return True
                   End Function,
                   ListShown("Duplicate Indexes for Sales", 1, New List(Of String))}).ToArray())
        Assert.Equal({3.0, 1.0}, values)
        Assert.Equal({"Unused Indexes", "Duplicate Indexes"}, names)
        Assert.Equal("Index Review: Sales", review(0))
        ' Three entries: the dialog's title and one per index row.
        Assert.Equal(3, review.Count)
        Assert.StartsWith("[dbo].[Customers]|PK_Customers|Clustered|CustomerId||", review(1))
        Assert.StartsWith("[dbo].[Orders]|IX_Orders_Date|NonClust|OrderDate|Total|", review(2))
        Assert.EndsWith("|0|250", review(2))
        ' No message reached Messages during the run.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J43_TheIndexingOverviewChartsUnusedAndDuplicateIndexesAndLinksToIndexReview()
        ' Both runs below are separate program processes served from indexes.data: the first only
        ' connects, the second works on the server that the first connected to.
        Using sql As New StandIn("indexes.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("IndexTests.IndexingOverview")
        End Using
    End Sub

    Private Shared Sub Fragmentation()
        ' The flags mark finished stages, so each click happens once even if the handler meets the
        ' same form again.
        Dim settingsDone As Boolean = False, advisorDone As Boolean = False, rebuildClicked As Boolean = False
        Dim reorganizeClicked As Boolean = False, reorganized As String = Nothing
        Dim fragRows As New List(Of String), script As String = Nothing
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim settings = TryCast(f, SettingsDialog)
                       ' The Application Settings step opens this dialog; "100" becomes the page
                       ' minimum the fragmentation list uses, and is read back from the settings
                       ' in J44.
                       If settings IsNot Nothing AndAlso Not settingsDone Then
                           settingsDone = True
                           settings.MinPageCountTextBox.Text = "100"
                           ClickButton(f, "OK_Button")
                       End If
                       Dim advisor = TryCast(f, FragmentedIndexAdvisor)
                       If advisor IsNot Nothing Then
                           ' The advisor's stages, in order: online rebuild; once the label ends
                           ' in "Complete...", reorganize; once the label names REORGANIZE and has
                           ' finished or failed, keep its text and close. The ElseIf order and
                           ' flags stop the rebuild's "Complete..." from firing a second
                           ' Reorganize.
                           If Not rebuildClicked Then
                               rebuildClicked = True
                               ClickButton(f, "OnlineRebuildNow")
                           ElseIf advisor.Label15.Text.EndsWith("Complete...") AndAlso Not reorganizeClicked Then
                               reorganizeClicked = True
                               ClickButton(f, "Reorganize")
                           ElseIf advisor.Label15.Text.Contains("REORGANIZE") AndAlso (advisor.Label15.Text.EndsWith("Complete...") OrElse advisor.Label15.Text.Contains("Failed: ")) AndAlso Not advisorDone Then
                               reorganized = advisor.Label15.Text
                               advisorDone = True
                               ClickButton(f, "OK_Button")
                           End If
                       End If
                       Dim query = TryCast(f, genericShowQuery)
                       ' script Is Nothing: only the first query window is read and then closed.
                       If query IsNot Nothing AndAlso script Is Nothing Then
                           script = query.QueryTextBox.Text
                           ClickButton(f, "Close_Button")
                       End If
                   End Sub,
                   {AddressOf OnTheLicencePage,
                    ClickMenu(Function(main) main.MenuStrip1, "Application Settings"),
                    OpenPage("RealTime", "Indexing", "IndexFragmentation"),
                    ListShown("Index Fragmentation For Sales", 2, fragRows),
                    DoubleClickRow("PK_Orders"),
                    Function(main)
                        ' Waits until the advisor has been closed before asking for the script of
                        ' every row.
                        If Not advisorDone Then Return False
                        ' Controls.Find searches nested controls and can return several with this
                        ' name; the button text picks the rebuild-all one.
                        Dim button = main.Controls.Find("btnScriptUpdate", True).First(Function(b) b.Text = "Create Script to Rebuild All")
                        ' Posted, so the click runs after this step returns and its query window
                        ' then reaches the form handler.
                        main.BeginInvoke(New Action(AddressOf CType(button, Button).PerformClick))
                        Return True
                    End Function,
                    Function(main)
                        If script Is Nothing Then Return False
                        ' Disposed here, before the program closes: under Mono a form left to its
                        ' finalizer detaches from its (closed) owner and lays that out, which fails.
                        Global.DatabaseHealth2.My.MyProject.Forms.FragmentedIndexAdvisor.Dispose()
                        Return True
                    End Function})
        ' The server refused the reorganize, and the advisor says so.
        Assert.Contains("Failed: The index ""PK_Orders"" (partition 1) on table ""Orders"" cannot be reorganized", reorganized)
        Assert.DoesNotContain("Complete...", reorganized)
        ' Above 100 pages only: the 5-page index of Customers is left out.
        Assert.Equal(2, fragRows.Count)
        ' Each row has a 45.5% cell, bounded by bars so that a longer number would not match.
        Assert.All(fragRows, Sub(r) Assert.Contains("|45.5%|", r))
        Assert.Contains(fragRows, Function(r) r.StartsWith("PK_Orders|") AndAlso r.Contains("|[dbo].[Orders]|Clustered|Y|Y"))
        Assert.Contains(fragRows, Function(r) r.StartsWith("IX_Orders_Date|") AndAlso r.Contains("|[dbo].[Orders]|Non-Clust.|N|N"))
        ' One statement per listed index, each with ONLINE = ON.
        Assert.Contains("ALTER INDEX [PK_Orders] ON [dbo].[Orders] REBUILD WITH (ONLINE = ON);", script)
        Assert.Contains("ALTER INDEX [IX_Orders_Date] ON [dbo].[Orders] REBUILD WITH (ONLINE = ON);", script)
    End Sub

    <Fact>
    Public Sub J44_FragmentationAboveTheMinimumPagesTheAdvisorRebuildsAndAllAreScripted()
        Using sql As New StandIn("indexes.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("IndexTests.Fragmentation")
            ' The page minimum set in the dialog was saved and outlives the program's process.
            Assert.Equal("100", Setting("MinPagesOnIndexFrag"))
            ' The advisor's rebuild ran on the server, in database Sales.
            Assert.Contains("ALTER INDEX [PK_Orders]  ON [dbo].[Orders] REBUILD WITH (ONLINE = ON);", sql.Log())
        End Using
    End Sub

    Private Shared Sub DuplicateIndexes()
        ' listRows is filled by a step, the rest by the form handler; done, set when the advisor
        ' is closed, ends the run.
        Dim listRows As New List(Of String), advisorRows As List(Of String) = Nothing, script As String = Nothing, done As Boolean = False
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim query = TryCast(f, genericShowQuery)
                       If query IsNot Nothing AndAlso script Is Nothing Then
                           script = query.QueryTextBox.Text
                           ClickButton(f, "Close_Button")
                       End If
                       Dim advisor = TryCast(f, DuplicateIndexesAdvisor)
                       ' The advisor is left alone while any query window is visible, so its OK is
                       ' only clicked after the script window has been read and closed.
                       If advisor Is Nothing OrElse Application.OpenForms.OfType(Of genericShowQuery).Any(Function(g) g.Visible) Then Return
                       ' First sight: read the advisor's list, then ask for its script; the second
                       ' branch closes it once the script has been captured.
                       If advisorRows Is Nothing Then
                           advisorRows = Rows(advisor.EnhancedListView1)
                           ClickButton(f, "ScriptItButton")
                       ElseIf script IsNot Nothing AndAlso Not done Then
                           done = True
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   FromTheLicencePageTo("RealTime", "IndexDuplicates").Concat({
                   ListShown("Duplicate Indexes for Sales", 1, listRows),
                   DoubleClickRow("Orders"),
                   Function(main) done}).ToArray())
        Assert.StartsWith("0|dbo|Orders|", listRows(0))
        Assert.EndsWith("|2|OrderDate (Total)", listRows(0))
        ' The used one is kept, its unused copy dropped.
        Assert.Equal(2, advisorRows.Count)
        Assert.StartsWith("[IX_Orders_Date]|", advisorRows(0))
        Assert.EndsWith("|KEEP", advisorRows(0))
        Assert.StartsWith("[IX_Orders_Date_Copy]|", advisorRows(1))
        Assert.EndsWith("|DROP", advisorRows(1))
        Assert.Contains("DROP INDEX [IX_Orders_Date_Copy] ON [dbo].[Orders];", script)
        ' The trailing space keeps this from matching the drop of IX_Orders_Date_Copy.
        Assert.DoesNotContain("DROP INDEX [IX_Orders_Date] ", script)
    End Sub

    <Fact>
    Public Sub J45_DuplicateIndexesAndTheAdvisorsDropScript()
        Using sql As New StandIn("indexes.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("IndexTests.DuplicateIndexes")
            ' The advisor asked for the group the user opened.
            Dim log As String = sql.Log()
            ' Both columns named in the opened group "OrderDate (Total)" reached the server as
            ' quoted strings.
            Assert.Contains("'OrderDate'", log)
            Assert.Contains("'Total'", log)
        End Using
    End Sub

    Private Shared Sub UnusedAndMissingIndexes()
        ' advice and suggested stay Nothing until their advisor has been read, and the steps wait
        ' on exactly that.
        Dim unused As New List(Of String), missing As New List(Of String), advice As String = Nothing, suggested As String = Nothing
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim unusedAdvisor = TryCast(f, UnusedIndexesAdvisor)
                       If unusedAdvisor IsNot Nothing AndAlso advice Is Nothing Then
                           ' Label4 and the advice text joined by a line feed, matched below as
                           ' one string.
                           advice = unusedAdvisor.Label4.Text & vbLf & unusedAdvisor.AdviceTextBox.Text
                           ClickButton(f, "OK_Button")
                       End If
                       Dim missingAdvisor = TryCast(f, MissingIndexAdvisor)
                       If missingAdvisor IsNot Nothing AndAlso suggested Is Nothing Then
                           suggested = missingAdvisor.SuggestedIndexTextBox.Text
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   FromTheLicencePageTo("RealTime", "UnusedIndexes").Concat({
                   ListShown("Unused Indexes for Sales", 1, unused),
                   DoubleClickRow("IX_Orders_Status"),
                   Function(main) advice IsNot Nothing,
                   OpenPage("RealTime", "Indexing", "MissingIndexes"),
                   ListShown("Missing Indexes for Sales", 1, missing),
                   DoubleClickRow("[dbo].[Orders]"),
                   Function(main) suggested IsNot Nothing}).ToArray())
        Assert.StartsWith("1|[dbo].[Orders]|IX_Orders_Status|", unused(0))
        Assert.EndsWith("|NONCLUSTERED", unused(0))
        ' Up two weeks, so the advisor gives its advice.
        Assert.StartsWith("Index Type: NONCLUSTERED" & vbLf & "Considerations for an unused NonClustered index.", advice)
        ' Its last three cells match the suggested index below: CustomerId and OrderDate as keys,
        ' Total included.
        Assert.Equal("1|2400|[dbo].[Orders]|[CustomerId]|[OrderDate]|[Total]", missing(0))
        ' Line endings are made equal first: dropping every CR and then turning each LF into CRLF
        ' gives "a\r\nb" for both "a\r\nb" and "a\nb".
        Assert.Equal("CREATE NONCLUSTERED INDEX [indexName] ON [dbo].[Orders]" & vbCrLf & "( " & vbCrLf & "   [CustomerId]" & vbCrLf &
                     ",    [OrderDate]" & vbCrLf & ")" & vbCrLf & "INCLUDE" & vbCrLf & "(" & vbCrLf & "   [Total]" & vbCrLf & ")" & vbCrLf &
                     "WITH" & vbCrLf & "(" & vbCrLf & "   STATISTICS_NORECOMPUTE = OFF, " & vbCrLf & "   FILLFACTOR = 90" & vbCrLf & ");", suggested.Replace(vbCr, "").Replace(vbLf, vbCrLf))
    End Sub

    <Fact>
    Public Sub J46_UnusedIndexesAndMissingIndexesWithTheirAdvisors()
        Using sql As New StandIn("indexes.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("IndexTests.UnusedAndMissingIndexes")
        End Using
    End Sub

    Private Shared Sub OtherIndexReports()
        Dim inefficient As New List(Of String), lob As New List(Of String), mostUsed As New List(Of String)
        ' Only the licence page needs answering, so AcceptAsAUser is the whole form handler; the
        ' three pages open one after another, each waited for by its title and row count.
        RunProgram(AddressOf AcceptAsAUser,
                   FromTheLicencePageTo("RealTime", "Indexing", "InefficientIndexes").Concat({
                   ListShown("Inefficient Indexes for Sales", 1, inefficient),
                   OpenPage("RealTime", "Indexing", "LOBColumnIndexes"),
                   ListShown("Indexes with LOB Columns for Sales", 1, lob),
                   OpenPage("RealTime", "Indexing", "MostUsedIndexes"),
                   ListShown("Most Used Indexes for Sales", 2, mostUsed)}).ToArray())
        Assert.StartsWith("1|[dbo].[Orders]|IX_Orders_Status|NonClust|", inefficient(0))
        Assert.EndsWith("|3|0|0|90000", inefficient(0))
        Assert.Equal("1|[Sales].[dbo].[Orders]|IX_Orders_Notes|2|Notes|nvarchar|-1|True|250000", lob(0))
        Assert.StartsWith("1|90000|[dbo].[Orders]|PK_Orders|Clustered|", mostUsed(0))
        Assert.EndsWith("|85000|4000|1000|300", mostUsed(0))
        Assert.StartsWith("2|5000|[dbo].[Customers]|PK_Customers|", mostUsed(1))
        ' Messages stays empty across all three pages.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub J47_InefficientLobColumnAndMostUsedIndexes()
        Using sql As New StandIn("indexes.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("IndexTests.OtherIndexReports")
        End Using
    End Sub

End Class
