' Handles two jobs for the main form: it turns startup progress reports from a background worker
' into server tree node text and stat labels, and it opens reports from the tree's context menus.
' Progress reports name an action and a connect string, and server tree nodes and server panels
' are found by that string. Most menu handlers resolve a server name to a connect string in
' m_datasourceString, then call showLoading or showXmlReportLoading. showXmlReportLoading stores
' the report name in m_prevXmlReport and starts a timer named "showXmlReport". showXmlReport reads
' that field instead of a parameter, so the name must be stored first. Other shared state includes
' m_disconnectedTimes, m_currentPanel and m_splashScreen.
Imports DatabaseHealthComponents

Imports System.IO
Imports System.Xml
Imports System.Windows
Imports System.ComponentModel
Imports System.Threading

Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


#Region "startup"

    '
    'startup activities
    '
    '
    Private Sub SubtreeProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles StartupBackgroundWorker.ProgressChanged
        ' Any exception, such as a UserState of another type or a tree node that is not found, is
        ' caught and ignored, so one bad progress report leaves the tree and panels as they were.
        Try
            ' UserState must be a CurrentState; it carries the action name, the connect string, a
            ' data string and a second parameter.
            Dim info As AppStartupSubtreeBackground.CurrentState = CType(e.UserState, AppStartupSubtreeBackground.CurrentState)
            Dim db As New Database(info.connectString)

            'show alias for the server name:
            'alias is stored in xml settings file: Alias-<servername>.instance_<instance> 
            Dim xml As New MyXmlSettingsFile
            ' The server name serves both as the start of the node text and as the key under the
            ' Alias section, read as "instance_" plus the name.
            Dim sectionLevel1 As String = db.getServerNameFromConnectString
            ' The empty default means no alias is set, and then nothing is appended; a stored
            ' alias Prod gives node text of the name, two spaces and [Prod].
            Dim sAlias As String = xml.GetSectionValue("Alias", "instance_" & sectionLevel1, "")
            If sAlias.Length > 0 Then
                sAlias = "  [" & sAlias & "]"
            End If


            ' The action string picks the update to make; an action not listed here changes
            ' nothing.
            Select Case info.action
                Case "StartConnecting"
                    ' Server nodes under "ServerHealth" are keyed by the full connect string, so
                    ' this lookup only works with the same string that was used as the key when
                    ' the node was added.
                    Tree.Nodes("ServerHealth").Nodes(info.connectString).Text = (sectionLevel1 & sAlias & " (connecting...)")
                    updateSplashScreenStatus("Start connecting to " & db.getServerNameFromConnectString())
                Case "ConnectionComplete"
                    Dim pNode As TreeNode
                    Try
                        ' Once connected, the suffix is dropped and ServerTree builds the child
                        ' nodes; if building throws, the catch marks the node Disconnected and
                        ' records the time instead.
                        pNode = Tree.Nodes("ServerHealth").Nodes(info.connectString)
                        pNode.Text = (sectionLevel1 & sAlias)

                        Dim s As New ServerTree
                        s.addServerSubTree(pNode, info.connectString, sectionLevel1)
                    Catch ex As Exception
                        'node is disabled from the list
                        pNode = Tree.Nodes("ServerHealth").Nodes(info.connectString)
                        pNode.Text = (sectionLevel1 & sAlias & " (Disconnected)")
                        ' The failure time is stored per connect string through
                        ' setLastDisconnectedTime.
                        setLastDisconnectedTime(info.connectString)
                    End Try
                Case "NotLicensed"
                    Try
                        ' The node keeps its alias but shows that the server is not licensed.
                        Tree.Nodes("ServerHealth").Nodes(info.connectString).Text = (sectionLevel1 & sAlias & " (Not Licensed)")
                    Catch ex As Exception
                        Tree.Nodes("ServerHealth").Nodes(info.connectString).Text = (sectionLevel1 & sAlias & " (Not Licensed)")
                    End Try
                Case "ConnectionFailed"
                    Try
                        ' A failed connection both relabels the node and records when the failure
                        ' was seen.
                        Tree.Nodes("ServerHealth").Nodes(info.connectString).Text = (sectionLevel1 & sAlias & " (Disconnected)")
                        setLastDisconnectedTime(info.connectString)
                    Catch ex As Exception
                        Tree.Nodes("ServerHealth").Nodes(info.connectString).Text = (sectionLevel1 & sAlias & " (Disconnected)")
                        setLastDisconnectedTime(info.connectString)
                    End Try

                Case "StartupNotEnoughPermissions"
                    'now, in the Current Server panel, show the permissions message:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' Stats are laid out in rows at tops 8, 25 and 42, placed by left offset.
                        ' For example, row 25 holds Uptime at 0, LastStartup at 110, InstallDate
                        ' at 310, TotalMemory at 520 and AvailableMemory at 650. This message
                        ' spans 500 pixels of row 25, with a second line at 50.
                        addStatToMainPanel(p, Color.Black, 25, 0, 17, 500, info.dataString, "", 1, False)
                        ' The second line of the message sits at top 50, below the three stat
                        ' rows, with an empty key just like the first line.
                        addStatToMainPanel(p, Color.Black, 50, 0, 17, 500, "Either fix the users permissions or try another user", "", 1, False)
                    End If

                Case "StartupInstallDate"
                    'now, in the Current Server panel, insert the install date:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' The install date goes at left 310 of row 25. The key is a word, a
                        ' backquote and the connect string, the same pattern used for the panel
                        ' name in getServerPanelForDatabase.
                        addStatToMainPanel(p, Color.Black, 25, 310, 17, 200, info.dataString, "InstallDate`" & info.connectString, 1, False)
                    End If

                Case "ProductVersion"
                    ' The version is cached under "Server." plus the server name before the panel
                    ' check, so it is saved even when no server panel is shown.
                    SessionCachedDataValue.saveSetting("ProductVersion", info.dataString, "Server." & sectionLevel1)
                    'now, in the Current Server panel, show whether an update is available:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    ' An empty version string skips the update check.
                    If p IsNot Nothing AndAlso info.dataString.Length > 0 Then
                        'check if a new upgrade is available:
                        Dim sqlVersions As New SqlVersions
                        ' An empty result means no upgrade link; otherwise the URL is placed in
                        ' the key after "UpdateAvailable`".
                        Dim sUrlIfUpdateNeeded As String = sqlVersions.getVersionUpgradeUrlIfNeeded(info.dataString)

                        If sUrlIfUpdateNeeded.Length > 0 Then
                            ' Blue stats pass True as the last argument, while the black ones pass
                            ' False.
                            addStatToMainPanel(p, Color.Blue, 42, 680, 17, 400, "SQL Server Update Available", "UpdateAvailable`" & sUrlIfUpdateNeeded, 1, True)
                        End If
                    End If

                Case "StartupEdition"
                    ' Like the product version, the edition is cached for the server even if no
                    ' panel is found.
                    SessionCachedDataValue.saveSetting("Edition", info.dataString, "Server." & sectionLevel1)
                    'now, in the Current Server panel, insert an "Edition"  value :
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        Dim edition As String = info.dataString
                        ' Editions longer than 40 characters lose their first 9 characters and any
                        ' leading spaces after them; a 45-character edition keeps its last 36
                        ' characters before trimming.
                        If edition.Length > 40 Then
                            edition = edition.Substring(9).TrimStart
                        End If
                        ' The edition sits at left 310 of row 42 with width 380, so it stops at
                        ' 690.
                        addStatToMainPanel(p, Color.Black, 42, 310, 17, 380, "Edition: " & edition, "Edition`" & info.connectString, 1, False)
                    End If

                Case "StartupUptime"
                    'now, in the Current Server panel, insert an "Uptime" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' Uptime is 100 wide at left 0, so it ends before LastStartup starts at
                        ' 110.
                        addStatToMainPanel(p, Color.Black, 25, 0, 17, 100, info.dataString, "Uptime`" & info.connectString, 1, False)
                    End If

                Case "StartupLastStartup"
                    'now, in the Current Server panel, insert a "Last startup" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' Last startup takes left 110 to 310 of row 25, ending where the install
                        ' date starts.
                        addStatToMainPanel(p, Color.Black, 25, 110, 17, 200, info.dataString, "LastStartup`" & info.connectString, 1, False)
                    End If

                Case "StartupPlanCacheSize"
                    'now, in the Current Server panel, insert a "Plan cache" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' The plan cache size sits at left 150 of row 42, just after the hit
                        ' ratio, which spans 0 to 145.
                        addStatToMainPanel(p, Color.Blue, 42, 150, 17, 150, info.dataString, "PlanCache`" & info.connectString, 1, True)
                    End If

                Case "StartupTotalMemory"
                    'now, in the Current Server panel, insert a "Total memory" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' Total memory covers 520 to 650 of row 25, ending where available memory
                        ' starts.
                        addStatToMainPanel(p, Color.Black, 25, 520, 17, 130, info.dataString, "TotalMemory`" & info.connectString, 1, False)
                    End If

                Case "StartupAvailableMemory"
                    'now, in the Current Server panel, insert an "Available memory" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        addStatToMainPanel(p, Color.Black, 25, 650, 17, 120, info.dataString, "AvailableMemory`" & info.connectString, 1, False)
                    End If

                Case "SqlVersionName"
                    'now, in the Current Server panel, insert a "SQL Server Version" value with the version (2016, 2017, etc.):
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    ' The splash status is updated before the panel check, so it changes even when
                    ' no panel exists.
                    updateSplashScreenStatus("Connecting to " + db.getServerNameFromConnectString())
                    If p IsNot Nothing Then
                        ' The version name sits in the top row at 8, at left 310.
                        addStatToMainPanel(p, Color.Black, 8, 310, 17, 140, info.dataString, "SqlServer`" & info.connectString, 1, False)
                    End If

                Case "StartupPlanCacheHitRatio"
                    'now, in the Current Server panel, insert a "Plan cache hit ratio" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        Dim trendColor As Color = Color.FromName(info.secondParam)
                        ' The hit ratio opens row 42 at left 0 and is drawn in blue, like the
                        ' other blue entries.
                        addStatToMainPanel(p, Color.Blue, 42, 0, 17, 145, info.dataString, "CacheHitRatio`" & info.connectString, 1, True)
                    End If

                Case "StartupConnections"
                    'now, in the Current Server panel, insert a "Connections" value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' Connections start at 630 in row 8, where the active queries entry, at
                        ' 520 with width 110, ends.
                        addStatToMainPanel(p, Color.Blue, 8, 630, 17, 100, info.dataString, "Connections`" & info.connectString, 1, True)
                    End If
                Case "ActiveQueries"
                    'now, in the Current Server panel, update the active queries with current value:
                    Dim p As Panel = getServerPanelForDatabase(info.connectString)
                    If p IsNot Nothing Then
                        ' Only this entry gets a label prefix; the other stats show
                        ' info.dataString unchanged.
                        addStatToMainPanel(p, Color.Blue, 8, 520, 17, 110, "Active Queries: " + info.dataString, "ActiveQueries`" & info.connectString, 1, True)
                    End If
            End Select

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the latest disconnection time for each connect string, replacing any earlier one
    ''' instead of adding a duplicate key.
    ''' </summary>
    Private Sub setLastDisconnectedTime(connectString As String)
        If m_disconnectedTimes.ContainsKey(connectString) Then
            m_disconnectedTimes(connectString) = Now
        Else
            m_disconnectedTimes.Add(connectString, Now)
        End If
    End Sub

    ''' <summary>
    ''' The splash label changes only when the splash screen exists and is visible; the yield lets
    ''' the label repaint while startup goes on.
    ''' </summary>
    Private Sub updateSplashScreenStatus(statusMessage As String)
        If m_splashScreen IsNot Nothing Then
            If m_splashScreen.Visible Then
                m_splashScreen.MessageLabel.Text = statusMessage
                MyYield()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches every nested control of the current panel for a control named "Panel-Server`" plus
    ''' the connect string and returns the first match. It returns Nothing when there is no current
    ''' panel or no match, and each caller checks for that.
    ''' </summary>
    Private Function getServerPanelForDatabase(connectString As String) As Panel
        Dim ret As Panel = Nothing
        If m_currentPanel IsNot Nothing Then
            Dim cntrls As Control() = m_currentPanel.Controls.Find("Panel-Server`" & connectString, True)
            If cntrls.Length > 0 Then
                ret = CType(cntrls(0), Panel)
            End If
        End If

        Return ret

    End Function

    Private Sub MyYield()
        ' DoEvents processes pending window messages, so other event handlers can run during this
        ' call.
        Application.DoEvents()
    End Sub

#End Region   'startup

    '
    'expand treeview
    ' after refresh
    '
    '
    Public Sub expandDatabase(ByVal dbName As String)
        ' The server node is found by m_datasourceString and the database node by name; if either
        ' key is missing, Nodes returns Nothing and the call throws.
        Tree.Nodes("ServerHealth").Nodes(m_datasourceString).Expand()
        Tree.SelectedNode = Tree.Nodes("ServerHealth").Nodes(m_datasourceString).Nodes(dbName)
        Tree.Nodes("ServerHealth").Nodes(m_datasourceString).Nodes(dbName).Expand()
    End Sub


    '
    'Popup menus
    '
    '

    Private Sub addTopLevelPopupMenu(ByVal dbNode As TreeNode)

        ' Each call builds a new ContextMenuStrip and assigns it to the node, replacing any menu
        ' it had before.
        Dim s As New ServerTree
        Dim contextMenuStrip1 As New ContextMenuStrip()
        Dim menuItemRefresh = New ToolStripMenuItem()
        menuItemRefresh.Text = "Refresh"
        AddHandler menuItemRefresh.Click, AddressOf TreeMenu_RefreshClick

        Dim sortPopupMenu = New ToolStripMenuItem()
        ' ServerTree fills both sorting submenus, setting their items and text.
        s.LoadSortingSubMenu(sortPopupMenu)

        Dim instanceSortMenu = New ToolStripMenuItem()
        s.LoadInstanceSortingSubMenu(instanceSortMenu)

        Dim menuItemConnect = New ToolStripMenuItem()
        menuItemConnect.Text = "Connect Another Server ..."
        AddHandler menuItemConnect.Click, AddressOf TreeMenu_ConnectClick

        ' The menu shows Refresh, the two sort submenus and Connect, in that order.
        contextMenuStrip1.Items.AddRange(New ToolStripMenuItem() {menuItemRefresh, sortPopupMenu, instanceSortMenu, menuItemConnect})

        dbNode.ContextMenuStrip = contextMenuStrip1
    End Sub

#Region "popupmenu event handlers"

    ''' <summary>
    ''' The late-bound sender.name is the menu item's Name, which holds the server name;
    ''' sender.ToString on a menu item gives its Text, which is used as the report name.
    ''' </summary>
    Public Sub TreeMenu_instanceXmlReport(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim dbName As String = sender.name
            ' An empty result means no configured server matched, and then no report is started.
            m_datasourceString = getConnectStringFromServerName(dbName)

            If m_datasourceString.Length > 0 Then
                showXmlReportLoading(sender.ToString)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub showXmlReportLoading(reportName As String)
        ' Stored so showXmlReport can pick up the report name when it runs.
        m_prevXmlReport = reportName

        Dim xml As New MyXmlSettingsFile
        ' The history is a saved line of report names and open counts; opening a report for the
        ' third time sets its count to 3, and it is saved at once.
        Dim lastshownDict As Dictionary(Of String, Integer) = GetDict(xml.GetValue("InstanceReportHistory", ""))

        If lastshownDict.ContainsKey(reportName) Then lastshownDict(reportName) += 1 Else lastshownDict(reportName) = 1
        xml.SetValue("InstanceReportHistory", GetLine(lastshownDict))
        xml.Save()

        ' The count is saved even if no Report element has this name; in that case nothing else
        ' happens.
        Dim nodes As XmlNodeList = m_reportsXmlConfig.getXmlDoc().GetElementsByTagName("Report")

        'Find the  xmlNode to get the desired report type
        For Each el As XmlElement In nodes

            ' Only the first Report element whose name attribute matches is used; the title and
            ' wait message are shown before the timer starts.
            If reportName = el.Attributes("name").InnerText() Then
                'found corresponding node in XML file, so now show report:
                hideAllPanelsShowTitle(el.Attributes("name").InnerText())
                showPleaseWait(el.Attributes("name").InnerText())

                'create a timer:
                goTimer("showXmlReport", 100)
                Exit Sub
            End If

        Next
    End Sub

    ''' <summary>
    ''' Finds the Report element named by m_prevXmlReport and builds the report object for its type
    ''' attribute, using a Database for the given source and database. Failures, such as a missing
    ''' attribute, are logged and not rethrown.
    ''' </summary>
    Private Sub showXmlReport(datasourceString As String, databaseName As String, Optional bAppend As Boolean = False, Optional bDoBackground As Boolean = False)
        Dim reportName As String = m_prevXmlReport
        Try
            Dim nodes As XmlNodeList = m_reportsXmlConfig.getXmlDoc().GetElementsByTagName("Report")

            'Find the  xmlNode to get the desired report type
            For Each el As XmlElement In nodes

                If reportName = el.Attributes("name").InnerText() Then
                    ' Backup Status is picked by name before the type is checked, and it gets
                    ' zeros for the three chart column arguments.
                    If el.Attributes("name").InnerText() = "Backup Status" Then
                        Tree.SelectedNode = Nothing
                        ' Clearing the tree selection first is common to every report type except
                        ' html when registration fails.
                        Dim bak As BackupStatus = New BackupStatus(Me, New Database(datasourceString, databaseName) _
                                                                 , el.Attributes("name").InnerText _
                                                                 , CheckQueryForCommonSubstitution(el("query").InnerText) _
                                                                 , el("query").Attributes("numColumns").InnerText _
                                                                 , 0 _
                                                                 , 0 _
                                                                 , 0 _
                                                                 , el("columns") _
                                                                 , bAppend _
                                                                 , bDoBackground)
                    Else
                        '
                        'for specific reports (backup status, mainly), allow a popup to okay long-running queries.
                        'if the user selects different report, don't make the popup.
                        '
                        Dim popupColumnNumber As Integer = -1
                        ' popupQueryColumn is optional; -1 stays when it is absent, and the
                        ' attribute text is converted to Integer when it is present.
                        If el.Item("query").Attributes("popupQueryColumn") IsNot Nothing Then
                            popupColumnNumber = el.Item("query").Attributes("popupQueryColumn").InnerText
                        End If

                        ' Types are compared in lower case, so "Pie" and "pie" match; an unknown
                        ' type builds nothing but still ends the loop.
                        Select Case el.Attributes("type").InnerText.ToLower
                            Case "treemap"
                                Tree.SelectedNode = Nothing
                                Dim pie As XmlAutomaticTreeMapReport = New XmlAutomaticTreeMapReport(Me, New Database(datasourceString, databaseName) _
                                             , el.Attributes("name").InnerText _
                                             , CheckQueryForCommonSubstitution(el("query").InnerText) _
                                             , el("query").Attributes("numColumns").InnerText _
                                             , el("query").Attributes("chartNumColumn").InnerText _
                                             , el("query").Attributes("chartToolTipColumn").InnerText _
                                             , el("query").Attributes("chartLabelColumn").InnerText _
                                             , el("columns") _
                                             , bAppend)

                            ' The half pie gets False as its last argument instead of
                            ' bDoBackground, and no popup column.
                            Case "halfpie"
                                Tree.SelectedNode = Nothing
                                Dim pie As XmlAutomaticHalfPieReport = New XmlAutomaticHalfPieReport(Me, New Database(datasourceString, databaseName) _
                                             , el.Attributes("name").InnerText _
                                             , CheckQueryForCommonSubstitution(el("query").InnerText) _
                                             , el("query").Attributes("numColumns").InnerText _
                                             , el("query").Attributes("chartNumColumn").InnerText _
                                             , el("query").Attributes("chartToolTipColumn").InnerText _
                                             , el("query").Attributes("chartLabelColumn").InnerText _
                                             , el("columns") _
                                             , bAppend _
                                             , False)

                            Case "pie"
                                Tree.SelectedNode = Nothing
                                Dim pie As XmlAutomaticPieReport = New XmlAutomaticPieReport(Me, New Database(datasourceString, databaseName) _
                                             , el.Attributes("name").InnerText _
                                             , CheckQueryForCommonSubstitution(el("query").InnerText) _
                                             , el("query").Attributes("numColumns").InnerText _
                                             , el("query").Attributes("chartNumColumn").InnerText _
                                             , el("query").Attributes("chartToolTipColumn").InnerText _
                                             , el("query").Attributes("chartLabelColumn").InnerText _
                                             , el("columns") _
                                             , bAppend _
                                             , bDoBackground _
                                             , popupColumnNumber)

                            ' Grid reports use the pie report class with zeros for the three chart
                            ' columns instead of attribute values.
                            Case "grid"
                                Tree.SelectedNode = Nothing
                                Dim pie As XmlAutomaticPieReport = New XmlAutomaticPieReport(Me, New Database(datasourceString, databaseName) _
                                         , el.Attributes("name").InnerText _
                                         , CheckQueryForCommonSubstitution(el("query").InnerText) _
                                         , el("query").Attributes("numColumns").InnerText _
                                         , 0, 0, 0 _
                                         , el("columns") _
                                         , bAppend _
                                         , bDoBackground _
                                         , popupColumnNumber)

                            Case "html"
                                Dim myXml As New MyXmlSettingsFile
                                ' HTML reports need a valid registration code; otherwise only the
                                ' not-registered message is shown.
                                If Not myXml.isRegistrationCodeValid Then
                                    NotRegisteredMessage()
                                Else
                                    Tree.SelectedNode = Nothing
                                    Dim pie As XmlAutomaticHtmlReport = New XmlAutomaticHtmlReport(Me, New Database(datasourceString, databaseName) _
                                                                     , el.Attributes("name").InnerText _
                                                                     , CheckQueryForCommonSubstitution(el("query").InnerText) _
                                                                     , bAppend _
                                                                     , bDoBackground)
                                End If
                        End Select

                        ' The loop ends at the first non-Backup match.
                        Exit For   'done, don't loop through the rest of the reports 
                    End If

                End If
            Next

        Catch ex As Exception
            ' Errors go to the debug message log and the report is not shown.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the known placeholder tokens in a report query with numbers from the settings file;
    ''' with no CheckDBShowYellow setting, its token becomes 30. A query without tokens comes back
    ''' unchanged.
    ''' </summary>
    Private Function CheckQueryForCommonSubstitution(query As String) As String
        Dim xml As New MyXmlSettingsFile

        If query.IndexOf("<<<CHECKDB_SHOW_GREEN>>>") > 0 Then
            query = query.Replace("<<<CHECKDB_SHOW_GREEN>>>", xml.GetValueAsInt("CheckDBShowGreen", "2").ToString)
        End If
        If query.IndexOf("<<<CHECKDB_SHOW_YELLOW>>>") > 0 Then
            query = query.Replace("<<<CHECKDB_SHOW_YELLOW>>>", xml.GetValueAsInt("CheckDBShowYellow", "30").ToString)
        End If
        If query.IndexOf("<<<CHECKDB_SHOW_RED>>>") > 0 Then
            query = query.Replace("<<<CHECKDB_SHOW_RED>>>", xml.GetValueAsInt("CheckDBShowRed", "60").ToString)
        End If
        If query.IndexOf("<<<BACKUP_SHOW_GREEN>>>") > 0 Then
            query = query.Replace("<<<BACKUP_SHOW_GREEN>>>", xml.GetValueAsInt("BackupShowGreen", "1").ToString)
        End If
        If query.IndexOf("<<<BACKUP_SHOW_RED>>>") > 0 Then
            query = query.Replace("<<<BACKUP_SHOW_RED>>>", xml.GetValueAsInt("BackupShowRed", "7").ToString)
        End If
        Return query

    End Function


    ''' <summary>
    ''' Refresh rebuilds the whole tree through LoadTree.
    ''' </summary>
    Public Sub TreeMenu_RefreshClick(ByVal sender As Object, ByVal e As EventArgs)
        LoadTree()
    End Sub

    Public Sub TreeMenu_ConnectClick(ByVal sender As Object, ByVal e As EventArgs)
        connectToServer()
    End Sub

    Public Sub TreeMenu_SQLInventory(ByVal sender As Object, ByVal e As EventArgs)
        ' Unlike the handlers below, this one does not set m_datasourceString, so it stays as it
        ' was.
        showLoading("InventoryOverviewReport", "Inventory Overview Report")
    End Sub

    ''' <summary>
    ''' Splits the stored sources on "|", skips empty entries, normalizes each with
    ''' FixDatasourceString and compares its server name. Because the loop does not stop, the last
    ''' match wins; with no match it returns an empty string.
    ''' </summary>
    Public Function getConnectStringFromServerName(serverNameCheck As String) As String
        Dim ret As String = ""

        Dim myXml As New MyXmlSettingsFile()
        Dim datasources() As String = Split(myXml.getDatabaseNames, "|")
        Dim i As Integer
        For i = 0 To datasources.Length - 1
            If datasources(i) <> "" Then
                datasources(i) = FixDatasourceString(datasources(i))
                Dim db As New Database(datasources(i))
                If db.getServerNameFromConnectString = serverNameCheck Then
                    ret = db.getDataSource()
                End If
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Like the handlers below, it takes the server name from the menu item's Name, sets
    ''' m_datasourceString and calls showLoading only if a source matched.
    ''' </summary>
    Public Sub TreeMenu_LargeTables(ByVal sender As Object, ByVal e As EventArgs)
        Dim dbName As String = sender.name
        m_datasourceString = getConnectStringFromServerName(dbName)

        If m_datasourceString.Length > 0 Then
            showLoading("LargeTables", "LargeTables")
        End If
    End Sub

    ''' <summary>
    ''' The first showLoading argument is the report key and the second is its title.
    ''' </summary>
    Public Sub TreeMenu_DatabaseBySize(ByVal sender As Object, ByVal e As EventArgs)
        Dim dbName As String = sender.name
        m_datasourceString = getConnectStringFromServerName(dbName)

        If m_datasourceString.Length > 0 Then
            ' On no match, m_datasourceString is still overwritten with the empty string, even
            ' though no report opens.
            showLoading("DatabaseBySize", "Databases by Size")
        End If
    End Sub

    Public Sub TreeMenu_ErrorLogReport(ByVal sender As Object, ByVal e As EventArgs)
        Dim dbName As String = sender.name
        m_datasourceString = getConnectStringFromServerName(dbName)

        If m_datasourceString.Length > 0 Then
            ' The error log report opens only for a server name that matched a stored source.
            showLoading("ErrorLogReport", "Error Log")
        End If
    End Sub

    Public Sub TreeMenu_linkedServersReport(ByVal sender As Object, ByVal e As EventArgs)
        Dim dbName As String = sender.name
        m_datasourceString = getConnectStringFromServerName(dbName)

        If m_datasourceString.Length > 0 Then
            ' The same resolve-then-load pattern, here for linked servers.
            showLoading("LinkedServersReport", "Linked Servers Report")
        End If
    End Sub


    Public Sub TreeMenu_QuickScanReport(ByVal sender As Object, ByVal e As EventArgs)
        Dim dbName As String = sender.name
        m_datasourceString = getConnectStringFromServerName(dbName)

        If m_datasourceString.Length > 0 Then
            ' The quick scan uses the same key and title pattern as the other reports.
            showLoading("QuickScanReport", "Quick Scan Report")
        End If

    End Sub

    ''' <summary>
    ''' Last of the per-server handlers; the suspect pages report uses one string as both key and
    ''' title.
    ''' </summary>
    Public Sub TreeMenu_SuspectPagesReport(ByVal sender As Object, ByVal e As EventArgs)
        Dim dbName As String = sender.name
        m_datasourceString = getConnectStringFromServerName(dbName)

        If m_datasourceString.Length > 0 Then
            showLoading("SuspectPages", "Suspect Pages")
        End If

    End Sub
#End Region

End Class
