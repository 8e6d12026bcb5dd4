Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' The application menus, licence screens, settings and self tests (J02 to J20).
''' </summary>
Public Class ApplicationMenuTests

    ''' <summary>
    ''' Passed to ClickMenu as the place where the named item is sought.
    ''' </summary>
    Private Shared Function MainMenu(ByVal main As MainForm) As ToolStrip
        Return main.MenuStrip1
    End Function

    Private Shared Function ServerMenu(ByVal main As MainForm) As ToolStrip
        ' The context menu of the first node under the "ServerHealth" tree node.
        Return main.Tree.Nodes("ServerHealth").Nodes(0).ContextMenuStrip
    End Function

    ''' <summary>
    ''' A step that does something once and is done.
    ''' </summary>
    Private Shared Function Act(ByVal action As Action(Of MainForm)) As Func(Of MainForm, Boolean)
        ' Lets a plain action stand among the steps, which report True when done.
        Return Function(main)
                   action(main)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A key pressed in the main window once its page has loaded; with KeyPreview the form's
    ''' KeyDown (Form1_KeyDown) gets it first.
    ''' </summary>
    Private Shared Function Press(ByVal key As Keys) As Func(Of MainForm, Boolean)
        Return Function(main)
                   ' Returning False here tells the caller the step is not done yet, so the key
                   ' waits while Timer1 is still loading the page.
                   If main.Timer1.Enabled Then Return False
                   ' OnKeyDown is protected, so it is reached through reflection.
                   GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {New KeyEventArgs(key)})
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A click as the control's own Click does it, run at once so that what the handler throws
    ''' can be seen: the method that called Process.Start, or what else it threw.
    ''' </summary>
    Private Shared Function ClickThrows(ByVal click As Action) As String
        Try
            click()
            Return "nothing"
        Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
            Return Opener(ex.InnerException)
        Catch ex As Exception
            Return Opener(ex)
        End Try
    End Function

    Private Shared Function Opener(ByVal ex As Exception) As String
        ' Captures the DatabaseHealth2 method in the frame just after Process.Start(String), e.g.
        ' "HelpLinks.OpenPageHelpLink". The result is then "Win32Exception from
        ' HelpLinks.OpenPageHelpLink".
        Dim caller As Match = Regex.Match(ex.StackTrace, "Process\.Start \(System\.String fileName\).*\n\s*at DatabaseHealth2\.([\w.]+)")
        Return ex.GetType().Name & If(caller.Success, " from " & caller.Groups(1).Value, "")
    End Function

    Private Shared Sub StartOnce()
        ' Accepts every dialog at start and stops once the tree shows. J02 uses it to leave a
        ' first accepted run behind.
        RunProgram(AddressOf AcceptAsAUser, AddressOf TreeShown)
    End Sub

    Private Shared Sub AgreementFromTheHelpMenu()
        ' Starts True, so the assertion below fails if the agreement is never seen unticked.
        Dim okBeforeTicking As Boolean = True
        ' Dialogs other than the agreement are accepted as a user would. The agreement opened from
        ' the menu, still unticked, is checked for a disabled OK, then accepted with reports
        ' turned off.
        RunProgram(Sub(f)
                       Dim agreement = TryCast(f, LicenseAgreement)
                       If agreement Is Nothing Then
                           AcceptAsAUser(f)
                       ElseIf Not agreement.LicenseCheckBox.Checked Then
                           okBeforeTicking = agreement.OK_Button.Enabled
                           agreement.SendReportsCheckBox.Checked = False
                           agreement.LicenseCheckBox.Checked = True
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   AddressOf TreeShown, ClickMenu(AddressOf MainMenu, "License Agreement"), Function(main) True)
        Assert.False(okBeforeTicking)
    End Sub

    <Fact>
    Public Sub J02_TheAgreementFromTheHelpMenuTakesOKOnlyWhenTicked()
        ' The first process accepts at start, which leaves SendReports True. The second turns it
        ' off through the Help menu's agreement.
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.StartOnce")
        Assert.Equal("True", Setting("SendReports"))

        StartInNewProcess("ApplicationMenuTests.AgreementFromTheHelpMenu")
        Assert.Equal("True", Setting("LicenseAgreementAccepted"))
        Assert.Equal("False", Setting("SendReports"))
    End Sub

    Private Shared Sub StartWithTheChecks()
        Dim expired As String = "", reminder As String = "", title As String = "", page As String = ""
        RunProgram(Sub(f)
                       If TypeOf f Is ExpireMessage Then expired = CType(f, ExpireMessage).ExpireRichTextBox.Text
                       If TypeOf f Is ExpiringSoon Then reminder = f.Text
                       AcceptAsAUser(f)
                   End Sub,
                   Function(main)
                       title = main.Text
                       ' The null-conditional calls yield the current panel's name and its
                       ' "webBrowser" child's type, or blanks where either is missing.
                       page = main.m_currentPanel?.Name & " " & main.m_currentPanel?.Controls("webBrowser")?.GetType().Name
                       Return TreeShown(main)
                   End Function)
        Assert.StartsWith("You are using an expired version", expired)
        Assert.Equal("Registration required", reminder)
        Assert.EndsWith("Trial license for 1 instances valid until unknown.", title)
        ' The licence page the user opened after the reminder (J08); its HTML stays unseen, as the
        ' WebBrowser has no engine here.
        Assert.Equal("LicenseDetails WebBrowser", page)
    End Sub

    <Fact>
    Public Sub J03_J08_J09_TheStartChecksFallBackToTheCachedTrialAndAskForRegistration()
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.StartWithTheChecks")
        ' The update and licence request failed; the fallback cached the trial licence it fell to.
        Dim settings As New MyXmlSettingsFile()
        settings.Reload()
        ' Reload reads the file that the child process saved.
        Assert.Equal({"1", "Trial"}, {settings.GetCacheLicenseLimit(), settings.GetCacheLicenseLevel()})
    End Sub

    Private Shared Sub LinksOpenNoBrowserHere()
        Dim thrown As New Dictionary(Of String, String)
        RunProgram(AddressOf AcceptAsAUser, AddressOf TreeShown,
                   Act(Sub(main)
                           ' Walks the three menus breadth first: items with sub-items are
                           ' expanded, and leaves are clicked.
                           Dim menus As New Queue(Of ToolStripItem)({main.SendFeedbackToolStripMenuItem, main.SocialToolStripMenuItem, main.HelpToolStripMenuItem})
                           While menus.Count > 0
                               Dim item = CType(menus.Dequeue(), ToolStripMenuItem)
                               If item.DropDownItems.Count > 0 Then
                                   item.DropDownItems.Cast(Of ToolStripItem).ToList().ForEach(AddressOf menus.Enqueue)
                               ElseIf Not {"&About", "&License Agreement", "&Test"}.Contains(item.Text) Then
                                   ' Keys drop the "&" mnemonic markers from the item text.
                                   thrown(item.Text.Replace("&", "")) = ClickThrows(AddressOf item.PerformClick)
                               End If
                           End While
                           ' The "?" beside the page title (J15), here on the licence page.
                           thrown("?") = ClickThrows(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main.PictureBox1, {EventArgs.Empty}))
                       End Sub))
        ' The count includes the "?" entry, so 12 menu leaves were clicked.
        Assert.Equal(13, thrown.Count)
        ' Each opens its page with Process.Start, which finds no browser here.
        Assert.All(thrown.Where(Function(t) t.Key <> "Update To Latest Version" AndAlso t.Key <> "?"),
                   Sub(t) Assert.Matches("^Win32Exception from MainForm\.\w+_Click$", t.Value))
        ' The installer download failed and its fallback opened the download page (J04).
        Assert.Equal("Win32Exception from Downloads.DownloadAndInstallLatestVersionOfDatabaseHealth", thrown("Update To Latest Version"))
        Assert.Equal("Win32Exception from HelpLinks.OpenPageHelpLink", thrown("?"))
    End Sub

    <Fact>
    Public Sub J04_J12_J15_TheLinksAndTheUpdateFallBackToOpeningTheirPages()
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.LinksOpenNoBrowserHere")
    End Sub

    ''' <summary>
    ''' The handler moves through stages held in the captured variables. The reminder is handled
    ''' only after the menu step sets asked, so the one at start is just accepted. Then Request is
    ''' pressed empty, the error is read and the fields filled, Request is pressed again, and the
    ''' code box is read and the dialog closed.
    ''' </summary>
    Private Shared Sub AskForARegistrationCode()
        Dim asked As Boolean = False, missing As String = "", afterRequest As String = ""
        RunProgram(Sub(f)
                       Dim reminder = TryCast(f, ExpiringSoon)
                       ' All other forms, and the reminder before asking or once done, are
                       ' accepted like any other dialog.
                       If reminder Is Nothing OrElse Not asked OrElse afterRequest <> "" Then
                           AcceptAsAUser(f)
                       ElseIf missing = "" Then
                           ' Request with nothing filled in.
                           missing = "?"
                           ClickButton(f, "RequestCodeButton")
                       ElseIf missing = "?" Then
                           missing = reminder.StatusLabel.Text
                           reminder.FirstNameTextBox.Text = "Ada"
                           reminder.LastNameTextBox.Text = "Byron"
                           reminder.EmailTextBox.Text = "ada@example.com"
                           reminder.CheckBox1.Checked = True
                           ClickButton(f, "RequestCodeButton")
                           afterRequest = "?"
                       End If
                       ' The code box is read only once the status label is empty after the second
                       ' request.
                       If reminder IsNot Nothing AndAlso afterRequest = "?" AndAlso reminder.StatusLabel.Text = "" Then
                           afterRequest = reminder.NewLicenseCodeTextBox.Text
                           CloseTheRegistrationReminder(f)
                       End If
                   End Sub,
                   AddressOf TreeShown, Function(main) Assign(asked, True), ClickMenu(AddressOf MainMenu, "Enter License Key"),
                   AddressOf TreeShown)
        ' The text shown when Request is pressed with nothing filled in.
        Assert.Equal("Please enter your first name, last name, email address, and check the allow email checkbox.", missing)
        ' The registration host can't be reached: the request fails and nothing changes.
        Assert.Equal("Enter the information above to request a new code. Your code will be saved and displayed here.", afterRequest)
    End Sub

    ''' <summary>
    ''' In a one-line Function lambda "asked = True" would be a comparison. This performs the
    ''' assignment and reports the step done.
    ''' </summary>
    Private Shared Function Assign(Of T)(ByRef target As T, ByVal value As T) As Boolean
        target = value
        Return True
    End Function

    <Fact>
    Public Sub J05_ARegistrationCodeRequestFailsHereAndSavesNothing()
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.AskForARegistrationCode")
        Dim settings As New MyXmlSettingsFile()
        settings.Reload()
        ' Joining both values checks in one assert that neither was saved.
        Assert.Equal("", settings.GetSectionValue("Registration", "RegistrationCode") & settings.GetSectionValue("Registration", "Email"))
        ' Closing the dialog checked the licence again.
        Assert.Equal("2", Setting("UseCount"))
    End Sub

    Private Shared Sub ChangeTheSettings()
        ' firstTab = -1 marks the dialog as not yet seen. codeAccepted starts True so the
        ' assertion fails if the check never ran.
        Dim firstTab As Integer = -1, codeAccepted As Boolean = True
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim dialog = TryCast(f, SettingsDialog)
                       If dialog Is Nothing Then Return
                       ' The first time the dialog appears it records the opening tab, types a
                       ' value into each tab and submits the code.
                       If firstTab = -1 Then
                           firstTab = dialog.TabControl1.SelectedIndex
                           dialog.tbServerRefresh.Text = "7"
                           dialog.tbDatabaseRefresh.Text = "8"
                           dialog.tbConnectionsRefresh.Text = "90"
                           dialog.MinPageCountTextBox.Text = "500"
                           dialog.MinRowsClusteredIndexes.Text = "2000"
                           dialog.tbCheckDBShowRed.Text = "90"
                           dialog.tbBackupShowRed.Text = "3"
                           dialog.AveragePointsPerHourTextBox.Text = "30"
                           ' A code with a wrong checksum.
                           dialog.RegistrationTextBox.Text = "3_12345678900"
                           ClickButton(f, "SaveRegistrationCodeButton")
                       ElseIf dialog.RegistrationTextBox.Text = "3_12345678900" Then
                           ' Either indicator alone would mean acceptance. The assert needs the
                           ' valid mark hidden and the please-register label shown.
                           codeAccepted = dialog.RegistrationCodeValid.Visible OrElse Not dialog.PleaseRegisterLabel.Visible
                           ' OK saves the typed values for ReadTheSettings, which runs in the next
                           ' process.
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub,
                   AddressOf TreeShown, ClickMenu(AddressOf MainMenu, "Application Settings"), Function(main) True)
        ' Without a valid code the dialog opens on Product Registration.
        Assert.Equal(5, firstTab)
        Assert.False(codeAccepted)
    End Sub

    Private Shared Sub ReadTheSettings()
        Dim shown As String = "", title As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim dialog = TryCast(f, SettingsDialog)
                       ' Only the first showing is read, and Cancel leaves the file as it was.
                       If dialog Is Nothing OrElse shown <> "" Then Return
                       shown = String.Join(" ", dialog.tbServerRefresh.Text, dialog.tbDatabaseRefresh.Text, dialog.tbConnectionsRefresh.Text,
                                           dialog.MinPageCountTextBox.Text, dialog.MinRowsClusteredIndexes.Text, dialog.tbCheckDBShowGreen.Text,
                                           dialog.tbCheckDBShowRed.Text, dialog.tbBackupShowRed.Text, dialog.AveragePointsPerHourTextBox.Text,
                                           dialog.AverageHourlyCostTextBox.Text, dialog.RegistrationTextBox.Text)
                       ClickButton(f, "Cancel_Button")
                   End Sub,
                   Function(main) TreeShown(main) AndAlso Assign(title, main.Text), ClickMenu(AddressOf MainMenu, "Application Settings"), Function(main) True)
        ' All but "2" and "50" are the values ChangeTheSettings typed; those two were not typed.
        Assert.Equal("7 8 90 500 2000 2 90 3 30 50 3_12345678900", shown)
        ' The licence cached under no code can't be read under the refused one: it counts as none.
        Assert.EndsWith("Trial license for 1 instances valid until unknown.", title)
    End Sub

    <Fact>
    Public Sub J06_J19_TheSettingsDialogSavesEachTabAndRefusesAWrongCode()
        ForgetSettings()
        ' A setting saved empty: the file holds it with no text.
        Dim settings As New MyXmlSettingsFile()
        settings.Reload()
        ' A key present in the file with empty text, which the following runs load.
        settings.SetValue("MinPagesOnIndexFrag", "")
        settings.Save()
        StartInNewProcess("ApplicationMenuTests.ChangeTheSettings")
        ' Must follow ChangeTheSettings, whose saved file it reads.
        StartInNewProcess("ApplicationMenuTests.ReadTheSettings")
        ' The trial still connects its one server.
        Using sql As New StandIn("server.data")
            ' The server's address is passed as the child process's argument.
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
        End Using
    End Sub

    Private Shared Sub UpgradeAndPremium()
        ' phase counts the upgrade dialogs seen. Only the first is priced, and each is cancelled.
        Dim phase As Integer = 0, prices As New List(Of String), trial As String = ""
        Dim seen = RunProgram(Sub(f)
                                  AcceptAsAUser(f)
                                  Dim upgrade = TryCast(f, UpgradeLicense)
                                  If upgrade Is Nothing Then Return
                                  If phase = 0 Then
                                      trial = upgrade.CurrentLicenseLabel.Text & " " & upgrade.PriceGroupBox.Visible
                                      upgrade.StandardLicenseRadioButton.Checked = True
                                      ' Prices after each pick: standard for the default count,
                                      ' then 10 instances, then enterprise. 10 instances at $7.99
                                      ' is $79.90; $199.90 is $19.99 each.
                                      prices.Add(upgrade.TotalCostLabel.Text)
                                      upgrade.InstanceCountComboBox.SelectedItem = "10"
                                      prices.Add(upgrade.TotalCostLabel.Text)
                                      upgrade.EnterpriseLicenseRadioButton.Checked = True
                                      prices.Add(upgrade.TotalCostLabel.Text)
                                  End If
                                  phase += 1
                                  ClickButton(f, "Cancel_Button")
                              End Sub,
                              AddressOf TreeShown, ClickMenu(AddressOf MainMenu, "Upgrade License"),
                              Function(main)
                                  ' The premium check that the program leaves off (m_disablePaidLicensing = 1).
                                  main.m_disablePaidLicensing = 0
                                  ' The step that ClickMenu returns is run at once, so its result
                                  ' decides whether this step is done.
                                  Return ClickMenu(AddressOf MainMenu, "Blocking Query Monitor")(main)
                              End Function,
                              Function(main) phase = 2)
        Assert.Equal("Current license: Trial license for 1 instances valid until . False", trial)
        Assert.Equal({"$7.99 total", "$79.90 total", "$199.90 total"}, prices)
        ' OK on the premium message opens the upgrade dialog again, and no monitor opens.
        Assert.Contains("premium feature", Messages.Single())
        ' seen lists the forms shown during the run.
        Assert.DoesNotContain("BlockingMonitor", seen)
    End Sub

    <Fact>
    Public Sub J07_TheUpgradeDialogPricesLicencesAndPremiumFeaturesLeadToIt()
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.UpgradeAndPremium")
    End Sub

    ''' <summary>
    ''' The thanks dialog (a mode nothing in the program queues) and the splash screen (queued at
    ''' start but cancelled by the tree selection), queued here as the program queues them.
    ''' </summary>
    Private Shared Sub PopUps(ByVal discount As String)
        ' discount arrives as the text "True" or "False", the child process's argument, so CBool
        ' is needed.
        Dim thanks As String = "", offer As String = "", splashClosed As Boolean = False
        Dim seen = RunProgram(Sub(f)
                                  AcceptAsAUser(f)
                                  If TypeOf f Is ThanksForUsingDialog Then
                                      thanks = CType(f, ThanksForUsingDialog).Label1.Text
                                      ClickButton(f, "OK_Button")
                                  ElseIf TypeOf f Is SplashScreen2 Then
                                      splashClosed = True
                                      f.Close()
                                  ElseIf TypeOf f Is ClassDiscountPopupDialog Then
                                      offer = CType(f, ClassDiscountPopupDialog).Label1.Text
                                      ClickButton(f, "Cancel_Button")
                                  End If
                              End Sub,
                              AddressOf TreeShown, Act(Sub(main) main.goTimer("ThanksForUsing", 10)),
                              AddressOf TreeShown, Act(Sub(main) main.goTimer("ShowSplashScreen", 10)),
                              Function(main) If(CBool(discount), offer <> "", splashClosed))
        ' UseCount is read after the run, so the thanks text must quote this run's count.
        Assert.Matches("run .* " & Setting("UseCount") & " times\.$", thanks)
        Assert.Equal(CBool(discount), seen.Contains("ClassDiscountPopupDialog"))
        Assert.Equal(CBool(discount), offer.Contains("training course at a discount"))
    End Sub

    <Fact>
    Public Sub J10_ThanksForUsingAndTheDiscountForATrialUsedMoreThanFiveTimes()
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.PopUps", "False")
        Dim settings As New MyXmlSettingsFile()
        settings.Reload()
        ' Raised between the runs, so only the second run is expected to show the discount offer.
        settings.SetValue("UseCount", "5")
        settings.Save()
        StartInNewProcess("ApplicationMenuTests.PopUps", "True")
    End Sub

    Private Shared Sub About()
        Dim shown As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim box = TryCast(f, AboutBox1)
                       If box Is Nothing Then Return
                       shown = box.LabelVersion.Text & "|" & String.Join("|", box.TextBoxDescription.Lines)
                       ClickButton(f, "OKButton")
                   End Sub,
                   AddressOf TreeShown, ClickMenu(AddressOf MainMenu, "About"), Function(main) True)
        ' My.Application.Info reads the program that runs (here this test host).
        Assert.Equal("Version " & Assembly.GetEntryAssembly().GetName().Version.Revision & "|SQL Server health monitoring and performance reports.|Click here for more information.", shown)
    End Sub

    <Fact>
    Public Sub J11_TheAboutBoxShowsTheVersionAndDescription()
        ForgetSettings()
        StartInNewProcess("ApplicationMenuTests.About")
    End Sub

    Private Shared Sub DarkMode(ByVal click As String)
        Dim colours As String = ""
        ' Starts the program and waits for the tree.
        RunProgram(AddressOf AcceptAsAUser, AddressOf TreeShown,
                   Function(main) Not CBool(click) OrElse ClickMenu(AddressOf MainMenu, "Dark Mode")(main),
                   Function(main)
                       ' Colours are compared as ARGB hex, e.g. FF1A1A1A.
                       colours = main.DarkModeToolStripMenuItem.Checked & " " & main.BackColor.ToArgb().ToString("X") & " " & main.Tree.BackColor.ToArgb().ToString("X")
                       Return TreeShown(main)
                   End Function)
        Assert.Equal("True FF1A1A1A FF404040", colours)
    End Sub

    <Fact>
    Public Sub J13_DarkModeIsSavedAndColoursTheWindow()
        ForgetSettings()
        ' The first run turns dark mode on from the menu. The second clicks nothing, so the same
        ' colours can only come from the saved setting.
        StartInNewProcess("ApplicationMenuTests.DarkMode", "True")
        Assert.Equal("True", Setting("DarkMode"))
        StartInNewProcess("ApplicationMenuTests.DarkMode", "False")
    End Sub

    Private Shared Sub ReportKeysAndLists()
        Dim copied As New List(Of String), fontSizes As New List(Of Single), debugButton As Boolean
        RunProgram(AddressOf AcceptAsAUser, AddressOf TreeShown,
                   ClickMenu(AddressOf ServerMenu, "Linked Servers"),
                   Function(main)
                       Dim list As EnhancedListView = main.m_currentListView
                       ' Waits for the linked-servers list to load with at least two rows.
                       If main.Timer1.Enabled OrElse list Is Nothing OrElse list.Items.Count < 2 Then Return False
                       ' The list's right-click menu and its keys (J16).
                       Dim menu As ContextMenuStrip = list.getPopupContextMenuStrip()
                       list.Items(1).Selected = True
                       ' Item 0 copies the selected second row, as copied(0) shows. Items 2 then 1
                       ' give every row under a header, as copied(1) shows.
                       menu.Items(0).PerformClick()
                       copied.Add(Clipboard.GetText())
                       menu.Items(2).PerformClick()
                       menu.Items(1).PerformClick()
                       copied.Add(Clipboard.GetText())
                       Dim key = GetType(EnhancedListView).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                       fontSizes.Add(list.Font.Size)
                       ' Two Add presses then one Subtract: sizes go f, f + 2, f + 1.
                       key.Invoke(list, {New KeyEventArgs(Keys.Add)})
                       key.Invoke(list, {New KeyEventArgs(Keys.Add)})
                       fontSizes.Add(list.Font.Size)
                       key.Invoke(list, {New KeyEventArgs(Keys.Subtract)})
                       fontSizes.Add(list.Font.Size)
                       ' Done only when the saved ListFontSize matches the list's font, i.e. the
                       ' last resize was stored.
                       Return Setting("ListFontSize") = list.Font.Size.ToString()
                   End Function,
                   Press(Keys.Control Or Keys.Left), Press(Keys.Control Or Keys.Right), Press(Keys.Back), Press(Keys.F5),
                   Press(Keys.Control Or Keys.PageDown), Press(Keys.Control Or Keys.D),
                   Function(main) Assign(debugButton, main.DebugButton.Visible))
        ' A single line: row number 2 and its tab-separated columns, ending in one line break.
        Assert.Matches("^2\tLEGACY\tOracle\tOraOLEDB\tlegacy01\t[^\t]+\r?\n$", copied(0))
        ' The first column of each line: the header "Row", then rows 1 and 2.
        Assert.Equal({"Row", "1", "2"}, copied(1).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(vbTab)(0)))
        Assert.StartsWith("Row" & vbTab & "Link To" & vbTab & "Product", copied(1))
        Assert.Equal({fontSizes(0), fontSizes(0) + 2, fontSizes(0) + 1}, fontSizes)
        Assert.True(debugButton)
    End Sub

    <Fact>
    Public Sub J14_J16_KeysStepThroughReportsAndListsCopyAndResize()
        Using sql As New StandIn("application.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ApplicationMenuTests.ReportKeysAndLists")
            ' Linked servers, then Ctrl+Left to the report before it (Large Tables), Ctrl+Right
            ' back, Backspace to Large Tables again, F5 and Ctrl+Page Down (the only instance) reload it.
            Dim reports = Regex.Matches(sql.Log(), "(?m)^\s*(WHERE is_linked = 1|DROP TABLE #tempDatabases;)").Cast(Of Match).Select(Function(m) If(m.Value.Contains("is_linked"), "Linked", "Large"))
            Assert.Equal({"Linked", "Large", "Linked", "Large", "Large", "Large"}, reports)
        End Using
    End Sub

    Private Shared Sub WatchBlocking()
        Dim rows As New List(Of String), status As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim monitor = TryCast(f, BlockingMonitor)
                       ' Waits until the monitor has rows, records them as "|"-joined subitems
                       ' with the status, then closes it.
                       If monitor Is Nothing OrElse monitor.BlockingListView.Items.Count = 0 Then Return
                       rows = monitor.BlockingListView.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToList()
                       status = monitor.StatusLabel.Text
                       f.Close()
                   End Sub,
                   AddressOf TreeShown, ClickMenu(AddressOf MainMenu, "Blocking Query Monitor"), Function(main) rows.Count > 0)
        ' Columns: chain path, session, blocker (0 for a head), database, then query text indented
        ' ".   " per level.
        Assert.Equal({"53|53|0|Sales|UPDATE dbo.Orders SET Status = 2",
                      "53->60|60|53|Sales|.   SELECT * FROM dbo.Orders",
                      "53->60->71|71|60|Sales|.   .   DELETE FROM dbo.Orders WHERE Id = 7",
                      "54|54|0|Archive|BEGIN TRAN",
                      "54->80|80|54|Archive|.   SELECT COUNT(*) FROM dbo.History"}, rows)
        ' Two chains, headed by 53 and 54. Three blocked sessions: 60, 71 and 80.
        Assert.StartsWith("2 blocking chain(s), 3 blocked session(s) on 127.0.0.1,", status)
    End Sub

    <Fact>
    Public Sub J18_TheBlockingQueryMonitorListsTheBlockingChains()
        Using sql As New StandIn("application.data")
            ForgetSettings()
            ' Connecting first saves the server that the monitor then watches.
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("ApplicationMenuTests.WatchBlocking")
        End Using
    End Sub

    ''' <summary>
    ''' Help > Test, which the designer hides; Mono's PerformClick still clicks a hidden item.
    ''' </summary>
    Private Shared Sub SelfTests()
        Dim results As String = ""
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       ' The text is taken on each call, so the last value seen is kept.
                       If TypeOf f Is DisplayTestsDialog Then results = CType(f, DisplayTestsDialog).TextBox1.Text
                   End Sub,
                   AddressOf TreeShown, ClickMenu(AddressOf MainMenu, "Test"), Function(main) True)
        ' The last test class ran, and the dialog closed by itself, as it does only when none failed.
        Assert.StartsWith("testing StackedBarChart UserControl", results)
    End Sub

    <Fact>
    Public Sub J20_TheBuiltInSelfTestsRunToTheEnd()
        ForgetSettings()
        ' Runs in its own process like the other tests, after the settings are cleared.
        StartInNewProcess("ApplicationMenuTests.SelfTests")
    End Sub

End Class
