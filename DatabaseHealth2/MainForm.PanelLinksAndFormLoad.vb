' Builds the buttons, stat labels and link labels shown on panels, and routes their clicks either
' to report loaders or to navigation in the server tree. Clickable labels carry a command in their
' Name, separated by backticks, which Label_Click splits and dispatches. Page changes are not run
' directly: goTimer stores a mode string and starts Timer1. The shared fields m_datasourceString,
' m_databaseName, m_timerExtraParam and m_prevXmlReport define the current page.
' pushGoBackStackItem records those fields on a stack, and goBackInHistoryStack restores them
' before scheduling the earlier mode. Form load also handles the splash and license-acceptance
' path and the stored list of connected servers.
Imports System.Threading
Imports System.IO.Compression
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DatabaseHealthComponents
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Threading.ThreadPool


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates a button with the shared button colour at the given position and adds it to
    ''' parentPanel. If any step throws, the exception is discarded and the partly set up button is
    ''' still returned.
    ''' </summary>
    Private Function addButtonToPanel(ByRef parentPanel As Panel, top As Integer, left As Integer, height As Integer, width As Integer, text As String, Optional ByVal name As String = "") As Button
        Dim androidButton As New Button()

        Try
            androidButton.Text = text
            androidButton.BackColor = ColorHelper.getColors("buttoncolor")
            androidButton.Top = top
            androidButton.Left = left
            androidButton.Width = width
            androidButton.Height = height
            parentPanel.Controls.Add(androidButton)
        Catch ex As Exception

        End Try

        Return androidButton

    End Function

    ''' <summary>
    ''' Adds an 8-point black label at the given position. Because AutoSize is turned on after width
    ''' and height are set, the label resizes to fit its text. Only a non-empty name makes the label
    ''' clickable, and that name must be in Label_Click's backtick format, e.g.
    ''' "Database`dbName`datasource".
    ''' </summary>
    Private Function addServerStatToPanel(ByRef parentPanel As Panel, top As Integer, left As Integer, height As Integer, width As Integer, text As String, Optional ByVal name As String = "", Optional ByVal alignment As Integer = ContentAlignment.TopLeft) As Label

        Dim lbl As New Label()

        lbl.Text = text
        lbl.Font = New Font(lbl.Font.Name, 8)
        lbl.ForeColor = Color.Black
        lbl.Top = top
        lbl.Left = left
        lbl.Width = width
        lbl.Height = height
        lbl.TextAlign = alignment
        lbl.AutoSize = True

        If name.Length > 0 Then
            lbl.Name = name
            AddHandler lbl.Click, AddressOf Label_Click
        End If

        parentPanel.Controls.Add(lbl)
        ' Places the label above sibling controls already on the panel, so overlapping controls do
        ' not hide it.
        lbl.BringToFront()

        Return lbl

    End Function

    ''' <summary>
    ''' Same as addServerStatToPanel but builds a LinkLabel. Since LinkLabel derives from Label, it
    ''' can be returned as Label, and the cast in Label_Click still works for it.
    ''' </summary>
    Private Function addServerStatLinkToPanel(ByRef parentPanel As Panel, top As Integer, left As Integer, height As Integer, width As Integer, text As String, Optional ByVal name As String = "", Optional ByVal alignment As Integer = ContentAlignment.TopLeft) As Label

        Dim lbl As New LinkLabel()

        lbl.Text = text
        lbl.Font = New Font(lbl.Font.Name, 8)
        lbl.ForeColor = Color.Black
        lbl.Top = top
        lbl.Left = left
        lbl.Width = width
        lbl.Height = height
        lbl.TextAlign = alignment
        lbl.AutoSize = True

        If name.Length > 0 Then
            lbl.Name = name
            AddHandler lbl.Click, AddressOf Label_Click
        End If

        parentPanel.Controls.Add(lbl)
        lbl.BringToFront()

        Return lbl

    End Function

    ''' <summary>
    ''' The urlLink value is stored in the label's Name instead of its text, so the click handler
    ''' can read it back without a separate lookup.
    ''' </summary>
    Private Sub addWebsiteLinkToPanel(ByRef parentPanel As Panel, top As Integer, left As Integer, height As Integer, width As Integer, text As String, urlLink As String)

        Dim lbl As New LinkLabel()

        lbl.Text = "Website: " + text
        lbl.Font = New Font(lbl.Font.Name, 8)
        lbl.Top = top
        lbl.Left = left
        lbl.Width = width
        lbl.Height = height
        lbl.Name = urlLink

        AddHandler lbl.Click, AddressOf WebsiteLinkLabel_Click

        parentPanel.Controls.Add(lbl)

    End Sub

    ''' <summary>
    ''' The sender is cast to Label, which also accepts the LinkLabel made by addWebsiteLinkToPanel.
    ''' Its Name is appended to a fixed base web address and opened with the default handler. Any
    ''' failure is ignored.
    ''' </summary>
    Private Sub WebsiteLinkLabel_Click(sender As Object, e As EventArgs)

        Try
            Dim lbl As Label = DirectCast(sender, Label) 'sender as label

            Process.Start("https://product.example/" & lbl.Name)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on the exact button caption. Known captions map to an internal report key plus a
    ''' display title for showLoading, e.g. "DBCC CheckDB" becomes key "LastDBCCKnownGood" with a
    ''' longer title. The two hourly captions use their own heat-map methods, and any other caption
    ''' is passed on unchanged as an XML report name.
    ''' </summary>
    Private Sub ReportLink_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim buttonObj As Button = CType(sender, Button)

        Select Case buttonObj.Text

            Case "Large Tables"
                showLoading("LargeTables", "Large Tables")

            Case "Databases by Size"
                showLoading("DatabaseBySize", "Databases by Size")

            Case "Error Log"
                showLoading("ErrorLogReport", "Error Log")

            Case "Suspect Pages"
                showLoading("SuspectPages", "Suspect Pages")

            Case "CPU by Database"
                showLoading("CPUByDatabase", "CPU by Database")

            Case "Quick Scan Report"
                showLoading("QuickScanReport", "Quick Scan Report")

            Case "DBCC CheckDB"
                showLoading("LastDBCCKnownGood", "Last DBCC CheckDB Known Good by Database")

            Case "CPU Load by Hour"
                showCpuHeatMapReport()

            Case "Blocking by Hour"
                showBlockingHeatMapReport()

            Case "Linked Servers"
                showLoading("LinkedServersReport", "Linked Servers Report")

            Case Else
                showXmlReportLoading(buttonObj.Text)

        End Select

    End Sub

    ''' <summary>
    ''' Same caption-to-report table as ReportLink_Click, driven by the ComboBox's current text. A
    ''' report added or renamed in one table needs the same change in the other to behave alike.
    ''' </summary>
    Private Sub ReportLinkBox_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim buttonObj As ComboBox = CType(sender, ComboBox)

        Select Case buttonObj.Text

            Case "Large Tables"
                showLoading("LargeTables", "Large Tables")

            Case "Databases by Size"
                showLoading("DatabaseBySize", "Databases by Size")

            Case "Error Log"
                showLoading("ErrorLogReport", "Error Log")

            Case "Suspect Pages"
                showLoading("SuspectPages", "Suspect Pages")

            Case "CPU by Database"
                showLoading("CPUByDatabase", "CPU by Database")

            Case "Quick Scan Report"
                showLoading("QuickScanReport", "Quick Scan Report")

            Case "DBCC CheckDB"
                showLoading("LastDBCCKnownGood", "Last DBCC CheckDB Known Good by Database")

            Case "CPU Load by Hour"
                showCpuHeatMapReport()

            Case "Blocking by Hour"
                showBlockingHeatMapReport()

            Case "Linked Servers"
                showLoading("LinkedServersReport", "Linked Servers Report")

            Case Else
                showXmlReportLoading(buttonObj.Text)

        End Select

    End Sub

    ''' <summary>
    ''' The label Name is split on backticks: parts(0) selects the action and later parts carry
    ''' arguments. "Server" and "IndexReview" read parts(1), while "Database" and "Frag" also read
    ''' parts(2), so those names need that many segments. An unmatched command does nothing.
    ''' </summary>
    Private Sub Label_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim parts As String()
        Dim labelObj As Label

        labelObj = CType(sender, Label)
        parts = Split(labelObj.Name, "`")

        Select Case parts(0)

            Case "HistoricWaits"

                ' A Database object is built only to derive the server name from the current
                ' connection string. The server overview opens only when that instance is not
                ' already monitored historically.
                Dim DB As New Database(m_datasourceString, "")
                Dim serverName As String = DB.getServerNameFromConnectString()

                If Not Me.isInstanceBeingMonitoredHistoric(serverName) Then
                    ServerOverviewPanel_1_Click(sender, e)
                End If

            Case "IndexReview"

                ' The extra parameter is kept in the shared field before the modal dialog opens
                ' with the current connection and database.
                m_timerExtraParam = parts(1)
                Dim obj As New IndexReview()
                obj.SetConnectString(m_datasourceString)
                obj.SetDatabaseName(m_databaseName)
                obj.ShowDialog()

            Case "Server"

                ' The current server switches and the database is cleared. The tree node is looked
                ' up by key, so the node under "ServerHealth" must be keyed by the same datasource
                ' string held in the label.
                m_datasourceString = parts(1)
                m_databaseName = ""
                Me.Tree.SelectedNode = Me.Tree.Nodes("ServerHealth").Nodes(parts(1))

            Case "Database"

                m_datasourceString = parts(2)
                m_databaseName = parts(1)
                ' Node path is ServerHealth > datasource > RealTime > database name, matching the
                ' segment order "Database`database`datasource".
                Me.Tree.SelectedNode = Me.Tree.Nodes("ServerHealth").Nodes(parts(2)).Nodes("RealTime").Nodes(parts(1))

            Case "Frag"

                ' Unlike "Database", this sets the current server and database without moving the
                ' tree selection, then shows the fragmentation panel.
                m_datasourceString = parts(2)
                m_databaseName = parts(1)
                showIndexFragPanel()

            Case "NeedsParams"

                activateDatabaseSubNode("NeedsParameters")

            Case "Backups"

                activateDatabaseSubNode("Backups")

            Case "LongRunning"

                activateDatabaseSubNode("LongRunning")

            Case "Indexes"

                ' Both "Indexes" and "DuplicateIndexesOverview" open the same IndexDuplicates sub
                ' node.
                activateDatabaseSubNode("IndexDuplicates")

            Case "DuplicateIndexesOverview"

                activateDatabaseSubNode("IndexDuplicates")

            Case "UnusedIndexesOverview"

                activateDatabaseSubNode("UnusedIndexes")

            Case "PlanCache"

                showLoading("ShowPlanCache", "Plan Cache By Database")

            Case "CPUbyDatabase"

                showLoading("CPUByDatabase", "CPU by Database")

            Case "ServerConnections"

                showLoading("ConnectionsByDatabase", "Connections by Database")

            Case "PageWrites"

                showLoading("PageWritesByDatabase", "Page Writes by Database")

            Case "PageReads"

                showLoading("PageReadsByDatabase", "Page Reads by Database")

            Case "Waits"

                showLoading("WaitsByDatabase", "Waits by Type")

            Case "OneTime"

                showLoading("OneTimeByDatabase", "One Time Use Queries by Database")

            Case "ServerNeedsParams"

                showLoading("NeedsParamsByDatabase", "Possible Queries Needing Params By Database")

            Case "DatabaseConnections"

                activateDatabaseSubNode("Connections")

            Case "DiskUsage"

                activateDatabaseSubNode("DiskSpace")

            Case "Files"

                activateDatabaseSubNode("Files")

            Case "DriveIO"

                ' Goes through the XML report path by title rather than through showLoading.
                showXmlReportLoading("I/O By Database")

            Case "LargeTables"

                showLoading("LargeTables", "Large Tables")

            Case "DatabaseBySize"

                showLoading("DatabaseBySize", "Databases by Size")

            Case "HistoricCPU"

                ' This report needs the shared history connection. Without it the user is told,
                ' and nothing else happens.
                If Me.m_sharedHistoryConnection Is Nothing Then
                    MsgBox("This report requires historic reporting to be enabled.")
                    Exit Sub
                End If

                showLoading("CpuHeatMap", "CPU Load by Hour By Day")
        End Select

    End Sub

    ''' <summary>
    ''' Counts the stored servers by splitting the saved list on "|". For example, "a|b|c" gives 3,
    ''' and an empty list gives 0 because the split is skipped.
    ''' </summary>
    Private Function getCurrentConnectionCount() As Int32

        Dim numberOfConnections As Int32 = 0
        Dim xml As New MyXmlSettingsFile()
        Dim xmlObj As String = CStr(xml.getDatabaseNames())

        If xmlObj.Length > 0 Then
            Dim list As String() = Split(xmlObj, "|")
            numberOfConnections = list.Count
        End If

        Return numberOfConnections

    End Function

    ''' <summary>
    ''' A new server can only be added while the stored count is below InstanceLimit. Otherwise the
    ''' license panel is shown instead of the connect dialog.
    ''' </summary>
    Public Sub connectToServer()

        If getCurrentConnectionCount() < InstanceLimit Then

            Dim objXML As New MyXmlSettingsFile
            Dim connectDialog As New ConnectToSqlServer()

            Dim r As DialogResult = connectDialog.ShowDialog()

            If r = DialogResult.OK Then

                Dim connectString As String = connectDialog.GetConnectString()

                ' Azure connections get the chosen database and an ";&isAzure=1" marker appended,
                ' so the edition travels inside the stored string.
                If connectDialog.GetEdition() = "SQL Azure" Then
                    connectString = connectString & ";database=" & connectDialog.GetDatabaseName() & ";&isAzure=1"
                End If

                ' The new entry is appended to the existing bar-delimited list, which is why
                ' getCurrentConnectionCount can count entries by splitting on "|".
                Dim databaseNames As String = objXML.getDatabaseNames() + "|" + EncodeDatasourceStringWithBars(connectString)

                ' The whole list is encrypted before saving, so DatabaseNames holds ciphertext.
                ' The tree is then rebuilt so the new server appears.
                Dim crypt As New SimpleAES("ENCRYPTION_PASSPHRASE")
                objXML.SetValue("DatabaseNames", crypt.EncryptData(databaseNames))
                objXML.Save()

                LoadTree()

            End If

        Else
            MsgBox("Not enough licenses. There are several ways to extend your license count to connect to more SQL Servers.")
            showMainPanelLicense()
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)

        connectToServer()

    End Sub

    Private Sub MainForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' CancelAsync only requests cancellation; the startup worker stops only when it checks its
        ' cancellation flag.
        StartupBackgroundWorker.CancelAsync()

    End Sub

    ''' <summary>
    ''' The expiry check runs before anything else is set up. SetMinThreads raises the thread pool's
    ''' minimum worker and I/O threads to 150, so many tasks can start at once without waiting for
    ''' the pool to grow. KeyPreview lets the form see key presses before the focused control does.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        checkExpired()

        m_strLanguages.setLanguage("English")
        SetMinThreads(150, 150)
        Me.KeyPreview = True

        Dim bHideSplash As Boolean = False

        For Each line As String In My.Application.CommandLineArgs

            ' The check is case-insensitive and prefix-based, so "/NoSplash", "-nosplash" and
            ' "nosplash" all skip the splash path.
            If line.ToLower.StartsWith("/nosplash") Or line.ToLower.StartsWith("-nosplash") Or line.ToLower.StartsWith("nosplash") Then
                bHideSplash = True
            End If

        Next

        Dim objXML As New MyXmlSettingsFile
        If objXML.[GetValue]("DarkMode", "").Contains("True") Then

            DarkModeToolStripMenuItem.Checked = True
            m_colorMode = 1
            setMainWindowColors()

        End If

        ' Without the splash, the tree loads at once and the license and version checks below are
        ' not run.
        If bHideSplash Then

            LoadTree()
            GenericPageTitle.Visible = True
            PictureBox1.Visible = True
            Tree.Visible = True

        Else

            Dim strVersion As String
            strVersion = String.Format("Version {0}.{1:00}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)

            If (objXML.[GetValue]("VersionAccepted", "") <> strVersion) Then
                LicenseAgreement.ShowDialog()
            End If


            ' Settings are read again after the dialog, so the acceptance checks below see the
            ' file's current values instead of those read before it.
            objXML.Reload()

            m_reportsXmlConfig.Load()

            Dim iUseCount As Int32 = objXML.GetValueAsInt("UseCount", 0)
            iUseCount = iUseCount + 1

            If objXML.[GetValue]("LicenseAgreementAccepted", "") <> "True" Then
                Me.Close()
            End If


            If (objXML.[GetValue]("VersionAccepted", "") <> strVersion) Then
                Me.Close()
            End If

            ' Background startup begins, and the splash page is scheduled through Timer1 after 100
            ' ms instead of being drawn here.
            StartThreadForStartupBackgroundWorker()
            goTimer("ShowSplashScreen", 100)

        End If

        ' The horizontal scroll bar is created once, hidden, and wired to hScrollBar_ValueChanged
        ' before it is ever shown.
        m_scrollBar = New HScrollBar()
        m_scrollBar.Name = "HorizontalScrollBar"
        m_scrollBar.Visible = False ' Start off hidden until a Server Overview with a horizons should appear
        AddHandler m_scrollBar.ValueChanged, AddressOf hScrollBar_ValueChanged
        Controls.Add(m_scrollBar)

    End Sub

    ''' <summary>
    ''' Normalises the mode before recording it. Any mode starting "LoadServerPanel" is stored as
    ''' "showServerOverviewPanel". If the previous timer mode starts with "LoadDatabasePanel" or
    ''' "showHistoricDatabaseOverviewPanel", that overview is recorded instead, and the later check
    ''' wins. The length checks keep Substring from throwing on short strings.
    ''' </summary>
    Private Sub pushGoBackStackItem(mode As String)

        If mode.Length >= 15 Then
            If mode.Substring(0, 15) = "LoadServerPanel" Then
                mode = "showServerOverviewPanel"
            End If
        End If

        If m_prevTimerMode.Length >= 17 Then
            If m_prevTimerMode.Substring(0, 17) = "LoadDatabasePanel" Then
                mode = "DatabaseOverviewPanel"
            End If
        End If

        If m_prevTimerMode.Length >= 33 Then
            If m_prevTimerMode.Substring(0, 33) = "showHistoricDatabaseOverviewPanel" Then
                mode = "showHistoricDatabaseOverviewPanel"
            End If
        End If

        ' The splash screen is never a back target.
        If mode = "ShowSplashScreen"  Then Exit Sub

        ' A push whose combined mode and page fields equal the last pushed key is dropped, so
        ' repeated refreshes of one page add only one entry.
        If m_lastPushGoBackStackItem = mode & m_timerExtraParam & m_prevXmlReport & m_prevXmlReport & m_datasourceString & m_databaseName Then Exit Sub

        m_lastPushGoBackStackItem = mode & m_timerExtraParam & m_prevXmlReport & m_prevXmlReport & m_datasourceString & m_databaseName

        Dim historyObject As GoBackHistoryObject = New GoBackHistoryObject()

        historyObject.pageMode = mode
        historyObject.timerExtraParam = m_timerExtraParam
        historyObject.prevXmlReport = m_prevXmlReport
        historyObject.datasourceString = m_datasourceString
        historyObject.databaseName = m_databaseName

        m_goBackHistoryStack.Push(historyObject)

    End Sub

    ''' <summary>
    ''' Builds a text dump of the stack that is not used afterwards. On an empty stack nothing
    ''' happens.
    ''' </summary>
    Private Sub goBackInHistoryStack()

        Dim report = ""

        For Each historyObject As GoBackHistoryObject In m_goBackHistoryStack
            report = report & historyObject.pageMode & vbCrLf & historyObject.datasourceString & vbCrLf & historyObject.prevXmlReport & vbCrLf & historyObject.databaseName & vbCrLf & vbCrLf
        Next

        Dim historyObjectToGoBack As GoBackHistoryObject

        If m_goBackHistoryStack.Count > 0 Then

            ' if we hit the back button when on somepage we don't want to go back to that same page
            If m_goBackHistoryStack.Count > 1 Then
                historyObjectToGoBack = m_goBackHistoryStack.Pop()
            End If

            historyObjectToGoBack = m_goBackHistoryStack.Pop()

            report = report & "Jumping to ........ " & historyObjectToGoBack.pageMode & vbCrLf & historyObjectToGoBack.datasourceString & vbCrLf & historyObjectToGoBack.prevXmlReport & vbCrLf & historyObjectToGoBack.databaseName & vbCrLf & vbCrLf

            ' The page fields are restored before the mode is scheduled, so the target page runs
            ' against the server and database it was recorded with.
            m_timerExtraParam = historyObjectToGoBack.timerExtraParam
            m_prevXmlReport = historyObjectToGoBack.prevXmlReport
            m_datasourceString = historyObjectToGoBack.datasourceString
            m_databaseName = historyObjectToGoBack.databaseName

            goTimer(historyObjectToGoBack.pageMode, 10)

            m_bSkipSelectOnFocus = True

        End If

    End Sub

    ''' <summary>
    ''' The mode is only stored here; Timer1 is restarted with the given interval in milliseconds.
    ''' The previous mode is kept in m_saveTimerMode unless it was empty. A second call before the
    ''' timer fires replaces the pending mode, so the earlier pending mode lands in m_saveTimerMode.
    ''' </summary>
    Public Sub goTimer(ByVal mode As String, ByVal interval As Integer)

        If Len(m_timerMode) > 0 Then
            m_saveTimerMode = m_timerMode
        End If

        m_timerMode = mode

        Timer1.Interval = interval
        Timer1.Enabled = True

    End Sub

End Class
