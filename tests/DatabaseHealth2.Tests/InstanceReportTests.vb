Imports System.Reflection

''' <summary>
''' The server's instance reports (server menu > Reports) and the server overview's drill-downs,
''' against the stand-in answering from tests/data/instancereports.data.
''' </summary>
Public Class InstanceReportTests

    ''' <summary>
    ''' The list the last Shown step read; the next Shown waits for a different ListView, so the
    ''' same list is never read twice. Being Shared, it holds across every step of a run.
    ''' </summary>
    Private Shared m_lastList As ListView

    ''' <summary>
    ''' A step waiting for a newly shown report list (no mode pending); its rows, the cells after
    ''' "Row" joined by "|", go to rows.
    ''' </summary>
    Private Shared Function Shown(ByVal rows As List(Of String)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = main.m_currentListView
                   ' Besides no pending mode, the list must be new and a direct child of main, so
                   ' neither the previous report's list nor one not yet added to the form passes.
                   If main.Timer1.Enabled OrElse lv Is Nothing OrElse lv Is m_lastList OrElse Not main.Controls.Contains(lv) Then Return False
                   m_lastList = lv
                   ' Skip(1) drops the first cell: cells "1", "Sales", "12" give "Sales|12".
                   rows.AddRange(lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(s) s.Text))))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Dates show in the culture of the machine, so rows are compared up to their dates.
    ''' </summary>
    Private Shared Sub AssertRowsStartWith(ByVal rows As List(Of String), ByVal ParamArray starts() As String)
        ' Counts must match exactly, so an extra row fails; rows are compared in order, each only
        ' by its start.
        Assert.Equal(starts.Length, rows.Count)
        For i As Integer = 0 To starts.Length - 1
            Assert.StartsWith(starts(i), rows(i))
        Next
    End Sub

    Private Shared Function SelectRow(ByVal main As MainForm, ByVal cell As String) As ListView
        Dim lv As ListView = main.m_currentListView
        ' Selects the first row with a cell exactly equal to cell; First throws when no row has
        ' one.
        lv.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = cell)).Selected = True
        Return lv
    End Function

    Private Shared Function DoubleClickRow(ByVal cell As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim lv As ListView = SelectRow(main, cell)
                   ' Posted onto the UI thread, so what the double-click opens is seen by later
                   ' steps.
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
                   ' Raised directly, not posted, so the context menu is already open when the
                   ' tool strips are read below.
                   GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                   ' ToolStripManager's private static toolstrips list holds weak references;
                   ' entries that are collected, not context menus or not visible are dropped.
                   Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
                   Dim menus = strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).ToList()
                   ' The first item titled exactly itemText across the open menus; First throws if
                   ' none is.
                   Dim item As ToolStripItem = menus.SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = itemText)
                   ' The menus are closed before the posted click runs.
                   menus.ForEach(Sub(m) m.Close())
                   main.BeginInvoke(New Action(AddressOf item.PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' The server whose overview is shown, as selecting its tree node sets it.
    ''' </summary>
    Private Shared Function ServerSelected(ByVal main As MainForm) As Boolean
        ' Only the field is set; the tree's selection is left as it is.
        main.m_datasourceString = ServerTests.ServerNode(main).Name
        Return True
    End Function

    Private Shared Sub CheckDbFromTheReport()
        Dim rows As New List(Of String)
        Dim progress As String = "", finished As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim dbcc = TryCast(f, DBCC_CheckDB)
                       If dbcc Is Nothing Then Return
                       ' Keeps the latest non-empty progress, followed by the object being
                       ' checked.
                       If dbcc.PercentCompleteLabel.Text <> "" Then progress = dbcc.PercentCompleteLabel.Text & " " & dbcc.ObjectCheckLabel.Text
                       ' The "Ok" check comes first, so a finished dialog is read and closed
                       ' rather than started again.
                       If dbcc.Cancel_Button.Text = "Ok" Then
                           finished = dbcc.nowRunningLabel.Text
                           ClickButton(f, "Cancel_Button")
                       ElseIf dbcc.Button1.Visible Then
                           ClickButton(f, "Button1")
                       End If
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)), ClickMenu(AddressOf ServerTests.ServerMenu, "DBCC CheckDB"), Shown(rows),
                   RightClickRow("Sales", "Run DBCC CheckDB"), Function(main) finished <> "")
        Assert.Equal({"Sales|2026-09-01 02:00:00|120", "master|2026-12-14 02:00:00|5"}, rows)
        Assert.Equal("Percent Complete: 42.5% Object: [dbo].[Orders]  USER_TABLE", progress)
        Assert.Equal("DBCC CheckDB complete for [Sales] no errors detected.", finished)
    End Sub

    <Fact>
    Public Sub J33_LastKnownGoodCheckDbAndRunningCheckDbWithItsProgress()
        Using sql As New StandIn("instancereports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceReportTests.CheckDbFromTheReport")
            ' The check the dialog ran reached the server for Sales.
            Assert.Contains("DBCC CheckDB([Sales])WITH NO_INFOMSGS", sql.Log())
        End Using
    End Sub

    Private Shared Sub ErrorLogFilterAndRecycle()
        Dim all As New List(Of String), filtered As New List(Of String)
        RunProgram(AddressOf AcceptAsAUser,
                   ServerTests.DatabasesShown(New List(Of String)), ClickMenu(AddressOf ServerTests.ServerMenu, "Error Log"), Shown(all),
                   RightClickRow("spid52", "Filter"), Shown(filtered),
                   Function(main)
                       ' The button is looked for one level down, among the buttons of main's
                       ' direct children; First throws if none is titled Cycle Error Log.
                       Dim recycle As Button = main.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.OfType(Of Button)).First(Function(b) b.Text = "Cycle Error Log")
                       main.BeginInvoke(New Action(AddressOf recycle.PerformClick))
                       Return True
                   End Function,
                   Function(main) Messages.Count = 2)
        ' Three rows before filtering, one after.
        Assert.Equal(3, all.Count)
        Assert.EndsWith("|spid52|Error: 823, Severity: 24, State: 2.", filtered.Single())
        Assert.Equal("Filter of common benign messages turned on.", Messages(0))
        Assert.StartsWith("This will close the current error log file", Messages(1))
    End Sub

    <Fact>
    Public Sub J34_ErrorLogItsSavedFilterAndRecycle()
        Using sql As New StandIn("instancereports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceReportTests.ErrorLogFilterAndRecycle")
            ' The filter choice was saved as a setting.
            Assert.Equal("on", Setting("ErrorLogFilter"))
            Assert.Contains("EXEC sp_cycle_errorlog;", sql.Log())
        End Using
    End Sub

    Private Shared Sub SuspectPagesAndLinkedServers()
        Dim suspect As New List(Of String), linked As New List(Of String)
        RunProgram(AddressOf AcceptAsAUser,
                   ServerTests.DatabasesShown(New List(Of String)), ClickMenu(AddressOf ServerTests.ServerMenu, "Suspect Pages"), Shown(suspect),
                   ClickMenu(AddressOf ServerTests.ServerMenu, "Linked Servers"), Shown(linked))
        ' Each report must have exactly one row.
        AssertRowsStartWith(suspect, "Sales|5|2. Bad Checksum|3|1|4711|")
        AssertRowsStartWith(linked, "REPORTING|SQL Server|SQLNCLI|reporting01|")
    End Sub

    <Fact>
    Public Sub J35_SuspectPagesAndLinkedServers()
        Using sql As New StandIn("instancereports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceReportTests.SuspectPagesAndLinkedServers")
        End Using
    End Sub

    Private Shared Sub InventoryLoginsAndOrphanUsers()
        Dim inventoryTitle As String = "", loginsTitle As String = ""
        Dim logins As New List(Of String), orphans As New List(Of String)
        RunProgram(AddressOf AcceptAsAUser,
                   ServerTests.DatabasesShown(New List(Of String)), ClickMenu(AddressOf ServerTests.ServerMenu, "SQL Inventory"),
                   Function(main)
                       inventoryTitle = main.GenericPageTitle.Text
                       ' The title is taken on every call; the step passes once Timer1 stops, so
                       ' the title kept is the one from then.
                       Return Not main.Timer1.Enabled
                   End Function,
                   AddressOf ServerSelected,
                   Function(main)
                       ' A click on the "SQL Logins" count of the server overview's logins panel.
                       GetType(MainForm).GetMethod("m_LoginsNumbersPanel_ChartClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {main, 0, "SQL Logins"})
                       Return True
                   End Function, Shown(logins),
                   Function(main)
                       loginsTitle = main.GenericPageTitle.Text
                       Return True
                   End Function,
                   Function(main)
                       ' The quick scan's "Orphan Users Report" menu item.
                       main.goTimer("OrphanUsers", 100)
                       Return True
                   End Function, Shown(orphans))
        Assert.Equal("SQL Inventory Overview", inventoryTitle)
        AssertRowsStartWith(logins, "sa|SQL_LOGIN|Yes||master|", "webapp|SQL_LOGIN|||Sales|")
        Assert.EndsWith(": SQL Logins", loginsTitle)
        AssertRowsStartWith(orphans, "Archive|oldapp|SQL_USER|")
    End Sub

    <Fact>
    Public Sub J36_InventoryOverviewLoginsForInstanceAndOrphanUsers()
        Using sql As New StandIn("instancereports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceReportTests.InventoryLoginsAndOrphanUsers")
            ' The chart click's label, "SQL Logins", reached the server as the query's parameter.
            Assert.Contains("@parameter1 = 'SQL Logins'", sql.Log())
        End Using
    End Sub

    ''' <summary>
    ''' A click on a label of the server overview, which MainForm's Label_Click maps to a report.
    ''' </summary>
    Private Shared Function ClickOverview(ByVal labelName As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   ' Only Name is set on the new Label, so Label_Click has nothing but the name to
                   ' choose a report by.
                   GetType(MainForm).GetMethod("Label_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {New Label With {.Name = labelName}, EventArgs.Empty})
                   Return True
               End Function
    End Function

    Private Shared Sub DrillDowns()
        ' One list per drill-down, keyed by report, each filled by its own Shown step.
        Dim r As New Dictionary(Of String, List(Of String))
        For Each name In {"PlanCache", "Connections", "Reads", "ReadsByQuery", "Writes", "WritesByQuery", "Waits", "OneTime", "NeedsParams"}
            r(name) = New List(Of String)
        Next
        Dim advisor As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       If TypeOf f Is WaitsAdvisor Then
                           ' The Waits advisor's type label and its text, joined by a space, then
                           ' the advisor is closed; the step after DoubleClickRow("WRITELOG")
                           ' waits for this.
                           advisor = CType(f, WaitsAdvisor).LabelWaitType.Text & " " & CType(f, WaitsAdvisor).RichTextBox1.Text
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   ServerTests.DatabasesShown(New List(Of String)), AddressOf ServerSelected,
                   ClickOverview("PlanCache"), Shown(r("PlanCache")), ClickOverview("ServerConnections"), Shown(r("Connections")),
                   ClickOverview("PageReads"), Shown(r("Reads")), DoubleClickRow("Sales"), Shown(r("ReadsByQuery")),
                   ClickOverview("PageWrites"), Shown(r("Writes")), DoubleClickRow("Sales"), Shown(r("WritesByQuery")),
                   ClickOverview("Waits"), Shown(r("Waits")), DoubleClickRow("WRITELOG"), Function(main) advisor <> "",
                   ClickOverview("OneTime"), Shown(r("OneTime")), ClickOverview("ServerNeedsParams"), Shown(r("NeedsParams")))
        ' Each drill-down shows a new list, so every Shown reads a different one; the per-database
        ' lists were double-clicked on Sales for their queries.
        Assert.Equal({"Sales|3 MB|40|75.00%", "Archive|1 MB|10|25.00%"}, r("PlanCache"))
        Assert.Equal({"Sales|12", "master|3"}, r("Connections"))
        Assert.Equal({"Sales|90000"}, r("Reads"))
        Assert.Equal({"88000|SELECT * FROM dbo.Orders WHERE CustomerId = 7"}, r("ReadsByQuery"))
        Assert.Equal({"Sales|7000"}, r("Writes"))
        Assert.Equal({"6500|UPDATE dbo.Orders SET Shipped = 1"}, r("WritesByQuery"))
        Assert.Equal({"WRITELOG|900.5|60.0", "CXPACKET|600.2|40.0"}, r("Waits"))
        Assert.StartsWith("60.0% Wait: WRITELOG", advisor)
        Assert.Contains("Severity:Medium to High", advisor)
        Assert.Equal({"Sales|250"}, r("OneTime"))
        Assert.Equal({"Sales|17"}, r("NeedsParams"))
    End Sub

    <Fact>
    Public Sub J37_ServerOverviewDrillDowns()
        Using sql As New StandIn("instancereports.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("InstanceReportTests.DrillDowns")
        End Using
    End Sub

End Class
