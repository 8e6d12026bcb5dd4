Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Builds the server and database sub-trees of MainForm's tree and their popup menus. The menu
''' items call MainForm's TreeMenu_* handlers.
''' </summary>
Public Class ServerTree

    ''' <summary>
    ''' Called each time a server connects. A node with no children gets its databases now; a
    ''' filled, collapsed one goes back to an "Empty" placeholder so the list is read again on the
    ''' next expand; an expanded one is left alone. A failed read throws, and the caller then
    ''' marks the server disconnected.
    ''' </summary>
    Public Sub addServerSubTree(ByVal serverNode As TreeNode, ByVal connectString As String, ByVal label As String)
        If serverNode.Nodes.Count = 0 Then
            fillServerNode(serverNode, connectString)
        ElseIf Not serverNode.IsExpanded AndAlso Not serverNode.Nodes.ContainsKey("Empty") Then
            serverNode.Nodes.Clear()
            serverNode.Nodes.Add(newPlaceholderNode())
        End If
    End Sub

    ''' <summary>
    ''' Fills a server node whose placeholder was just cleared. Runs inside BeforeExpand, so a
    ''' failure is only logged and the node stays empty until the server next connects.
    ''' </summary>
    Public Sub delayAddServerSubTree(ByVal serverNode As TreeNode, ByVal connectString As String, ByVal label As String)
        Try
            fillServerNode(serverNode, connectString)
        Catch ex As Exception
            DebugMessages.Send("Reading databases of " & label & ": " & ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a database node an "Empty" placeholder; its categories are added when it is first
    ''' expanded.
    ''' </summary>
    Public Sub addDatabaseSubTree(ByVal dbNode As TreeNode, ByVal dbName As String, ByVal dataSource As String)
        If dbNode.Nodes.Count = 0 Then
            dbNode.Nodes.Add(newPlaceholderNode())
        End If
    End Sub

    ''' <summary>
    ''' The categories under a database (level 3) and their reports (level 4). Indexing is itself
    ''' under RealTime, so its reports are level 5. Node names are the keys Tree_AfterSelect
    ''' selects on; the reports that activateDatabaseSubNode opens must be direct children of
    ''' RealTime.
    ''' </summary>
    Public Sub delayAddDatabaseSubTree(ByVal dbNode As TreeNode, ByVal dbName As String, ByVal dataSource As String)
        Dim realTime As TreeNode = dbNode.Nodes.Add("RealTime", "Real Time")
        realTime.Nodes.Add("ActiveQueries", "Active Queries")
        realTime.Nodes.Add("Blocking", "Blocking Queries")
        realTime.Nodes.Add("LongRunning", "Long Running Queries")
        realTime.Nodes.Add("CPUQueries", "CPU Load By Query")
        realTime.Nodes.Add("PageReads", "Page Reads by Query")
        realTime.Nodes.Add("PageWrites", "Page Writes by Query")
        realTime.Nodes.Add("SPLogicalWrites", "Stored Procs by Logical Writes")
        realTime.Nodes.Add("PlanCache", "Plan Cache")
        realTime.Nodes.Add("OneTimeUseQueries", "One Time Use Queries")
        realTime.Nodes.Add("NeedsParameters", "Queries Needing Params")
        realTime.Nodes.Add("Connections", "Connections")
        realTime.Nodes.Add("Backups", "Backups")
        realTime.Nodes.Add("DiskSpace", "Table Sizes")
        realTime.Nodes.Add("Files", "Files")
        realTime.Nodes.Add("IndexDuplicates", "Duplicate Indexes")
        realTime.Nodes.Add("UnusedIndexes", "Unused Indexes")

        Dim indexing As TreeNode = realTime.Nodes.Add("Indexing", "Indexing")
        indexing.Nodes.Add("IndexFragmentation", "Index Fragmentation")
        indexing.Nodes.Add("MissingIndexes", "Missing Indexes")
        indexing.Nodes.Add("InefficientIndexes", "Inefficient Indexes")
        indexing.Nodes.Add("MostUsedIndexes", "Most Used Indexes")
        indexing.Nodes.Add("LOBColumnIndexes", "LOB Column Indexes")
        indexing.Nodes.Add("Statistics", "Index Statistics")
        indexing.Nodes.Add("BigClustered", "Big Clustered Indexes")
        indexing.Nodes.Add("UnclusteredTables", "Unclustered Tables")

        realTime.Nodes.Add("TablesWithTriggers", "Tables With Triggers")
        realTime.Nodes.Add("IdentityColumnUsage", "Identity Column Usage")
        realTime.Nodes.Add("PartitionedTables", "Partitioned Tables")
        realTime.Nodes.Add("ImageCompression", "Image Compression")

        dbNode.Nodes.Add("TechDebt", "Technical Debt")

        Dim historic As TreeNode = dbNode.Nodes.Add("Historic", "Historic")
        historic.Nodes.Add("IOByHourHistoric", "IO By Hour")
        historic.Nodes.Add("TempDBByHourHistoric", "TempDB Use By Hour")
        historic.Nodes.Add("TempDBHighUsageHistoric", "TempDB High Usage")
    End Sub

    ''' <summary>
    ''' An Azure SQL Database entry has no start-up worker and its connect string carries the
    ''' "&amp;isAzure=1" marker, so the instance reports are left out: only tree upkeep and removal.
    ''' </summary>
    Public Sub addAzureServerTreePopupMenu(ByVal serverNode As TreeNode, ByVal serverName As String)
        Dim menu As New ContextMenuStrip()
        menu.Items.Add("Refresh", Nothing, AddressOf MainForm.TreeMenu_RefreshClick)
        menu.Items.Add("Connect Another Server ...", Nothing, AddressOf MainForm.TreeMenu_ConnectClick)
        menu.Items.Add(New ToolStripSeparator())
        ' TreeMenu_Click takes the second word of the caption as the server name.
        menu.Items.Add("Remove " & serverName, Nothing, AddressOf MainForm.TreeMenu_Click)

        serverNode.ContextMenuStrip = menu
    End Sub

    ''' <summary>
    ''' The server node's menu. Report items carry the server name in their Name, which the
    ''' handlers resolve to a connect string; the other handlers read the server name from a fixed
    ''' word of the caption. The report captions are also the instance report names the server
    ''' overview lists, so they are stored in MainForm's two report lists.
    ''' </summary>
    Public Function addPopupMenu(ByVal serverName As String) As ContextMenuStrip
        Dim menu As New ContextMenuStrip()

        menu.Items.Add("Refresh", Nothing, AddressOf MainForm.TreeMenu_RefreshClick)

        Dim sortMenu As New ToolStripMenuItem()
        LoadSortingSubMenu(sortMenu)
        menu.Items.Add(sortMenu)

        ' Captions as matched by ReportLink_Click and counted by showLoading.
        Dim reports As New SortedDictionary(Of String, EventHandler)(StringComparer.CurrentCultureIgnoreCase)
        reports("Large Tables") = AddressOf MainForm.TreeMenu_LargeTables
        reports("Databases by Size") = AddressOf MainForm.TreeMenu_DatabaseBySize
        reports("Error Log") = AddressOf MainForm.TreeMenu_ErrorLogReport
        reports("Suspect Pages") = AddressOf MainForm.TreeMenu_SuspectPagesReport
        reports("CPU by Database") = AddressOf MainForm.TreeMenu_CpuByDatabase
        reports("Quick Scan Report") = AddressOf MainForm.TreeMenu_QuickScanReport
        reports("DBCC CheckDB") = AddressOf MainForm.TreeMenu_LastDBCCKnownGood
        reports("CPU Load by Hour") = AddressOf MainForm.TreeMenu_CpuHeatMap
        reports("Blocking by Hour") = AddressOf MainForm.TreeMenu_BlockingHeatMap
        reports("Linked Servers") = AddressOf MainForm.TreeMenu_linkedServersReport

        ' The config is only loaded on the splash start path, and may hold no reports.
        Dim xmlDoc As XmlDocument = MainForm.m_reportsXmlConfig.getXmlDoc()
        If xmlDoc IsNot Nothing Then
            For Each el As XmlElement In xmlDoc.GetElementsByTagName("Report")
                If el.Attributes("name") IsNot Nothing Then
                    Dim reportName As String = el.Attributes("name").InnerText
                    If reportName.Length > 0 AndAlso Not reports.ContainsKey(reportName) Then
                        reports(reportName) = AddressOf MainForm.TreeMenu_instanceXmlReport
                    End If
                End If
            Next
        End If

        Dim reportsMenu As New ToolStripMenuItem("Reports")
        For Each report As KeyValuePair(Of String, EventHandler) In reports
            Dim item As ToolStripItem = reportsMenu.DropDownItems.Add(report.Key, Nothing, report.Value)
            item.Name = serverName
        Next
        menu.Items.Add(reportsMenu)

        MainForm.m_instanceReportList = reports.Keys.ToArray()
        MainForm.m_recInstanceReportList = reports.Keys.ToArray()

        menu.Items.Add("SQL Inventory", Nothing, AddressOf MainForm.TreeMenu_SQLInventory)
        menu.Items.Add(New ToolStripSeparator())
        ' Word positions: server name is word 6 here, word 5 and word 3 in the next two.
        menu.Items.Add("Start SQL Performance Monitor for " & serverName, Nothing, AddressOf MainForm.TreeMenu_SQLPerformanceMonitor_Click)
        menu.Items.Add("Test Historic Monitoring for " & serverName, Nothing, AddressOf MainForm.TreeMenu_TestHistoric_Click)
        menu.Items.Add("Alias for " & serverName & " ...", Nothing, AddressOf MainForm.TreeMenu_AliasDatabase_Click)
        menu.Items.Add(New ToolStripSeparator())
        menu.Items.Add("Connect Another Server ...", Nothing, AddressOf MainForm.TreeMenu_ConnectClick)
        menu.Items.Add("Remove " & serverName, Nothing, AddressOf MainForm.TreeMenu_Click)

        Return menu
    End Function

    ''' <summary>
    ''' "Sort Databases" with By Id / By Name; the saved TreeviewSortBy choice is checked.
    ''' </summary>
    Public Sub LoadSortingSubMenu(ByVal sortMenu As ToolStripMenuItem)
        Dim sortBy As String = New MyXmlSettingsFile().GetValue("TreeviewSortBy", "Name")
        sortMenu.Text = "Sort Databases"
        Dim byId As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Id", Nothing, AddressOf MainForm.TreeMenu_SortDatabaseId)
        byId.Checked = (sortBy = "Id")
        Dim byName As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Name", Nothing, AddressOf MainForm.TreeMenu_SortDatabaseName)
        byName.Checked = (sortBy <> "Id")
    End Sub

    ''' <summary>
    ''' "Sort Instances" with By Name / By Alias; the saved InstanceSortBy choice is checked.
    ''' </summary>
    Public Sub LoadInstanceSortingSubMenu(ByVal sortMenu As ToolStripMenuItem)
        Dim sortBy As String = New MyXmlSettingsFile().GetValue("InstanceSortBy", "ServerName")
        sortMenu.Text = "Sort Instances"
        Dim byName As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Name", Nothing, AddressOf MainForm.TreeMenu_SortInstanceName)
        byName.Checked = (sortBy = "ServerName")
        Dim byAlias As ToolStripMenuItem = sortMenu.DropDownItems.Add("By Alias", Nothing, AddressOf MainForm.TreeMenu_SortInstanceAlias)
        byAlias.Checked = (sortBy <> "ServerName")
    End Sub

    ''' <summary>
    ''' Reads the server's databases, sorted as TreeviewSortBy says ("Id" or "Name"), and only then
    ''' replaces the node's children: one node per database, named by the database, each with an
    ''' "Empty" placeholder.
    ''' </summary>
    Private Sub fillServerNode(ByVal serverNode As TreeNode, ByVal connectString As String)
        Dim databases As New List(Of KeyValuePair(Of String, Integer))

        ' Runs on the UI thread, so an unreachable server gives up after 5 seconds, as the start-up
        ' worker does.
        Dim connection As New SqlConnection(New Database(connectString, "master").getFullDataSourceString() & ";Connection Timeout=5;Pooling=false;")
        Try
            connection.Open()
            Dim xSql = <code><![CDATA[
SELECT name, database_id
  FROM sys.databases; -- DatabaseHealth
]]></code>.Value
            Dim command As New SqlCommand(xSql, connection)
            Dim lQuery As New Query
            Dim reader As SqlDataReader = lQuery.WrapExecuteReader(command, 30)
            ' A timeout gives Nothing; it counts as a failed read.
            If reader Is Nothing Then
                Throw New Exception("Reading the database list timed out.")
            End If
            While reader.Read
                databases.Add(New KeyValuePair(Of String, Integer)(reader("name").ToString(), CInt(reader("database_id"))))
            End While
            reader.Close()
        Finally
            connection.Close()
        End Try

        If New MyXmlSettingsFile().GetValue("TreeviewSortBy", "Name") = "Id" Then
            databases.Sort(Function(a, b) a.Value.CompareTo(b.Value))
        Else
            databases.Sort(Function(a, b) String.Compare(a.Key, b.Key, True))
        End If

        serverNode.Nodes.Clear()
        For Each db As KeyValuePair(Of String, Integer) In databases
            Dim dbNode As TreeNode = serverNode.Nodes.Add(db.Key, db.Key)
            addDatabaseSubTree(dbNode, db.Key, connectString)
        Next
    End Sub

    Private Function newPlaceholderNode() As TreeNode
        Dim placeholder As New TreeNode("Loading...")
        placeholder.Name = "Empty"
        Return placeholder
    End Function

End Class
