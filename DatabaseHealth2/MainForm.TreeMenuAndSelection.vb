' Handles the server tree and its context menus: it lazy-loads server and database branches, turns
' a node selection into a report or overview panel, and draws titles, buttons and labels onto
' report panels. The menu handlers, Tree_BeforeExpand and Tree_AfterSelect all write the shared
' m_datasourceString and m_databaseName fields. The reports started later through showLoading,
' goTimer or the overview methods read those fields back. Because of this, a handler must set both
' fields before it starts a report. Tree_AfterSelect first clears them, then stops Timer1 and the
' server-overview background threads.
Imports System.Data.SqlClient
Imports System.Threading

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


''' <summary>
''' The server key comes from the sender's late-bound name property. An empty connect string means
''' the server key was not found, so no report is started.
''' </summary>
Public Sub TreeMenu_CpuByDatabase(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim serverName As String
    serverName = sender.name
    m_datasourceString = getConnectStringFromServerName(serverName)
    If m_datasourceString.Length > 0 Then
    showLoading("CPUByDatabase", "CPU by Database")
    End If
End Sub

''' <summary>
''' The report needs two things: a historic connection after switchHistoricConnection, and historic
''' monitoring of this server. If either is missing, the same message is shown. An empty connect
''' string returns silently.
''' </summary>
Private Sub showCpuHeatMapReport()
    If m_datasourceString.Length > 0 Then
        ' Must run before the Nothing check, because it sets or clears m_sharedHistoryConnection
        ' for the current m_datasourceString.
        switchHistoricConnection()
        If m_sharedHistoryConnection Is Nothing Then
            MsgBox("This report requires historic reporting To be enabled.")
            Exit Sub
        End If
        Dim db As New Database(m_datasourceString)
        If isInstanceBeingMonitoredHistoric(db.getServerNameFromConnectString()) Then
            showLoading("CpuHeatMap", "CPU Load by Hour By Day")
            Exit Sub
        End If
        MsgBox("This report requires historic reporting To be enabled.")
    End If
End Sub

''' <summary>
''' Follows the same gate as showCpuHeatMapReport, but queues the blocking heat map.
''' </summary>
Private Sub showBlockingHeatMapReport()
    If m_datasourceString.Length > 0 Then
        switchHistoricConnection()
        If m_sharedHistoryConnection Is Nothing Then
            MsgBox("This report requires historic reporting To be enabled.")
            Exit Sub
        End If
        Dim db As New Database(m_datasourceString)
        If isInstanceBeingMonitoredHistoric(db.getServerNameFromConnectString()) Then
            showLoading("BlockingHeatMap", "Blocking by Hour By Day")
            Exit Sub
        End If
        MsgBox("This report requires historic reporting To be enabled.")
    End If
End Sub
''' <summary>
''' Needs no length check here, because showCpuHeatMapReport ignores an empty connect string.
''' </summary>
Public Sub TreeMenu_CpuHeatMap(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim serverName As String
    serverName = sender.name
    m_datasourceString = getConnectStringFromServerName(serverName)
    showCpuHeatMapReport()
   
End Sub

Public Sub TreeMenu_BlockingHeatMap(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim serverName As String
    serverName = sender.name
    m_datasourceString = getConnectStringFromServerName(serverName)
    showBlockingHeatMapReport()

End Sub

Public Sub TreeMenu_LastDBCCKnownGood(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim serverName As String
    serverName = sender.name
    m_datasourceString = getConnectStringFromServerName(serverName)
    If m_datasourceString.Length > 0 Then
    showLoading("LastDBCCKnownGood", "Last DBCC CheckDB Known Good by Database")
    End If
End Sub

''' <summary>
''' Each sort handler saves its choice to the settings file before LoadTree, so the rebuilt tree
''' reads the new order. TreeviewSortBy orders databases by Id or Name; InstanceSortBy orders
''' servers by ServerName or Alias.
''' </summary>
Public Sub TreeMenu_SortDatabaseId(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim xml As New MyXmlSettingsFile
    xml.SetValue("TreeviewSortBy", "Id")
    xml.Save()
    LoadTree()
End Sub

Public Sub TreeMenu_SortDatabaseName(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim xml As New MyXmlSettingsFile
    xml.SetValue("TreeviewSortBy", "Name")
    xml.Save()
    LoadTree()
End Sub

Public Sub TreeMenu_SortInstanceName(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim xml As New MyXmlSettingsFile
    xml.SetValue("InstanceSortBy", "ServerName")
    xml.Save()
    LoadTree()
End Sub

Public Sub TreeMenu_SortInstanceAlias(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim xml As New MyXmlSettingsFile
    xml.SetValue("InstanceSortBy", "Alias")
    xml.Save()
    LoadTree()
End Sub

''' <summary>
''' The menu text is split on spaces, and its sixth word (index 5) is taken as the server name.
''' </summary>
Public Sub TreeMenu_SQLPerformanceMonitor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
    If item IsNot Nothing Then 
        Dim a() = Split(item.Text)
        If a(5) IsNot Nothing Then
            startSQLPerformanceMonitor(a(5))
        End If
    End If
End Sub

''' <summary>
''' The third word of the menu text names the server to alias. The tree is reloaded after the modal
''' dialog closes, so the new alias shows up.
''' </summary>
Public Sub TreeMenu_AliasDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
    If item IsNot Nothing Then
        Dim a() = Split(item.Text)
        If a(2) IsNot Nothing Then
            AliasName.ShowDialog(Me, a(2))
        LoadTree()
        End If
    End If
End Sub

    ''' <summary>
    ''' The fifth word of the menu text is the server. The dialog also gets the currently selected
    ''' database, m_databaseName.
    ''' </summary>
    Public Sub TreeMenu_TestHistoric_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If item IsNot Nothing Then
            Dim a() = Split(item.Text)
            If a(4) IsNot Nothing Then
                Dim serverName = a(4)
                m_datasourceString = getConnectStringFromServerName(serverName)
                If m_datasourceString.Length > 0 Then
                    TestHistoricMonitoringDB.ShowDialog(m_datasourceString, m_databaseName, Me, serverName)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes one server from the saved list; the second word of the menu text names it. The list
    ''' is stored as "|"-separated entries. Every entry whose server name differs is kept, with a
    ''' leading bar: keeping A and C out of A|B|C gives "|A'|C'", where ' is
    ''' EncodeDatasourceStringWithBars. The tree node of the matching entry is removed under
    ''' ServerHealth, keyed by its data source.
    ''' </summary>
    Public Sub TreeMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
        Dim xml As New MyXmlSettingsFile
        Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If item IsNot Nothing Then
            Dim a() = Split(item.Text)
            If a(1) IsNot Nothing Then
                Dim dbarray() As String
                dbarray = Split(xml.getDatabaseNames, "|")
                Dim newlist As String = ""
                For y As Integer = 0 To dbarray.Length - 1
                    If dbarray(y) <> "" Then
                        dbarray(y) = FixDatasourceString(dbarray(y))
                        Dim db As New Database(dbarray(y))
                        If db.getServerNameFromConnectString <> a(1) Then
                            newlist += "|" + EncodeDatasourceStringWithBars(dbarray(y))
                        Else
                            Tree.Nodes("ServerHealth").Nodes(db.getDataSource).Remove()
                        End If
                    End If
                Next
                ' If encryption throws, DatabaseNames keeps its old value, but Save still runs.
                Dim AES As New SimpleAES("ENCRYPTION_PASSPHRASE")
                Try
                    newlist = AES.EncryptData(newlist)
                    xml.SetValue("DatabaseNames", newlist)
                Catch ex As Exception
                End Try
                xml.Save()
            End If

        End If
    Catch ex As Exception
    End Try

    ' Runs even when an exception was swallowed above, so the current view is refreshed in every
    ' case.
    reloadCurrentReport()

End Sub
''' <summary>
''' Shares m_lastVersionCheck with CheckFor12HoursElapsed. The timestamp moves only when the
''' background worker starts: at 25 hours elapsed it starts and resets, at 10 hours nothing happens.
''' </summary>
Private Sub CheckFor24HoursElapsed()
Dim elapsed As TimeSpan = DateTime.Now.Subtract(m_lastVersionCheck)
If elapsed.TotalHours > 24 Then
StartThreadForStartupBackgroundWorker()
m_lastVersionCheck = DateTime.Now
End If
End Sub

''' <summary>
''' Same as the 24-hour check with a 12-hour threshold: at 13 hours elapsed the worker starts.
''' </summary>
Private Sub CheckFor12HoursElapsed()
Dim elapsed As TimeSpan = DateTime.Now.Subtract(m_lastVersionCheck)
If elapsed.TotalHours > 12 Then
StartThreadForStartupBackgroundWorker()
m_lastVersionCheck = DateTime.Now
End If
End Sub
Private Sub NotRegisteredMessage()

    ExpiringSoon.ShowDialog()

End Sub

''' <summary>
''' Loads branches lazily. A child keyed "Empty" marks a branch that has not been loaded yet. It is
''' replaced by the real subtree on first expansion, so later expansions skip the load. BeginUpdate
''' and EndUpdate stop the tree redrawing while nodes are swapped.
''' </summary>
Private Sub Tree_BeforeExpand(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Tree.BeforeExpand

    Dim node As TreeNode = e.Node

    Select Case node.Level 

        ' Server nodes (level 1) use the connect string as their Name. Setting m_datasourceString
        ' here changes the shared state even when nothing is loaded.
        Case 1
            m_datasourceString = node.Name
            Dim db As New Database(m_datasourceString)
            Dim serverName As String = db.getServerNameFromConnectString
            If node.Nodes.ContainsKey("Empty") Then
                Tree.BeginUpdate()
                node.Nodes.Clear()

                Dim serverTree As New ServerTree
                serverTree.delayAddServerSubTree(node, m_datasourceString, serverName)

                Tree.EndUpdate()
            End If

        ' Database nodes (level 2) take the server connect string from their parent and the
        ' database name from their own Name.
        Case 2
            m_datasourceString = node.Parent.Name
            m_databaseName = node.Name
            If node.Nodes.ContainsKey("Empty") Then
                Tree.BeginUpdate()
                node.Nodes.Clear()

                Dim serverTree As New ServerTree
                serverTree.delayAddDatabaseSubTree(node, m_databaseName, m_datasourceString)

                Tree.EndUpdate()
            End If
    End Select
End Sub


''' <summary>
''' Turns a selection into a view, chosen by node depth. Each skip flag is used up by one selection
''' and then cleared. The first flag also clears the selection, so the intended node can still be
''' selected afterwards.
''' </summary>
Private Sub Tree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree.AfterSelect

    If m_bSkipSelectOnFocus Then 'CausesFocusTreeNode selects one before intended one
        m_bSkipSelectOnFocus = False
        Tree.SelectedNode = Nothing
        Exit Sub
    End If
    If m_treeviewSkiptActionOnSelect = True Then
        m_treeviewSkiptActionOnSelect = False
        Exit Sub
    End If
    ' The 24-hour check runs on every real selection, before any report starts.
    CheckFor24HoursElapsed()
    
    Dim xml As New MyXmlSettingsFile
    Dim TheNode As TreeNode = Tree.SelectedNode
    m_datasourceString = ""
    m_databaseName = ""

    ' Stops any overview refresh left over from the previous selection before a new view takes
    ' over the shared fields.
    clearServerOverviewBackgroundThreads()
    Timer1.Enabled = False
    m_timerMode = ""
    m_saveTimerMode = ""
    Select Case TheNode.Level
        Case 0
            If TheNode.Name = "SoftwareLicense" Then
                showMainPanelLicense()
            Else
                showMainPanel()
            End If
        ' The server overview is not drawn at once. goTimer is passed the panel name and 700, and
        ' m_timerCount restarts at 0.
        Case 1
            hideAllPanelsShowTitle("Server Overview :")
            showPleaseWait("Server Overview :")
            m_datasourceString = TheNode.Name
            m_timerMode = "" 
            m_saveTimerMode = ""
            goTimer("showServerOverviewPanel", 700)
            m_timerCount = 0
        Case 2
            ' Clearing the current panel and list view stops the database overview from reusing
            ' the previous report's controls.
            m_currentPanel = Nothing
            m_currentListView = Nothing
            Dim parentNode As TreeNode = TheNode.Parent
            m_datasourceString = parentNode.Name
            m_databaseName = TheNode.Name
            If isDatabaseOnline(m_databaseName, TheNode) Then
            showRealTimeDatabaseOverviewPanel()
            End If
        ' Level 3 nodes are categories under a database. Their parent is the database and their
        ' grandparent is the server. Technical Debt also needs a valid registration code.
        Case 3
            Dim parentNode As TreeNode = TheNode.Parent
            Dim ownerNode As TreeNode = parentNode.Parent
            m_datasourceString = ownerNode.Name
            m_databaseName = parentNode.Name
            Select Case TheNode.Name
                Case "RealTime"
                    If isDatabaseOnline(m_databaseName, parentNode) Then
                        showRealTimeDatabaseOverviewPanel()
                    End If
                Case "TechDebt" 
                    If Not xml.isRegistrationCodeValid Then
                        NotRegisteredMessage()
                    Else
                        If isDatabaseOnline(m_databaseName, parentNode) Then
                            showLoading("Show" + TheNode.Name + "Panel", "Technical Debt for " + m_databaseName)
                        End if
                    End If
                Case "Historic"
                   If isDatabaseOnline(m_databaseName, parentNode) Then
                        showHistoricDatabaseOverviewPanel()
                   End If
                Case Else
                    MessageBox.Show(TheNode.Name)
                    MessageBox.Show(parentNode.Name)
            End Select

        ' A level 5 node sits one step deeper, so it is lifted to its level-3 ancestor. From there
        ' realTimeNode is the database node (level 2) and databaseNode is the server node (level
        ' 1), whatever the variable names suggest. Each report key is "Show" + node name +
        ' "Panel", for example "ShowBackupsPanel" for Backups.
        Case 4, 5
            Dim nextParentNode As TreeNode = TheNode.Parent
            If TheNode.Level = 5 Then
                nextParentNode = TheNode.Parent.Parent
            End If
            Dim realTimeNode As TreeNode = nextParentNode.Parent
            Dim databaseNode As TreeNode = realTimeNode.Parent
            m_datasourceString = databaseNode.Name
            m_databaseName = realTimeNode.Name
            m_timerMode = ""
            Select Case TheNode.Name
                Case "IOByHourHistoric"
                    showLoading("Show" + TheNode.Name + "Panel", "IO By Hour for " + m_databaseName)
                Case "TempDBByHourHistoric"
                    showLoading("Show" + TheNode.Name + "Panel", "TempDB use By Hour for " + m_databaseName)
                Case "TempDBHighUsageHistoric"
                    showLoading("Show" + TheNode.Name + "Panel", "TempDB High Usage for " + m_databaseName)
                Case "IndexFragmentation"
                    showLoading("Show" + TheNode.Name + "Panel", "Index Fragmentation for " + m_databaseName)
                Case "IndexDuplicates"
                    showLoading("Show" + TheNode.Name + "Panel", "Duplicate Indexes for " + m_databaseName)
                Case "DiskSpace"
                    showLoading("Show" + TheNode.Name + "Panel", "Table Sizes for " + m_databaseName)
                Case "ImageCompression"
                    showLoading("Show" + TheNode.Name + "Panel", "Possible Image Compression Columns for " + m_databaseName)
                Case "Files"
                    showLoading("Show" + TheNode.Name + "Panel", "Files used for " + m_databaseName)
                Case "TablesWithTriggers"
                    showLoading("Show" + TheNode.Name + "Panel", "Tables With Triggers for " + m_databaseName)
                Case "IdentityColumnUsage"
                    showLoading("Show" + TheNode.Name + "Panel", "Identity Column Usage for " + m_databaseName)
                Case "BigClustered"
                    showLoading("Show" + TheNode.Name + "Panel", "Big Clustered Indexes for " + m_databaseName)
                Case "UnclusteredTables"
                    showLoading("Show" + TheNode.Name + "Panel", "Unclustered Tables for " + m_databaseName)
                Case "UnusedIndexes"
                    showLoading("Show" + TheNode.Name + "Panel", "Unused Indexes for " + m_databaseName)
                Case "LongRunning"
                    showLoading("Show" + TheNode.Name + "Panel", "Long Running Queries for " + m_databaseName)
                Case "PlanCache"
                    showLoading("Show" + TheNode.Name + "Panel", "Plan Cache for " + m_databaseName)
                Case "PageReads"
                    showLoading("Show" + TheNode.Name + "Panel", "Page Reads by Query for " + m_databaseName)
                Case "PageWrites"
                    showLoading("Show" + TheNode.Name + "Panel", "Page Writes by Query for " + m_databaseName)
                Case "CPUQueries"
                    showLoading("Show" + TheNode.Name + "Panel", "CPU Load By Query for " + m_databaseName)
                Case "Connections"
                    showLoading("Show" + TheNode.Name + "Panel", "Connections to " + m_databaseName)
                Case "SPLogicalWrites"
                    showLoading("Show" + TheNode.Name + "Panel", "Stored Procs by Logical Writes for " + m_databaseName)
                Case "ActiveQueries"
                    showLoading("Show" + TheNode.Name + "Panel", "Active Queries for " + m_databaseName)
                Case "PartitionedTables"
                    showLoading("Show" + TheNode.Name + "Panel", "Partitioned Tables for " + m_databaseName)
                Case "Statistics"
                    showLoading("Show" + TheNode.Name + "Panel", "Index Statistics for " + m_databaseName)
                Case "Backups"
                    showLoading("Show" + TheNode.Name + "Panel", "Backups for " + m_databaseName)
                Case "Blocking"
                    showLoading("Show" + TheNode.Name + "Panel", "Blocking Queries for " + m_databaseName)
                Case "OneTimeUseQueries"
                    showLoading("Show" + TheNode.Name + "Panel", "One Time Use Queries for " + m_databaseName)
                Case "NeedsParameters"
                    showLoading("Show" + TheNode.Name + "Panel", "Top Queries Needing Params for " + m_databaseName)
                Case "MissingIndexes"
                    showLoading("Show" + TheNode.Name + "Panel", "Missing Indexes for " + m_databaseName)
                Case "InefficientIndexes"
                    showLoading("Show" + TheNode.Name + "Panel", "Inefficient Indexes for " + m_databaseName)
                Case "LOBColumnIndexes"
                    showLoading("Show" + TheNode.Name + "Panel", "LOB Column Indexes for " + m_databaseName)
                Case "MostUsedIndexes"
                    showLoading("Show" + TheNode.Name + "Panel", "Most Used Indexes for " + m_databaseName)
                Case "Indexing"
                    If isDatabaseOnline(m_databaseName, nextParentNode) Then
                        showIndexingOverviewPanel()
                    End If
                Case Else
                    MessageBox.Show(TheNode.Name)
                    MessageBox.Show(nextParentNode.Name)
            End Select

    End Select

End Sub

    ''' <summary>
    ''' Expands the current database, then selects a node under its RealTime branch by key. The
    ''' selection goes through Tree_AfterSelect. m_datasourceString and m_databaseName must already
    ''' name nodes that exist in the tree.
    ''' </summary>
    Public Sub activateDatabaseSubNode(ByVal nodeName As String)
        expandDatabase(m_databaseName)
        Tree.SelectedNode = Tree.Nodes("ServerHealth").Nodes(m_datasourceString).Nodes(m_databaseName).Nodes("RealTime").Nodes(nodeName)
    End Sub


    ''' <summary>
    ''' Titles wider than 150 get height 26, narrower ones 50. After being added, the font
    ''' shrinks from 12 down to at most 9 while the label is wider than twice the width. Example:
    ''' width 140 with a 300 wide label drops to 11pt.
    ''' </summary>
    Private Sub addTitleToPanel(ByRef panel As Panel, ByVal title As String, ByVal name As String, Optional ByVal width As Integer = 140)
        ' The label is added to the panel before its width is checked, so the shrink loop sees the
        ' auto-sized width at each font size. If the label is still wider than width, it keeps its
        ' current size with height 60: a 200 wide label at width 140 stays at 12pt (200 ≤ 280) but
        ' becomes fixed. The panel is renamed "Panel-" + name, and clicks go to Label_Click.
        ' Errors are swallowed.
        Try
            Dim label As New Label()
            label.Cursor = Cursors.Hand
            If width > 150 Then
                label.Size = New Size(width, 26)
            Else
                label.Size = New Size(width, 50)
            End If
            label.Text = title
            label.Font = New Font(label.Font.Name, 12)
            label.AutoSize = True
            label.Name = name
            AddHandler label.Click, AddressOf Label_Click
            panel.Name = "Panel-" + name

            panel.Controls.Add(label)
            If label.Width > (width * 2) Then
                label.Font = New Font(label.Font.Name, 11)
                If label.Width > (width * 2) Then
                    label.Font = New Font(label.Font.Name, 10)
                    If label.Width > (width * 2) Then
                        label.Font = New Font(label.Font.Name, 9)
                    End If
                End If
            End If
            If label.Width > width Then
                label.AutoSize = False
                label.Height = 60
            End If
            label.BackColor = System.Drawing.Color.Transparent
            label.SendToBack()
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Panels are stacked as rows with a fixed pitch of height. The Top value is shifted by the
    ''' parent's vertical scroll, so rows line up with scrolled content. With height 80 and offset
    ''' 2, Top is 165 at scroll 0 and 65 at scroll 100. Each panel's height is 2 less than the
    ''' pitch, which leaves a gap between rows, and its width fills the client area to the right of
    ''' the tree.
    ''' </summary>
    Private Sub LayoutHorizontalPanel(ByRef parent As Panel, ByRef p As Panel, ByVal offset As Integer, Optional ByVal height As Integer = 80)
    Try
        p.BackColor = ColorHelper.getColors("horizontalpanelbackground")
        p.ForeColor = ColorHelper.getColors("horizontalpanelforeground")
        p.BorderStyle = BorderStyle.FixedSingle
        p.Left = 10

        If Not (parent Is Nothing) Then
            If Not parent.HorizontalScroll Is Nothing Then 
           p.Top = ((height * offset) + 5) - (parent.VerticalScroll.Value)
            End If
        End If
        p.Size = New Size(Me.ClientSize.Width - m_treeWidth - 30, height - 2)
        parent.Controls.Add(p)
    Catch Ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Clicks on the button are routed to ReportLink_Click. The button is returned even if a step
    ''' throws, in which case it may not be attached to the panel.
    ''' </summary>
    Private Function addReportLinkToPanel(ByRef parentPanel As Panel, ByVal top As Integer, ByVal left As Integer, ByVal height As Integer, ByVal width As Integer, ByVal text As String, Optional ByVal name As String = "") As Button
        Dim linkbutton As New Button
        Try
            linkbutton.Text = text
            linkbutton.BackColor = ColorHelper.getColors("buttoncolor")
            linkbutton.Top = top
            linkbutton.Left = left
            linkbutton.Width = width
            linkbutton.Height = height
            parentPanel.Controls.Add(linkbutton)
            linkbutton.BringToFront()
            AddHandler linkbutton.Click, AddressOf ReportLink_Click
        Catch Ex As Exception
        End Try
        Return linkbutton
    End Function

    ''' <summary>
    ''' Each label is placed 2 pixels above the requested top, at a fixed 12pt font. A request of
    ''' top 20 puts the label at 18. The label is returned even if adding it fails.
    ''' </summary>
    Private Function addlabelToPanel(ByRef parentPanel As Panel, ByVal top As Integer, ByVal left As Integer, ByVal height As Integer, ByVal width As Integer, ByVal text As String, Optional ByVal name As String = "") As Label
        Dim alabel As New Label
        Try
            alabel.Text = text
            alabel.Top = top - 2
            alabel.Left = left
            alabel.Width = width
            alabel.Height = height
            alabel.Font = New Font("Microsoft Sans Serif", 12)
            parentPanel.Controls.Add(alabel)
            alabel.BringToFront()
        Catch Ex As Exception
        End Try
        Return alabel
    End Function

End Class
