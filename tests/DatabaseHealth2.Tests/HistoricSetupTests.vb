Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' Historic monitoring against two stand-ins: the monitored instance (tests/data/instance.data) and
''' the server that holds DBHealthHistory (tests/data/historic.data), J57-J59 and J64.
''' </summary>
Public Class HistoricSetupTests

    ''' <summary>
    ''' Every version the upgrader writes, in order, from a new database to the newest.
    ''' </summary>
    Private Shared ReadOnly AllVersions() As String = (
        "1.99.3.200 1.99.3.201 1.99.3.202 1.99.3.203 1.99.3.204 1.99.3.205 1.99.3.264 1.99.5.265 1.99.5.266 " &
        "1.99.5.307 1.99.5.325 1.99.6.377 1.99.6.380 1.99.6.381 1.99.6.382 1.99.6.384 1.99.6.385 1.99.7.503 " &
        "1.99.7.504 1.99.10.723 1.99.10.724 1.99.10.725 1.99.10.780 2.2.0.810 2.2.0.811 2.2.0.812 2.2.0.814 " &
        "2.2.0.816 2.2.0.860 2.2.0.861 2.4.0.871 2.4.5.885 2.4.5.886 2.4.5.887 2.5.1.897 970 973 975 976 978 " &
        "982 989 990 991 992 993 994 995 996 997 998 999 1000 1006 1007 1008 1009 1010 1011 1012 1013 1014 " &
        "1015 1016 1017 1018 1019 1020 1021 1022 1023 1024 1025 1026 1027 1028 1029 1030 1031 1032 1033 1034 " &
        "1035 1036 1037 1038 1039 1040 1041 1042 1043 1044 1045 1046 1047 1048 1049 1050 1051 1052 1053 1054 " &
        "1055 1056 1057 1058 1059 1060 1061 1062 1063 1064 1065 1066 1067 1068").Split(" "c)

    ''' <summary>
    ''' From the licence page (where the start leaves the user) to the server's overview, and a wait
    ''' for its historic panel.
    ''' </summary>
    Private Shared Function ToTheHistoricPanel() As Func(Of MainForm, Boolean)()
        ' The steps come back as an array so that callers can copy them into a List and add their
        ' own steps after the wait. The last step holds only once some control under a parent
        ' named Panel-HistoricWaits has non-empty text, which means the overview's historic panel
        ' has been filled in, whether with a chart or with a set-up prompt.
        Return {AddressOf OnTheLicencePage,
                SelectNode(AddressOf ServerTests.ServerNode),
                Function(main) main.m_currentPanel IsNot Nothing AndAlso main.m_currentPanel.Name = "ServerOverview" AndAlso
                               Descendants(main.m_currentPanel).Any(Function(c) c.Parent.Name = "Panel-HistoricWaits" AndAlso c.Text.Length > 0)}
    End Function

    ''' <summary>
    ''' The historic connection a user set up before: the history stand-in, saved for the monitored one.
    ''' </summary>
    Private Shared Sub SaveTheHistoricConnection(ByVal monitored As String, ByVal history As String)
        ' The file is reloaded before the one key is set and saved, in the same order that
        ' ConfigureTheHistoricDatabase in the reports tests uses.
        Dim settings As New MyXmlSettingsFile()
        settings.Reload()
        ' The key joins DBHealthHistory_ with the monitored server's name. The value is the
        ' encrypted connect string for the history server with the sa login. J57 checks that the
        ' program itself saves exactly this string once decrypted, so both must keep the same
        ' shape.
        settings.SetValue("DBHealthHistory_" & monitored, New SimpleAES("ENCRYPTION_PASSPHRASE").EncryptData("server=" & history & ";user id=sa;Password=secret"))
        settings.Save()
    End Sub

    ''' <summary>
    ''' The history database as it is left by an earlier version of the program.
    ''' </summary>
    Private Shared Sub HistoryDatabaseAt(ByVal history As String, ByVal version As String, Optional ByVal monitored As String = Nothing)
        ' With Pooling=false, the connection is really closed at End Using instead of being kept
        ' in a pool once this helper returns.
        Using conn As New SqlConnection("server=" & history & ";user id=sa;Password=secret;database=DBHealthHistory;Pooling=false")
            conn.Open()
            ' This marks the database as already at version, so that a later run of the program
            ' starts its upgrade from there.
            Call New HistoricDBVersionUpgrader("server=" & history).insertAnotherVersion(conn, version)
            ' With monitored given, the instance is listed in instanceMonitor with the monitor
            ' login, as the set-up would list it; J59 and J64 pass it, while J58 leaves it out.
            If monitored IsNot Nothing Then
                Dim cmd As New SqlCommand("INSERT INTO [dbo].[instanceMonitor] ([InstanceName], [ConnectString]) VALUES (@instanceName, @connectString)", conn)
                cmd.Parameters.AddWithValue("@instanceName", monitored)
                cmd.Parameters.AddWithValue("@connectString", "server=" & monitored & ";user id=monitor;Password=secret")
                cmd.ExecuteNonQuery()
            End If
        End Using
    End Sub

    Private Shared Function VersionsWritten(ByVal log As String) As List(Of String)
        ' Each version insert shows in the log as a params line with @VersionParam, and the
        ' captures keep log order. For example, the line params: @VersionParam=N'1040' yields
        ' 1040.
        Return Regex.Matches(log, "params: @VersionParam=N'([^']*)'").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Private Shared Sub SetUpFromTheOverview(ByVal monitored As String, ByVal history As String)
        ' phase is 0 until SetUpButton is clicked and 1 while the configure dialog works; it
        ' becomes 2 once its output is captured, which lets the last step end the run.
        Dim phase As Integer = 0, output As String = ""
        Dim steps As New List(Of Func(Of MainForm, Boolean))(ToTheHistoricPanel())
        steps.Add(Function(main)
                      ' First throws if no control has this text, so this step relies on the wait
                      ' before it having shown an overview with no historic connection saved.
                      Dim label = Descendants(main.m_currentPanel).First(Function(c) c.Text = "Historic Reporting Not Yet Configured.")
                      ' OnClick is protected, so it is called through reflection. BeginInvoke
                      ' queues it, so the step returns before any dialog opened by the click takes
                      ' over the UI thread.
                      main.BeginInvoke(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(label, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)}))
                      Return True
                  End Function)
        steps.Add(Function(main) phase = 2)
        ' The handler sees the forms shown during the run. It tells the two connect dialogs apart
        ' by whether DBName can be edited.
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim connect = TryCast(f, ConnectToDatabase)
                       ' The check that the text differs from history stops this dialog from being
                       ' filled in and confirmed again once it already holds the answer.
                       If connect IsNot Nothing AndAlso connect.DBName.Enabled AndAlso connect.DBName.Text <> history Then
                           ' Where DBHealthHistory is kept.
                           connect.DBName.Text = history
                           connect.AuthTypeDropdown.SelectedIndex = 1
                           connect.UserNameTextbox.Text = "sa"
                           connect.PasswordTextbox.Text = "secret"
                           ClickButton(f, "OK_Button")
                       ElseIf connect IsNot Nothing AndAlso Not connect.DBName.Enabled AndAlso connect.UserNameTextbox.Text = "" Then
                           ' The login the history server uses to reach the monitored instance.
                           connect.UserNameTextbox.Text = "monitor"
                           connect.PasswordTextbox.Text = "secret"
                           ClickButton(f, "OK_Button")
                       End If
                       Dim configure = TryCast(f, ConfigureHistoricDatabase)
                       ' Gating on phase makes SetUpButton be clicked only once, however often the
                       ' handler sees this dialog.
                       If configure IsNot Nothing AndAlso phase = 0 Then
                           phase = 1
                           ClickButton(f, "SetUpButton")
                       ElseIf configure IsNot Nothing AndAlso phase = 1 AndAlso (configure.OutputTextBox.Text.Contains("added") OrElse configure.OutputTextBox.Text.Contains("ERROR")) Then
                           output = configure.OutputTextBox.Text
                           phase = 2
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub, steps.ToArray())
        Assert.Contains(monitored & " added to the monitored instances.", output)
    End Sub

    <Fact>
    Public Sub J57_SetUpFromTheHistoricPanelSavesTheHistoricConnectionAndTheMonitoredInstance()
        Using sql As New StandIn("instance.data"), history As New StandIn("historic.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ' The program runs in its own process, so the settings it saves are read back here
            ' from the file.
            StartInNewProcess("HistoricSetupTests.SetUpFromTheOverview", sql.Server, history.Server)
            Dim settings As New MyXmlSettingsFile()
            settings.Reload()
            Dim saved As String = settings.GetValue("DBHealthHistory_" & sql.Server)
            ' The saved value must not show the history server's name in plain text, and
            ' decrypting it must give back the exact connect string that was typed.
            Assert.DoesNotContain(history.Server, saved)
            Assert.Equal("server=" & history.Server & ";user id=sa;Password=secret", New SimpleAES("ENCRYPTION_PASSPHRASE").DecryptData(saved))
            Dim log As String = history.Log()
            Assert.Contains("CREATE DATABASE [DBHealthHistory]", log)
            Assert.Contains("CREATE TABLE [dbo].[instanceMonitor]", log)
            ' The log puts each statement's parameters on the next line, indented as params:,
            ' which the \n    params: part matches. Regex.Escape keeps any dot or backslash in a
            ' server name literal.
            Assert.Matches("INSERT INTO \[dbo\]\.\[instanceMonitor\].*\n    params: @instanceName=N'" & Regex.Escape(sql.Server) &
                           "', @connectString=N'server=" & Regex.Escape(sql.Server) & ";user id=monitor;Password=secret'", log)
        End Using
    End Sub

    Private Shared Sub OpenTheOverview()
        RunProgram(AddressOf AcceptAsAUser, ToTheHistoricPanel())
        ' Only messages that start with Failure fail the run; when one does, every message is
        ' joined into the assert's text.
        Assert.False(Messages.Any(Function(m) m.StartsWith("Failure")), String.Join(vbLf, Messages))
    End Sub

    <Fact>
    Public Sub J58_TheHistoricDatabaseIsCreatedAndUpgradedStepByStepFromAnyVersion()
        ' history starts with no database, older is set to 1040 further down, and the loop below
        ' uses servers of its own.
        Using sql As New StandIn("instance.data"), history As New StandIn("historic.data"), older As New StandIn("historic.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            ' No history database exists yet, so opening the overview has to create one and run
            ' every step.
            SaveTheHistoricConnection(sql.Server, history.Server)
            StartInNewProcess("HistoricSetupTests.OpenTheOverview")
            Dim log As String = history.Log()
            ' Comparing the whole list checks each version, their order and that none was written
            ' twice.
            Assert.Equal(AllVersions, VersionsWritten(log))
            Assert.Contains("CREATE TABLE dbo.dbHealthDbVersion", log)
            ' Each step's batch went before the version it writes: the CPU table before 1.99.3.203,
            ' the last monitor procedure before 995.
            Assert.True(log.IndexOf("CREATE TABLE [dbo].[CPU]") < log.IndexOf("N'1.99.3.203'"))
            ' The first text is taken from the last monitor procedure's script, so its position
            ' shows that the script was sent before 995 was recorded.
            Assert.True(log.IndexOf("(dbHealthHistoryNormalizeData) and runs all cleanups through dbHealthHistoryCleanupAll.") < log.IndexOf("N'995'"))
            ' Every script of the upgrade steps was sent (the set-up dialog's own ones are not steps).
            For Each script In GetType(Global.DatabaseHealth2.My.Resources.Resources).GetProperties(BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
                ' Only resources named like upgrade scripts are checked, leaving out the four that
                ' the set-up dialog sends itself.
                If Not Regex.IsMatch(script.Name, "^tsql(HistoricDB|History|dbHealth)") OrElse {"tsqlHistoricDBCreateTables", "tsqlHistoricDBCreateJob", "tsqlHistoricDBCreateSproc2", "tsqlHistoricDBCreateSproc3"}.Contains(script.Name) Then Continue For
                Dim text As String = CStr(script.GetValue(Nothing))
                ' Only each script's first line is looked for, indented by four spaces as the log
                ' writes statement text. Splitting on vbCrLf before vbLf works for either line
                ' ending, and a resource that yields Nothing is skipped.
                If text IsNot Nothing Then Assert.Contains("    " & text.Split({vbCrLf, vbLf}, StringSplitOptions.None)(0), log)
            Next

            ' A database left at 1040 by an older program gets only the steps above it.
            SaveTheHistoricConnection(sql.Server, older.Server)
            ' The saved connection now points at older, and its database is put at 1040 before the
            ' program starts.
            HistoryDatabaseAt(older.Server, "1040")
            StartInNewProcess("HistoricSetupTests.OpenTheOverview")
            log = older.Log()
            ' SkipWhile keeps 1040 itself, so the expected list runs from 1040 through 1068 in
            ' order.
            Assert.Equal(AllVersions.SkipWhile(Function(v) v <> "1040").ToArray(), VersionsWritten(log))
            ' The version table already exists, so the program must not create it again.
            Assert.DoesNotContain("CREATE TABLE dbo.dbHealthDbVersion", log)

            ' A database left at the first version of a group of steps goes on from there too.
            For Each version In {"1059", "1067"}
                ' Each version gets a fresh server, so that one log holds only that run's writes.
                Using at As New StandIn("historic.data")
                    SaveTheHistoricConnection(sql.Server, at.Server)
                    HistoryDatabaseAt(at.Server, version)
                    StartInNewProcess("HistoricSetupTests.OpenTheOverview")
                    Assert.Equal(AllVersions.SkipWhile(Function(v) v <> version).ToArray(), VersionsWritten(at.Log()))
                End Using
            Next
        End Using
    End Sub

    Private Shared Sub TestFromTheServerMenuOrTheButton(ByVal monitored As String, ByVal fromTheButton As String)
        Dim output As String = ""
        Dim steps As New List(Of Func(Of MainForm, Boolean))(ToTheHistoricPanel())
        ' The argument is the string True or False that J59 passes, and CBool picks the branch
        ' from it.
        If CBool(fromTheButton) Then
            ' The "not enough wait data" panel's button, clicked as Mono's Button raises Click: with
            ' a plain EventArgs.
            steps.Add(Function(main)
                          Dim button As Button = Descendants(main.m_currentPanel).OfType(Of Button).First(Function(b) b.Text = "Test Connection")
                          ' PerformClick raises Click with plain EventArgs, as a user's click on
                          ' this button does.
                          main.BeginInvoke(New Action(AddressOf button.PerformClick))
                          Return True
                      End Function)
        Else
            ' The menu item's text names the monitored instance, so the instance's name must match
            ' sql.Server.
            steps.Add(ClickMenu(AddressOf ServerTests.ServerMenu, "Test Historic Monitoring for " & monitored))
        End If
        steps.Add(Function(main) output <> "")
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim test = TryCast(f, TestHistoricMonitoringDB)
                       ' Checking that output is empty keeps only the first result. The dialog is
                       ' read once Test Again is enabled or an ERROR shows, so a failed check
                       ' still ends the run.
                       If test IsNot Nothing AndAlso output = "" AndAlso (test.TestAgainButton.Enabled OrElse test.TestingOutputTextBox.Text.Contains("ERROR")) Then
                           output = test.TestingOutputTextBox.Text
                           ClickButton(f, "OK_Button")
                       End If
                   End Sub, steps.ToArray())
        ' The button names the instance as it reports itself (@@SERVERNAME), which instance.data leaves unanswered.
        Dim expected() As String = {"1. Testing HistoricDB connection", "  HistoricDB connection is good.",
                                    "2. Testing configuration", "  Success, database correctly configured for monitoring.",
                                    "3. Testing connection from HistoricDB", "  Success, " & If(CBool(fromTheButton), "", monitored) & " is being monitored by",
                                    "4. Testing remote monitoring configuration", "  Success, linked server exists.",
                                    "5. Testing remote monitoring process", "  Success, able to run monitoring process.",
                                    "  All Tests Complete and passed."}
        Dim lines = output.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Each output line that starts with an expected prefix is mapped to that prefix, and the
        ' prefixes found must equal expected in order; other lines are ignored. For the button
        ' run, the third check's expected line reads "  Success,  is being monitored by", with two
        ' spaces, because the name is empty.
        Assert.Equal(expected, lines.Where(Function(l) expected.Any(Function(e) l.StartsWith(e))).Select(Function(l) expected.First(Function(e) l.StartsWith(e))))
    End Sub

    <Fact>
    Public Sub J59_TestHistoricMonitoringReportsEachOfItsFiveSteps()
        Using sql As New StandIn("instance.data"), history As New StandIn("historic.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            SaveTheHistoricConnection(sql.Server, history.Server)
            ' At 1068, the newest version, no upgrade steps run, and the monitored instance is
            ' already listed.
            HistoryDatabaseAt(history.Server, "1068", sql.Server)
            StartInNewProcess("HistoricSetupTests.TestFromTheServerMenuOrTheButton", sql.Server, "False")
            StartInNewProcess("HistoricSetupTests.TestFromTheServerMenuOrTheButton", sql.Server, "True")
            ' The history server was asked to run one monitoring pass for the instance.
            Assert.Contains("exec [dbHealthHistoryMonitorOneInstance] @instanceName, @iMonitorID;", history.Log())
        End Using
    End Sub

    Private Shared Sub ChangeTheHistoricSettings(ByVal monitored As String)
        ' phase counts how often the handler acted on a settings dialog listing at least two
        ' instances: listing, then two removals, then saving. At 4 the last step ends the run.
        Dim phase As Integer = 0, listed As String = ""
        Dim steps As New List(Of Func(Of MainForm, Boolean))(ToTheHistoricPanel())
        steps.Add(ClickMenu(Function(main) main.MenuStrip1, "Application Settings"))
        steps.Add(Function(main) phase = 4)
        RunProgram(Sub(f)
                       AcceptAsAUser(f)
                       Dim dialog = TryCast(f, SettingsDialog)
                       ' Other forms, and the dialog before its list has filled, return early
                       ' without moving phase on.
                       If dialog Is Nothing OrElse dialog.lbHistoricDBs.Items.Count < 2 Then Return
                       Select Case phase
                           Case 0
                               ' The dialog opens on Product Registration (no code); the user goes to the historic tab.
                               listed = String.Join(", ", dialog.lbHistoricDBs.Items.Cast(Of String))
                               ' The list box's parent is the historic tab page, so selecting that
                               ' page switches to it.
                               dialog.TabControl1.SelectedTab = CType(dialog.lbHistoricDBs.Parent, TabPage)
                           Case 1
                               ' J64 expects this click on the first entry to disable the
                               ' monitored instance and the click on the second to enable RETIRED.
                               dialog.lbHistoricDBs.SelectedIndex = 0
                               ClickButton(f, "btnRemoveHistoricMonitor")
                           Case 2
                               dialog.lbHistoricDBs.SelectedIndex = 1
                               ClickButton(f, "btnRemoveHistoricMonitor")
                           Case 3
                               ' The new retention time is written only when OK is clicked.
                               dialog.tbHistoricRetentionTime.Text = "90"
                               ClickButton(f, "OK_Button")
                       End Select
                       phase += 1
                   End Sub, steps.ToArray())
        ' The list, captured before any change, shows each instance with its state in brackets.
        Assert.Equal(monitored & " (Enabled), RETIRED (Disabled)", listed)
    End Sub

    <Fact>
    Public Sub J64_HistoricSettingsSaveTheRetentionDaysAndEnableOrDisableInstances()
        Using sql As New StandIn("instance.data"), history As New StandIn("historic.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            SaveTheHistoricConnection(sql.Server, history.Server)
            HistoryDatabaseAt(history.Server, "1068", sql.Server)
            StartInNewProcess("HistoricSetupTests.ChangeTheHistoricSettings", sql.Server)
            Dim log As String = history.Log()
            ' Each update is matched with its parameters on the log's following params line.
            Assert.Matches("SET \[enabled\] = 0 WHERE .*\n    params: @InstanceName=N'" & Regex.Escape(sql.Server) & "'", log)
            Assert.Matches("SET \[enabled\] = 1 WHERE .*\n    params: @InstanceName=N'RETIRED'", log)
            ' The retention time typed as 90 reaches the Settings table as the text value 90 under
            ' HistoricRetentionDays.
            Assert.Matches("UPDATE \[dbo\]\.\[Settings\] SET \[Value\] = @SettingValue.*\n    params: @SettingName=N'HistoricRetentionDays', @SettingValue=N'90'", log)
        End Using
    End Sub

End Class
