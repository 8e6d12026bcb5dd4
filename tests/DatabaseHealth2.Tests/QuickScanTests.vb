Imports System.IO
Imports System.Reflection

''' <summary>
''' The Quick Scan report with its right-click fix-its (J38), the Deep Scan (J39) and sending the
''' report to the vendor (J40), against the stand-in answering from tests/data/quickscan.data.
''' The report needs a registration code, which can't be had here: the user opens it from the
''' server menu and is refused, and each scenario goes on behind that check, creating
''' QuickScanReport as MainForm does past it. A fix-it's reload of the report meets the check again.
''' </summary>
Public Class QuickScanTests

    Private Shared m_log As String
    Private Shared m_logSeen As Long
    Private Shared m_pastStart As Boolean
    Private Shared m_refusals As Integer
    Private Shared ReadOnly m_dialogs As New List(Of String)
    Private Shared ReadOnly m_answered As New HashSet(Of Form)

    ''' <summary>
    ''' What the stand-in logged since the last right-click.
    ''' </summary>
    Private Shared Function LogSince() As String
        Using r As New StreamReader(New FileStream(m_log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            r.BaseStream.Seek(m_logSeen, SeekOrigin.Begin)
            Return r.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The user past the start answers each window once: the registration reminder is closed (a
    ''' refusal), message boxes get OK or Yes, an input box gets typed, and the fix-its' dialogs
    ''' are closed.
    ''' </summary>
    Private Shared Function AnswerAsAUser(ByVal typed As String, ByVal onDialog As Action(Of Form)) As Action(Of Form)
        Return Sub(f)
                   If Not m_pastStart OrElse MessageText(f) IsNot Nothing Then
                       AcceptAsAUser(f)
                       Return
                   End If
                   If m_answered.Contains(f) Then Return
                   If TypeOf f Is DeepScanDialog AndAlso CType(f, DeepScanDialog).ProcessingLabel.Text <> "Processing: Complete" Then Return
                   ' A default instance (the reminder, the query dialog) is shown again once closed.
                   m_answered.Add(f)
                   AddHandler f.FormClosed, Sub() m_answered.Remove(f)
                   m_dialogs.Add(f.GetType().Name)
                   If onDialog IsNot Nothing Then onDialog(f)
                   If TypeOf f Is ExpiringSoon Then
                       m_refusals += 1
                       f.BeginInvoke(New Action(AddressOf f.Close))
                   ElseIf TypeOf f Is VlfAdvisor Then
                       ClickButton(f, "OK_Button")
                   ElseIf TypeOf f Is genericShowQuery Then
                       ClickButton(f, "Close_Button")
                   ElseIf TypeOf f Is FixOwnerDialog OrElse TypeOf f Is FixJobsWithoutOperators OrElse TypeOf f Is DeepScanDialog Then
                       ClickButton(f, "Cancel_Button")
                   ElseIf f.GetType() Is GetType(Form) AndAlso f.Controls.OfType(Of TextBox).Any() Then
                       ' The VB input box.
                       f.Controls.OfType(Of TextBox).First().Text = typed
                       f.BeginInvoke(New Action(AddressOf CType(f.AcceptButton, Button).PerformClick))
                   End If
               End Sub
    End Function

    ''' <summary>
    ''' Ctrl and Shift held down, as Mono's X11 keyboard records them for Control.ModifierKeys.
    ''' </summary>
    Private Shared Sub HoldCtrlShift(ByVal down As Boolean)
        Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim keyboard As Object = x11.GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim keys() As Byte = CType(keyboard.GetType().GetField("key_state_table", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(keyboard), Byte())
        keys(Windows.Forms.Keys.ShiftKey) = If(down, CByte(&H80), CByte(0))
        keys(Windows.Forms.Keys.ControlKey) = keys(Windows.Forms.Keys.ShiftKey)
    End Sub

    Private Shared Function Row(ByVal main As MainForm, ByVal issue As String) As ListViewItem
        Return main.m_currentListView.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(4).Text = issue)
    End Function

    Private Shared Function FindItem(ByVal items As ToolStripItemCollection, ByVal text As String) As ToolStripItem
        For Each item As ToolStripItem In items
            If item.Text = text Then Return item
            Dim dropDown = TryCast(item, ToolStripDropDownItem)
            If dropDown IsNot Nothing AndAlso FindItem(dropDown.DropDownItems, text) IsNot Nothing Then Return FindItem(dropDown.DropDownItems, text)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A step: with Ctrl+Shift held the user right-clicks the row of an issue and clicks an item
    ''' of the menu that opens (at any depth, found among Mono's tool strips).
    ''' </summary>
    Private Shared Function RightClick(ByVal issue As String, ByVal itemText As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   m_logSeen = New FileInfo(m_log).Length
                   m_dialogs.Clear()
                   Dim lv As ListView = main.m_currentListView
                   lv.SelectedItems.Clear()
                   Row(main, issue).Selected = True
                   HoldCtrlShift(True)
                   GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                   HoldCtrlShift(False)
                   Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of WeakReference))
                   Dim menus = strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).ToList()
                   Dim item As ToolStripItem = menus.Select(Function(m) FindItem(m.Items, itemText)).First(Function(i) i IsNot Nothing)
                   menus.ForEach(Sub(m) m.Close())
                   main.BeginInvoke(New Action(AddressOf item.PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step: the fix-it clicked last is done (no mode pending) and opened this dialog or sent
    ''' a statement with this text.
    ''' </summary>
    Private Shared Function Done(ByVal dialogOrStatement As String) As Func(Of MainForm, Boolean)
        Return Function(main) Not main.Timer1.Enabled AndAlso (m_dialogs.Contains(dialogOrStatement) OrElse LogSince().Contains(dialogOrStatement))
    End Function

    ''' <summary>
    ''' MainForm's "QuickScanReport" mode past its registration check (MainForm.ReportTimer.vb): the report
    ''' for the server the menu set.
    ''' </summary>
    Private Shared Function CreateTheReport(ByVal main As MainForm) As Boolean
        main.Tree.SelectedNode = Nothing
        Dim report As New QuickScanReport(main, New Database(main.m_datasourceString, main.m_databaseName))
        Return main.GenericPageTitle.Text.StartsWith("Quick Scan Report for ") AndAlso main.m_currentListView.Items.Count > 0
    End Function

    ''' <summary>
    ''' From the licence page (where the registration reminder at start leaves the user) to the
    ''' server menu's Quick Scan Report, which is refused, and on behind the check.
    ''' </summary>
    Private Shared Function OpenBehindTheCheck() As List(Of Func(Of MainForm, Boolean))
        Return New List(Of Func(Of MainForm, Boolean)) From {
            AddressOf OnTheLicencePage,
            Function(main)
                m_pastStart = True
                Return ClickMenu(AddressOf ServerTests.ServerMenu, "Quick Scan Report")(main)
            End Function,
            Function(main) m_refusals = 1 AndAlso Not main.Timer1.Enabled,
            AddressOf CreateTheReport}
    End Function

    Private Shared Function Cells(ByVal main As MainForm) As List(Of String)
        Return main.m_currentListView.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(s) s.Text))).ToList()
    End Function

    Private Shared Sub FixIts(ByVal log As String)
        m_log = log
        Dim shown As New List(Of String), afterIgnore As New List(Of String), vlfRows As Integer = 0, errorShown As String = ""
        Dim steps = OpenBehindTheCheck()
        steps.Add(Function(main)
                      shown.AddRange(Cells(main))
                      Return True
                  End Function)
        For Each fixIt In {
            ({"1", "VLF Advisor", "VlfAdvisor"}),
            ({"5", "Fix Percent Growth For All Databases - Fast Storage", "cast(GrowthFastStorage as varchar(100))"}),
            ({"5", "Fix Percent Growth For All Databases - Medium Storage", "cast(GrowthMediumStorage as varchar(100))"}),
            ({"5", "Fix Percent Growth For All Databases - Slow Storage", "cast(GrowthSlowStorage as varchar(100))"}),
            ({"38", "Fix Small Growth For All Databases", "AND [growth] < (128 * 5)"}),
            ({"29", "Install an Agent Job to  maintain msdb And purge history", "@job_name=N'DatabaseHealth msdb Maintenance'"}),
            ({"13", "Enable Remote DAC", "EXEC sp_configure 'remote admin connections', 1; RECONFIGURE;"}),
            ({"21", "Turn Off AUTO_CLOSE for all databases running on this instance.", "SET AUTO_CLOSE OFF WITH NO_WAIT"}),
            ({"22", "Turn Off AUTO_SHRINK for all databases running on this instance.", "SET AUTO_SHRINK OFF WITH NO_WAIT"}),
            ({"23", "Set page verify to checksum for all databases on ths instance.", "SET PAGE_VERIFY CHECKSUM"}),
            ({"27", "Set Max Server Memory to total less 2gb", "Internal_Value - 2048"}),
            ({"27", "Set Max Server Memory to total less 4gb", "Internal_Value - 4096"}),
            ({"28", "Switch database [Sales] to simple recovery model.", "ALTER DATABASE [Sales] SET RECOVERY SIMPLE WITH NO_WAIT;"}),
            ({"31", "Set cost threshold for parallelism to 50", "N'cost threshold for parallelism', N'50'"}),
            ({"32", "Set Max Degree of Parallelism to match number of cores (max of 8)", "N'max degree of parallelism', @numCores"}),
            ({"35", "Turn on Optimize for Ad Hoc Workloads", "N'optimize for ad hoc workloads', N'1'"}),
            ({"40", "Remove orphan user.", "[Archive].sys.sp_executesql N'DROP USER [oldapp];';"}),
            ({"51", "Add backup checksum setting via sp_configure.", "EXEC sp_configure 'backup checksum default', 1;"}),
            ({"52", "Turn off priority boost", "N'priority boost', 0;"}),
            ({"60", "Set compressed backups as the default for this instance.", "N'backup compression default', N'1'"}),
            ({"65", "Set number of error logs to retain to 10", "N'NumErrorLogs', REG_DWORD, 10"}),
            ({"65", "Set number of error logs to retain to 20", "N'NumErrorLogs', REG_DWORD, 20"}),
            ({"65", "Set number of error logs to retain to 30", "N'NumErrorLogs', REG_DWORD, 30"}),
            ({"66", "Set database owner...", "FixOwnerDialog"}),
            ({"73", "Fix all logins with non-existent default databases. Set to master.", "@defdb='master';"}),
            ({"73", "Fix all logins with non-existent default databases. Set to TempDB.", "@defdb='tempdb';"}),
            ({"73", "Set default database to TempDB for login [webapp]", "Exec sp_defaultdb @loginame = 'webapp', @defdb = 'tempdb';"}),
            ({"73", "Set default database to master for login [webapp]", "Exec sp_defaultdb @loginame = 'webapp', @defdb = 'master';"}),
            ({"75", "Set Notify On Failure", "FixJobsWithoutOperators"}),
            ({"80", "Add Operator", "genericShowQuery"}),
            ({"85", "Bump Compat Level for database [Archive] to 140", "ALTER DATABASE [Archive] SET COMPATIBILITY_LEVEL = 140;"}),
            ({"85", "Bump Compat Level for database [Archive] to 150", "ALTER DATABASE [Archive] SET COMPATIBILITY_LEVEL = 150;"}),
            ({"97", "Install an Agent Job to rotate error log weekly", "@job_name=N'sp_cycle_errorlog'"}),
            ({"97", "Add New User", "INSERT INTO DBHealthHistory.dbo.AssignedUsers (username) VALUES ('Pat');"}),
            ({"97", "Pat", "EXEC DBHealthHistory.dbo.assignIssueTo @issueID = 97, @username = 'Pat';"}),
            ({"97", "Snooze for 15 days", "VALUES ('DailyCheckup', 'SnoozeIgnore', 97, '15');"}),
            ({"97", "Ignore this check on this instance", "ExpiringSoon"}),
            ({"13", "Ignore this check on all instances", "ExpiringSoon"}),
            ({"21", "Show ignored items", "ExpiringSoon"}),
            ({"28", "Add Ola Scripts.", "MaintenanceSolution stand-in"})}
            steps.Add(RightClick(fixIt(0), fixIt(1)))
            steps.Add(Done(fixIt(2)))
        Next
        steps.Add(AddressOf CreateTheReport)
        steps.Add(Function(main)
                      afterIgnore.AddRange(Cells(main))
                      Return True
                  End Function)
        ' The jumps to other reports, each followed by the quick scan again.
        For Each jump In {({"2", "Jump To Error Log Report", "sys.xp_readerrorlog 0"}),
                          ({"25", "Jump To DBCC CheckDB Report", "#DatabaseHealthDBCCTotalResults"}),
                          ({"40", "Orpan Users Report", "#DatabaseHealthOrphanUsers"})}
            steps.Add(RightClick(jump(0), jump(1)))
            steps.Add(Done(jump(2)))
            steps.Add(AddressOf CreateTheReport)
        Next
        ' Mono has no program to open a web address with: Process.Start throws, and the report's
        ' own handler shows its error.
        steps.Add(Function(main)
                      Dim lv As ListView = main.m_currentListView
                      Row(main, "1").Selected = True
                      main.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})))
                      Return True
                  End Function)
        steps.Add(Function(main)
                      Dim message = main.Controls.Find("noneFoundMessage1", False)
                      If message.Length = 0 Then Return False
                      errorShown = message(0).Text
                      Return True
                  End Function)
        RunProgram(AnswerAsAUser("Pat", Sub(f)
                                            If TypeOf f Is VlfAdvisor Then vlfRows = CType(f, VlfAdvisor).VlfListView.Items.Count
                                        End Sub), steps.ToArray())
        Assert.Equal(26, shown.Count)
        Assert.Contains("Performance|High VLF count of 420 for database [Sales]|https://monitor-help.example/HighVLF|1||", shown)
        Assert.Equal(2, vlfRows)
        Assert.Equal(24, afterIgnore.Count)
        Assert.DoesNotContain(afterIgnore, Function(r) r.Contains("|97|") OrElse r.Contains("|13|"))
        Assert.Equal("An error occurred when running this report.", errorShown)
    End Sub

    <Fact>
    Public Sub J38_QuickScanListsTheFindingsAndEachFixItRunsOrOpensItsDialog()
        Using sql As New StandIn("quickscan.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("QuickScanTests.FixIts", sql.LogPath)
            Dim settings As New MyXmlSettingsFile()
            settings.Reload()
            Assert.Equal("Ignore", settings.GetSectionValue("QuickScan.IgnoreForDatabase." & sql.Server, "Item97", ""))
            Assert.Equal("Ignore", settings.GetSectionValue("QuickScan.Ignore", "Item13", ""))
            Assert.Equal("True", Setting("ShowIgnoredItems"))
            Assert.Contains("'SnoozeIgnore', 97, '15'", sql.Log())
        End Using
    End Sub

    Private Shared Sub DeepScan(ByVal log As String)
        m_log = log
        Dim before As Integer = 0, rows As New List(Of String)
        Dim steps = OpenBehindTheCheck()
        steps.Add(Function(main)
                      before = main.m_currentListView.Items.Count
                      Return True
                  End Function)
        steps.Add(RightClick("1", "Run Deep Scan"))
        steps.Add(Done("DeepScanDialog"))
        steps.Add(Function(main)
                      rows.AddRange(Cells(main).Skip(before))
                      Return True
                  End Function)
        RunProgram(AnswerAsAUser("", Nothing), steps.ToArray())
        Assert.Equal({"Deep Scan|Heap (table without a clustered index) [dbo].[ImportLog] in database [Sales]|https://monitor-help.example/DeepScan_Heaps|301|120000 rows",
                      "Deep Scan|Untrusted foreign key [FK_Orders_Customers] on [dbo].[Orders] in database [Sales]|https://monitor-help.example/DeepScan_UntrustedForeignKeys|302|The optimizer cannot rely on it until it is checked again WITH CHECK."}, rows)
    End Sub

    <Fact>
    Public Sub J39_DeepScanRunsEachQueryAndAppendsItsFindings()
        Using sql As New StandIn("quickscan.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("QuickScanTests.DeepScan", sql.LogPath)
            Assert.Contains("#DeepScanUntrustedKeys", sql.Log())
        End Using
    End Sub

    Private Shared Sub SendToTheVendor(ByVal log As String)
        m_log = log
        Dim report As String = "", failure As Exception = Nothing
        Dim steps = OpenBehindTheCheck()
        steps.Add(RightClick("1", "Send Report to Lorveza"))
        steps.Add(Done("QuickScanSendToLorveza"))
        ' The password prompt is answered with the password the code asks for; the user picks whom
        ' to send to and clicks Send To. The click's exception would go to the message loop's
        ' handler (a posted click's is dropped under Mono), so the test takes it there.
        RunProgram(AnswerAsAUser("your_password_here",
                                 Sub(f)
                                     Dim send = TryCast(f, QuickScanSendToLorveza)
                                     If send Is Nothing Then Return
                                     report = send.messageToSend
                                     send.EmailToComboBox.SelectedIndex = 0
                                     f.BeginInvoke(New Action(Sub()
                                                                  Try
                                                                      send.SendButton.PerformClick()
                                                                  Catch ex As Exception
                                                                      failure = ex
                                                                  End Try
                                                                  ClickButton(f, "Cancel_Button")
                                                              End Sub))
                                 End Sub), steps.ToArray())
        Assert.StartsWith("<h1>Findings for 127.0.0.1,", report)
        Assert.Contains("<tr><td align=right>Server Name</td><td>SQL01</td></tr>", report)
        ' Each finding under its check's name, and the checks that found nothing.
        Assert.Contains("<h2>Orphan users.</h2>", report)
        Assert.Contains("<li>Large msdb</li>", report)
        ' Each finding's recommendation, the last one's too: the Security findings come last.
        For Each recommendation In {"Map each user to a login or drop it.", "Make a disabled login with no rights the owner.", "Set the default database to master or tempdb."}
            Assert.Contains("<p>Recommendation: " & recommendation & "</p>", report)
        Next
        ' The vendor's web host can't be reached: the request fails and leaves the click handler.
        Assert.IsType(Of Net.WebException)(failure)
    End Sub

    <Fact>
    Public Sub J40_SendingTheQuickScanToTheVendorFailsAsTheCodeAllows()
        Using sql As New StandIn("quickscan.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("QuickScanTests.SendToTheVendor", sql.LogPath)
            Assert.Contains("'Server Name' as Heading", sql.Log())
        End Using
    End Sub

End Class
