' Builds the main form's all-instances views: a dashboard with one panel per connected server,
' reports that run across every configured instance, a license page, and a welcome page shown when
' no server is configured. Server entries come from the settings file as one "|"-separated string,
' and a bar inside an entry is stored as an escape token that FixDatasourceString turns back into
' "|". showMainPanel resets state and schedules a timer. showMainPanel1 then adds one server panel
' per tick, using m_serverCount as its cursor. The report views loop over the sorted entries in
' one pass, and click handlers split label names on a backtick to decide where to navigate.
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entry point for the dashboard. It either sets up an empty overview panel and hands the
    ''' per-server work to showMainPanel1 through the "ShowMainPanel_1" timer, or falls back to the
    ''' welcome page when nothing is configured.
    ''' </summary>
    Private Sub showMainPanel()
        Try
            Dim x As New MyXmlSettingsFile
            ' An empty settings value still splits into one element holding "", so the test below
            ' must treat a lone empty element as "no servers".
            Dim tempDatabases() As String = Split(x.getDatabaseNames, "|")
            ' Example: "srvA|srvB" gives two entries and builds the dashboard, while "" gives a
            ' single empty entry and shows the welcome page.
            If tempDatabases.Length > 1 Or tempDatabases(0) <> "" Then
                ' Drops the previous view's panel and list view references and removes its list
                ' views and charts, so the overview is built on an empty layout.
                m_currentPanel = Nothing
                m_currentListView = Nothing
                hideAllPanelsShowTitle("MainPanel")
                removeAllListViewsAndCharts()
                Dim tempPanel As New Panel
                tempPanel.Name = "DatabaseOverview"
                m_currentListView = Nothing
                hideAllPanelsShowOne(tempPanel, "Database Health Monitor - Performance Dashboard")
                startProgressBar()
                ' The toolbar is added before any server panel, so it is in place while the timer
                ' adds servers one at a time.
                addMainPanel1Buttons()
                Threading.Thread.Sleep(500)
                ' Schedules the first showMainPanel1 pass, which adds only the first server and
                ' then reschedules itself for the rest.
                goTimer("ShowMainPanel_1", 10)
                ' showMainPanel1 reads m_serverCount as the index of the next server to lay out,
                ' so a fresh dashboard restarts from the first server.
                m_serverCount = 0
            Else
                ' Reached only when the settings hold no entries at all.
                showMainPanelEmpty()
            End If

        Catch ex As Exception
            ' Failures are reported through DebugMessages and do not propagate to the caller.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Adds six 100-pixel report buttons side by side at left offsets 5, 105, 205, 305, 405 and
    ''' 505, followed by an explanatory label. Each button is wired to a handler that runs its
    ''' report against every configured instance.
    ''' </summary>
    Private Sub addMainPanel1Buttons()
        ' addMiniToolBar is called first because every control below is added to
        ' m_miniToolbarPanel.
        addMiniToolBar()

        Dim x As New MyXmlSettingsFile

        Dim btnPerfDashboard As New Button
        btnPerfDashboard.Name = "PerformanceDashboardButton"
        btnPerfDashboard.Text = "Dashboard"
        btnPerfDashboard.BackColor = Color.LightGray
        btnPerfDashboard.Top = 0
        btnPerfDashboard.Left = 5
        btnPerfDashboard.Height = 25
        btnPerfDashboard.Width = 100
        m_miniToolbarPanel.Controls.Add(btnPerfDashboard)
        AddHandler btnPerfDashboard.Click, AddressOf btnPerformanceDashboard_click

        Dim btnBackupReportAllInstances As New Button
        btnBackupReportAllInstances.Name = "BackupReportAllInstancesButton"
        btnBackupReportAllInstances.Text = "Backup Status"
        btnBackupReportAllInstances.BackColor = Color.LightGray
        btnBackupReportAllInstances.Top = 0
        btnBackupReportAllInstances.Left = 105
        btnBackupReportAllInstances.Height = 25
        btnBackupReportAllInstances.Width = 100
        m_miniToolbarPanel.Controls.Add(btnBackupReportAllInstances)
        AddHandler btnBackupReportAllInstances.Click, AddressOf btnBackupStatusAllInstances_click

        Dim btnCheckDBStatusAllInstances As New Button
        btnCheckDBStatusAllInstances.Name = "CheckDBStatusAllInstancesButton"
        btnCheckDBStatusAllInstances.Text = "CheckDB Status"
        btnCheckDBStatusAllInstances.BackColor = Color.LightGray
        btnCheckDBStatusAllInstances.Top = 0
        btnCheckDBStatusAllInstances.Left = 205
        btnCheckDBStatusAllInstances.Height = 25
        btnCheckDBStatusAllInstances.Width = 100
        m_miniToolbarPanel.Controls.Add(btnCheckDBStatusAllInstances)
        AddHandler btnCheckDBStatusAllInstances.Click, AddressOf btnCheckDBStatusAllInstances_click

        Dim btnFileUtilization As New Button
        btnFileUtilization.Name = "FileUtilizationAllInstancesButton"
        btnFileUtilization.Text = "File Utilization"
        btnFileUtilization.BackColor = Color.LightGray
        btnFileUtilization.Top = 0
        btnFileUtilization.Left = 305
        btnFileUtilization.Height = 25
        btnFileUtilization.Width = 100
        m_miniToolbarPanel.Controls.Add(btnFileUtilization)
        AddHandler btnFileUtilization.Click, AddressOf btnFileUtilizationAllInstances_click

        Dim btnInventoryInstances As New Button
        btnInventoryInstances.Name = "InventoryInstancesButton"
        btnInventoryInstances.Text = "Inventory"
        btnInventoryInstances.BackColor = Color.LightGray
        btnInventoryInstances.Top = 0
        btnInventoryInstances.Left = 405
        btnInventoryInstances.Height = 25
        btnInventoryInstances.Width = 100
        m_miniToolbarPanel.Controls.Add(btnInventoryInstances)
        ' Inventory needs a valid registration code. Without one, the button is wired to the
        ' handler that only shows a "Not Registered" message.
        If Not x.isRegistrationCodeValid Then
            AddHandler btnInventoryInstances.Click, AddressOf btnInventoryAllInstancesNotRegistered_click
        Else
            AddHandler btnInventoryInstances.Click, AddressOf btnInventoryAllInstances_click
        End If


        Dim btnFailedJobs As New Button
        btnFailedJobs.Name = "FailedJobsInstancesButton"
        btnFailedJobs.Text = "Failed Jobs"
        btnFailedJobs.BackColor = Color.LightGray
        btnFailedJobs.Top = 0
        btnFailedJobs.Left = 505
        btnFailedJobs.Height = 25
        btnFailedJobs.Width = 100
        m_miniToolbarPanel.Controls.Add(btnFailedJobs)


        ' Failed Jobs uses the same registration rule and the same not-registered handler as
        ' Inventory.
        If Not x.isRegistrationCodeValid Then
            AddHandler btnFailedJobs.Click, AddressOf btnInventoryAllInstancesNotRegistered_click
        Else
            AddHandler btnFailedJobs.Click, AddressOf btnFailedJobsAllInstances_click
        End If

        ' The label starts at 620, just past the last button's right edge at 605, and sits beside
        ' the row of buttons.
        Dim lbl As New Label
        lbl.Text = "<--- These reports run against all connected SQL Instances"
        lbl.Top = 0
        lbl.Left = 620
        lbl.Width = 400
        lbl.Height = 20
        lbl.Name = "reportsLabel"
        lbl.TextAlign = ContentAlignment.MiddleLeft
        m_miniToolbarPanel.Controls.Add(lbl)

    End Sub

    ''' <summary>
    ''' Reverses EncodeDatasourceStringWithBars. For example, "srv****bar****x" becomes "srv|x".
    ''' Entries are decoded only after the settings string has been split on "|".
    ''' </summary>
    Private Function FixDatasourceString(ByVal inString As String) As String
        Return inString.Replace("****bar****", "|")
    End Function
    ''' <summary>
    ''' Escapes bars so an entry can be stored inside the "|"-separated list, for example "srv|x"
    ''' becomes "srv****bar****x".
    ''' </summary>
    Private Function EncodeDatasourceStringWithBars(ByVal inString As String) As String
        Return inString.Replace("|", "****bar****")
    End Function


    ''' <summary>
    ''' Adds one server panel per call and is re-entered through the "ShowMainPanel_1" timer.
    ''' m_serverCount is both the number of panels already added and the position, among entries
    ''' that have a tree node, of the server to add next.
    ''' </summary>
    Private Sub showMainPanel1()
        Try
            Dim x As New MyXmlSettingsFile

            ' The list is re-read and re-sorted on every tick. m_serverCount indexes into this
            ' sorted order, so each tick must see the same ordering to pick the next server and
            ' not repeat one.
            Dim databases() As String = Split(x.getDatabaseNames, "|")
            Array.Sort(databases)
            Dim i As Int32 = 0
            Dim j As Int32 = 0

            For i = 0 To databases.Length - 1
                ' The existence test uses the decoded name as the tree key. Entries that are empty
                ' or have no tree node are skipped and never reach j.
                If databases(i) <> "" AndAlso Tree.Nodes("ServerHealth").Nodes(FixDatasourceString(databases(i))) IsNot Nothing Then
                    databases(i) = FixDatasourceString(databases(i))
                    ' j counts only entries in the tree, so empty or left-out entries never shift
                    ' which server a given m_serverCount selects.
                    If j = m_serverCount Then
                        Dim datasource As String = databases(i)
                        ' A Database object is built here only to derive the server name from the
                        ' datasource's connect string.
                        Dim tempDB As New Database(datasource, m_databaseName)
                        Dim serverName As String = tempDB.getServerNameFromConnectString()
                        Dim tempPanel As New Panel

                        ' m_serverCount is passed as the new panel's index, with m_currentPanel as
                        ' its parent.
                        LayoutHorizontalPanel(m_currentPanel, tempPanel, m_serverCount, 63)
                        Dim serverTextFromTree As String
                        ' Only entries with a child node under "ServerHealth", keyed by the decoded
                        ' text, are counted; the tree leaves out those past the instance limit. The
                        ' node text carries the connection state as a suffix.
                        serverTextFromTree = Tree.Nodes("ServerHealth").Nodes(databases(i)).Text
                        ' Disconnected and connecting servers both get only a title, which is the
                        ' full node text including its status suffix. Connected servers are titled
                        ' with the server name taken from the connect string.
                        If serverTextFromTree.IndexOf(" (Disconnected)") > -1 Then
                            fillMainDisconnectedPanelForDatabase(tempPanel, serverTextFromTree, datasource)
                        ElseIf serverTextFromTree.IndexOf(" (connecting...)") > -1 Then
                            fillMainDisconnectedPanelForDatabase(tempPanel, serverTextFromTree, datasource)
                        Else
                            fillMainPanelForDatabase(tempPanel, serverName, datasource)
                        End If

                        ' Runs once per server, in the same tick that adds its panel, with the
                        ' decoded datasource.
                        startServerSubtreeThread(databases(i))
                        ' Advancing the cursor makes the next tick select the tree entry after
                        ' this one.
                        m_serverCount += 1
                    End If
                    j += 1
                End If
            Next
            ' m_serverCount is still zero only when no entry was in the tree.
            If m_serverCount = 0 Then
                ' When this runs, j is also zero, so the block below finishes the progress bar and
                ' does not reschedule this method.
                goTimer("showMainPanelEmpty", 200)
            End If
            ' Example: with four servers in the tree, the tick that adds the second one leaves
            ' m_serverCount = 2 and j = 4. The method reschedules itself and sets progress to 50.
            ' The fourth tick makes them equal and finishes the bar.
            If m_serverCount < j Then
                goTimer("ShowMainPanel_1", 200)
                ' CInt rounds the percentage, so 1 of 3 shows 33 and 2 of 3 shows 67.
                GenericProgressBar.Value = CInt((m_serverCount * 100) / j)
            Else
                FinishProgressBar()
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the whole dashboard from scratch, including its toolbar.
    ''' </summary>
    Private Sub btnPerformanceDashboard_click(sender As System.Object, e As System.EventArgs)
        showMainPanel()
    End Sub
    ''' <summary>
    ''' Shared by the Inventory and Failed Jobs buttons when the registration code is not valid.
    ''' </summary>
    Private Sub btnInventoryAllInstancesNotRegistered_click(sender As System.Object, e As System.EventArgs)
        MessageBox.Show("You must enter a registration code to be able to use this feature.", "Not Registered")
    End Sub


    Private Sub btnDiskSpaceAllInstances_click(sender As System.Object, e As System.EventArgs)
    End Sub
    Private Sub btnFailedJobsAllInstances_click(sender As System.Object, e As System.EventArgs)
        showFailedJobsAllInstances()
    End Sub
    ''' <summary>
    ''' Runs the "Failed Jobs" report for every non-empty configured entry in sorted order. All
    ''' entries are included, even ones without a tree node, because this loop does not check the
    ''' tree. The first entry goes to showXmlReport with both flags False and the toolbar is
    ''' re-added after it. Every later entry passes True, True after a short pause.
    ''' </summary>
    Private Sub showFailedJobsAllInstances()
        m_currentPanel = Nothing
        m_currentListView = Nothing
        hideAllPanelsShowTitle("MainPanel")
        removeAllListViewsAndCharts()
        Dim tempPanel As New Panel
        tempPanel.Name = "DatabaseOverviewFailedJobs"
        m_currentListView = Nothing
        hideAllPanelsShowOne(tempPanel, "Failed Jobs Last 24 Hours - All Instances")
        startProgressBar()

        Dim x As New MyXmlSettingsFile

        Dim databases() As String = Split(x.getDatabaseNames, "|")
        ' Sorting makes instances appear alphabetically, in the same order as the dashboard.
        Array.Sort(databases)
        Dim isFirst As Boolean = True
        For i = 0 To databases.Length - 1
            If databases(i) <> "" Then
                databases(i) = FixDatasourceString(databases(i))
                Dim datasource As String = databases(i)
                If isFirst Then
                    ' The mode and report name are set before every showXmlReport call, so they
                    ' match the report being shown while that call runs.
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "Failed Jobs"
                    showXmlReport(datasource, "", False, False)
                    ' The toolbar is added only after the first showXmlReport call, never before
                    ' it and never for later instances.
                    addMainPanel1Buttons()
                    isFirst = False
                Else
                    ' Blocks the calling thread for 100 ms between instances.
                    Threading.Thread.Sleep(100)
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "Failed Jobs"
                    showXmlReport(datasource, "", True, True)

                End If

            End If
        Next
        FinishProgressBar()
        ' After the loop this replaces the per-instance "showXmlReport" mode, so the last recorded
        ' mode names the all-instances view.
        m_prevTimerMode = "showXmlReportAllInstances"
    End Sub
    Private Sub btnInventoryAllInstances_click(sender As System.Object, e As System.EventArgs)
        showInventoryAllInstances()


    End Sub
    ''' <summary>
    ''' Same flow as showFailedJobsAllInstances, with the "Inventory" report and a 100 ms pause
    ''' between instances.
    ''' </summary>
    Private Sub showInventoryAllInstances()
        m_currentPanel = Nothing
        m_currentListView = Nothing
        hideAllPanelsShowTitle("MainPanel")
        removeAllListViewsAndCharts()
        Dim tempPanel As New Panel
        tempPanel.Name = "DatabaseOverviewInventory"
        m_currentListView = Nothing
        hideAllPanelsShowOne(tempPanel, "Inventory - All Instances")
        startProgressBar()

        Dim x As New MyXmlSettingsFile

        Dim databases() As String = Split(x.getDatabaseNames, "|")
        Array.Sort(databases)
        Dim isFirst As Boolean = True
        For i = 0 To databases.Length - 1
            ' Empty entries, such as the lone "" from an empty setting, are skipped, and isFirst
            ' stays True until a real entry appears.
            If databases(i) <> "" Then
                databases(i) = FixDatasourceString(databases(i))
                Dim datasource As String = databases(i)
                If isFirst Then
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "Inventory"
                    showXmlReport(datasource, "", False, False)
                    addMainPanel1Buttons()
                    isFirst = False
                Else
                    Threading.Thread.Sleep(100)
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "Inventory"
                    showXmlReport(datasource, "", True, True)

                End If

            End If
        Next
        FinishProgressBar()
        m_prevTimerMode = "showXmlReportAllInstances"


    End Sub

    Private Sub btnFileUtilizationAllInstances_click(sender As System.Object, e As System.EventArgs)
        showFileUtilizationAllInstances()
    End Sub
    ''' <summary>
    ''' Same flow as showFailedJobsAllInstances, with the "File Utilization" report and a 100 ms
    ''' pause between instances.
    ''' </summary>
    Private Sub showFileUtilizationAllInstances()
        m_currentPanel = Nothing
        m_currentListView = Nothing
        hideAllPanelsShowTitle("MainPanel")
        removeAllListViewsAndCharts()
        Dim tempPanel As New Panel
        tempPanel.Name = "DatabaseOverviewFileUtilization"
        m_currentListView = Nothing
        hideAllPanelsShowOne(tempPanel, "File Utilization - All Instances")
        startProgressBar()

        Dim x As New MyXmlSettingsFile

        Dim databases() As String = Split(x.getDatabaseNames, "|")
        Array.Sort(databases)
        Dim isFirst As Boolean = True
        For i = 0 To databases.Length - 1
            If databases(i) <> "" Then
                databases(i) = FixDatasourceString(databases(i))
                Dim datasource As String = databases(i)
                If isFirst Then
                    ' The report name set here must be identical before the first call and before
                    ' every later call, so all instances show the same report.
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "File Utilization"
                    showXmlReport(datasource, "", False, False)
                    addMainPanel1Buttons()
                    isFirst = False
                Else
                    Threading.Thread.Sleep(100)
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "File Utilization"
                    showXmlReport(datasource, "", True, True)

                End If

            End If
        Next
        FinishProgressBar()
        m_prevTimerMode = "showXmlReportAllInstances"

    End Sub
    Private Sub btnCheckDBStatusAllInstances_click(sender As System.Object, e As System.EventArgs)
        showCheckDBStatusAllInstances()
    End Sub
    ''' <summary>
    ''' Same flow as showFailedJobsAllInstances, with the "DBCC CheckDB" report and a longer 200 ms
    ''' pause between instances.
    ''' </summary>
    Private Sub showCheckDBStatusAllInstances()
        m_currentPanel = Nothing
        m_currentListView = Nothing
        hideAllPanelsShowTitle("MainPanel")
        removeAllListViewsAndCharts()
        Dim tempPanel As New Panel
        tempPanel.Name = "DatabaseOverviewCheckDB"
        m_currentListView = Nothing
        hideAllPanelsShowOne(tempPanel, "CheckDB Status - All Instances")
        startProgressBar()

        Dim x As New MyXmlSettingsFile

        Dim databases() As String = Split(x.getDatabaseNames, "|")
        Array.Sort(databases)
        Dim isFirst As Boolean = True
        For i = 0 To databases.Length - 1
            If databases(i) <> "" Then
                databases(i) = FixDatasourceString(databases(i))
                Dim datasource As String = databases(i)
                If isFirst Then
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "DBCC CheckDB"
                    showXmlReport(datasource, "", False, False)
                    addMainPanel1Buttons()
                    isFirst = False
                Else
                    ' This report waits 200 ms between instances rather than 100.
                    Threading.Thread.Sleep(200)
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "DBCC CheckDB"
                    showXmlReport(datasource, "", True, True)

                End If

            End If
        Next
        FinishProgressBar()
        m_prevTimerMode = "showXmlReportAllInstances"

    End Sub


    Private Sub btnBackupStatusAllInstances_click(sender As System.Object, e As System.EventArgs)
        showBackupStatusAllInstances()

    End Sub
    ''' <summary>
    ''' Same flow as showFailedJobsAllInstances, with the "Backup Status" report and a 200 ms pause
    ''' between instances.
    ''' </summary>
    Private Sub showBackupStatusAllInstances()
        m_currentPanel = Nothing
        m_currentListView = Nothing
        hideAllPanelsShowTitle("MainPanel")
        removeAllListViewsAndCharts()
        Dim tempPanel As New Panel
        tempPanel.Name = "DatabaseOverviewBackups"
        m_currentListView = Nothing
        hideAllPanelsShowOne(tempPanel, "Backup Status - All Instances")
        startProgressBar()

        Dim x As New MyXmlSettingsFile

        Dim databases() As String = Split(x.getDatabaseNames, "|")
        Array.Sort(databases)
        Dim isFirst As Boolean = True
        For i = 0 To databases.Length - 1
            If databases(i) <> "" Then
                databases(i) = FixDatasourceString(databases(i))
                Dim datasource As String = databases(i)
                If isFirst Then
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "Backup Status"
                    showXmlReport(datasource, "", False, False)
                    addMainPanel1Buttons()
                    isFirst = False
                Else
                    Threading.Thread.Sleep(200)
                    m_prevTimerMode = "showXmlReport"
                    m_prevXmlReport = "Backup Status"
                    showXmlReport(datasource, "", True, True)

                End If

            End If
        Next
        ' The progress bar is finished only after every instance has been shown, because this loop
        ' runs in a single pass instead of per timer tick.
        FinishProgressBar()
        m_prevTimerMode = "showXmlReportAllInstances"

    End Sub
    ''' <summary>
    ''' Shows the license page in an embedded browser. A localized HTML template is filled with the
    ''' license level and instance count.
    ''' </summary>
    Private Sub showMainPanelLicense()
        Try


            hideAllPanelsShowTitle("Database Health Monitor License")
            Dim tempPanel As New Panel
            tempPanel.Name = "LicenseDetails"
            m_currentListView = Nothing
            hideAllPanelsShowOne(tempPanel, "Database Health Monitor License")
            Dim web As New WebBrowser
            web = New System.Windows.Forms.WebBrowser()
            web.AllowWebBrowserDrop = False
            web.Dock = System.Windows.Forms.DockStyle.Fill
            web.IsWebBrowserContextMenuEnabled = True
            web.Name = "webBrowser"
            web.ScrollBarsEnabled = True
            web.TabIndex = 0
            web.WebBrowserShortcutsEnabled = False
            web.Visible = True
            m_currentPanel.Controls.Add(web)
            ' Navigating to about:blank gives the control a document that the filled-in HTML can
            ' be written into.
            web.Navigate("about:blank")
            ' An InstanceLimit of 9999 or more is shown as "unlimited". For example, 5 shows "5"
            ' and 9999 shows "unlimited".
            Dim count As String = InstanceLimit.ToString
            If count >= 9999 Then
                count = "unlimited"
            End If
            Dim html2 As String = m_strLanguages.Load("htmlLicense")
            ' The template must contain the <<LICENSE_TYPE>> and <<LICENSE_COUNT>> placeholders.
            ' Any placeholder missing from it is simply left unfilled.
            html2 = html2.Replace("<<LICENSE_TYPE>>", LicenseLevel)
            html2 = html2.Replace("<<LICENSE_COUNT>>", count)
            web.Document.Write(html2)
            ' The navigation handler is attached only after the page is written, so the initial
            ' blank navigation is not cancelled.
            AddHandler web.Navigating, AddressOf WebBrowser_Navigating

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Welcome page shown when no servers are configured. It is localized HTML whose background
    ''' matches the horizontal panel color.
    ''' </summary>
    Private Sub showMainPanelEmpty()
        Try
            Dim tempPanel As New Panel
            tempPanel.Name = "DatabaseOverview"
            m_currentListView = Nothing
            hideAllPanelsShowOne(tempPanel, "")
            Dim web As New WebBrowser
            web = New System.Windows.Forms.WebBrowser()
            web.AllowWebBrowserDrop = False
            web.Dock = System.Windows.Forms.DockStyle.Fill
            web.IsWebBrowserContextMenuEnabled = False
            web.Name = "webBrowser"
            web.ScrollBarsEnabled = False
            web.TabIndex = 0
            web.WebBrowserShortcutsEnabled = False
            web.Visible = True
            m_currentPanel.Controls.Add(web)
            web.Navigate("about:blank")
            Dim backgroundColor As Color
            backgroundColor = ColorHelper.getColors("horizontalpanelbackground")
            Dim strColor As String
            ' Builds a CSS hex color from the RGB bytes. For example, R=240, G=240, B=240 gives
            ' "#F0F0F0". Alpha is dropped.
            strColor = "#" + backgroundColor.R.ToString("X2") + backgroundColor.G.ToString("X2") + backgroundColor.B.ToString("X2")

            Dim html As String = "<html><head><style>body { background-color: " & strColor & "; }</style></head><body>" & m_strLanguages.Load("htmlWelcome") & "</body></html>"
            web.Document.Write(html)
            ' Attached after writing the document so the initial load is not cancelled. Only later
            ' navigations, such as clicked links, are intercepted.
            AddHandler web.Navigating, AddressOf WebBrowser_Navigating

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels every navigation inside the embedded pages and opens a fixed external page in the
    ''' system's default handler. Any failure to start that handler is silently ignored.
    ''' </summary>
    Sub WebBrowser_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
        e.Cancel = True
        Try
            System.Diagnostics.Process.Start("https://consulting.example/services/")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Disconnected or connecting servers get only a title. The title text is the tree node text,
    ''' which includes the status suffix.
    ''' </summary>
    Private Sub fillMainDisconnectedPanelForDatabase(ByRef p As Panel, ByVal serverName As String, ByVal datasource As String)
        ' The "Server`" + datasource name follows the backtick-separated naming that
        ' MainPanelLabelClick splits on.
        addTitleToPanel(p, serverName, "Server`" & datasource, 400)
    End Sub

    ''' <summary>
    ''' Connected servers get a title with the server name from the connect string, named in the
    ''' same backtick format as the disconnected case.
    ''' </summary>
    Private Sub fillMainPanelForDatabase(ByRef p As Panel, ByVal serverName As String, ByVal datasource As String)
        Dim q As New Query
        addTitleToPanel(p, serverName, "Server`" & datasource, 400)
    End Sub


    'labels on the main panel just show quick stats - if clicked on, the user is brought to a page showing a lot of details about the topic
    Private Sub addStatToMainPanel(ByRef parentPanel As Panel, ByVal labelColor As Color, ByVal top As Int32, ByVal left As Int32, ByVal height As Int32, ByVal width As Int32, ByVal text As String, Optional ByVal name As String = "", Optional ByVal alignment As Int32 = 1, Optional ByVal bClickCursor As Boolean = False)
        ' Stat labels are 8-point text. A clickable label is underlined and shows a hand cursor,
        ' but every label gets the click handler either way.
        Try
            Dim tempLabel As New Label
            tempLabel.Text = text
            tempLabel.ForeColor = labelColor
            tempLabel.Top = top
            tempLabel.Left = left
            tempLabel.Width = width
            tempLabel.Height = height
            tempLabel.Name = name
            If bClickCursor Then
                tempLabel.Font = New Font(tempLabel.Font.Name, 8, FontStyle.Underline)
                tempLabel.Cursor = Cursors.Hand
            Else
                tempLabel.Font = New Font(tempLabel.Font.Name, 8)
            End If
            ' The integer is cast straight to ContentAlignment. The default 1 is TopLeft, and 16
            ' would be MiddleLeft.
            tempLabel.TextAlign = CType(alignment, ContentAlignment)
            ' MainPanelLabelClick routes on the label's name, which takes the form
            ' "Kind`datasource". A label with an empty or unrecognized kind does nothing when
            ' clicked.
            AddHandler tempLabel.Click, AddressOf MainPanelLabelClick
            parentPanel.Controls.Add(tempLabel)


        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree one "|"-separated segment at a time, matching on node Text, not Key. For
    ''' example, "A|B|C" finds children titled "A" and recurses with "B|C" into each one. At the
    ''' last segment every match is selected in turn, so the last matching sibling ends up selected.
    ''' </summary>
    Private Sub TreeviewChangeSelection(ByVal nodepath As String, ByRef n As System.Windows.Forms.TreeNodeCollection)

        Dim treenodes() As String = nodepath.Split("|")

        If treenodes.Count > 1 Then
            ' Drops the first segment and its following bar. For example, "A|B|C" becomes "B|C".
            Dim remaining As String = nodepath.Substring(treenodes(0).Length + 1)
            For Each node As TreeNode In n
                If node.Text = treenodes(0) Then
                    TreeviewChangeSelection(remaining, node.Nodes)
                End If
            Next
        ElseIf treenodes.Count = 1 Then
            For Each node As TreeNode In n
                If node.Text = treenodes(0) Then
                    Tree.SelectedNode = node
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Joins the non-empty levels with "|" and selects the matching tree path. Empty levels are
    ''' skipped, so ("A", "", "C", "", "") becomes "A|C". A level that itself contains "|" is
    ''' treated as several levels.
    ''' </summary>
    Public Sub SelectTreeItem(ByVal level1 As String, ByVal level2 As String, ByVal level3 As String, ByVal level4 As String, ByVal level5 As String)
        Dim fullNode As String
        fullNode = level1
        If level2.Length > 0 Then
            fullNode += "|" + level2
        End If
        If level3.Length > 0 Then
            fullNode += "|" + level3
        End If
        If level4.Length > 0 Then
            fullNode += "|" + level4
        End If
        If level5.Length > 0 Then
            fullNode += "|" + level5
        End If
        TreeviewChangeSelection(fullNode, Tree.Nodes)
        Dim sendText As String
        sendText = fullNode
        TreeviewChangeSelection(sendText, Tree.Nodes)

    End Sub
    Private Sub MainPanelLabelClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Label names take the form "Kind`datasource". For example, "Connections`srv1" splits
            ' into "Connections" and "srv1", and the second part is used as the server's tree key.
            Dim text() As String = Split(DirectCast(sender, Label).Name, "`")

            Select Case text(0)
                Case "ActiveQueries"
                    m_datasourceString = text(1)
                    m_databaseName = ""
                    ' The flag is set just before the tree selection changes, for the tree's
                    ' selection handling to read.
                    m_treeviewSkiptActionOnSelect = True
                    ' The node is looked up by key, which is the datasource. If no such node
                    ' exists, the selection becomes Nothing.
                    Me.Tree.SelectedNode = Me.Tree.Nodes("ServerHealth").Nodes(text(1))
                    showXmlReportLoading("What is Active")

                ' CacheHitRatio and PlanCache open the same plan cache view.
                Case "CacheHitRatio"
                    m_datasourceString = text(1)
                    m_databaseName = ""
                    m_treeviewSkiptActionOnSelect = True
                    Me.Tree.SelectedNode = Me.Tree.Nodes("ServerHealth").Nodes(text(1))
                    showLoading("ShowPlanCache", "Plan Cache By Database")
                Case "PlanCache"
                    m_datasourceString = text(1)
                    m_databaseName = ""
                    m_treeviewSkiptActionOnSelect = True
                    Me.Tree.SelectedNode = Me.Tree.Nodes("ServerHealth").Nodes(text(1))
                    showLoading("ShowPlanCache", "Plan Cache By Database")
                ' For this kind, the part after the backtick is handed to Process.Start as is. Any
                ' failure to open it is silently ignored.
                Case "UpdateAvailable"
                    Try
                        System.Diagnostics.Process.Start(text(1).ToString())
                    Catch

                    End Try

                Case "Connections"
                    m_datasourceString = text(1)
                    m_databaseName = ""
                    m_treeviewSkiptActionOnSelect = True
                    Me.Tree.SelectedNode = Me.Tree.Nodes("ServerHealth").Nodes(text(1))
                    showLoading("ConnectionsByDatabase", "Connections by Database")




            End Select


        Catch ex As Exception
            ' Exceptions from routing are reported through DebugMessages. This includes a name
            ' with no backtick part, for which text(1) does not exist.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub


End Class
