Imports System.IO
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts MainForm as the application framework does (its default instance, run as the main
''' form) on a UI thread of its own, and answers the windows that open as a user would.
''' </summary>
Public Module UserAtTheScreen

    Public ReadOnly Property SettingsPath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "dbHealthSettings.xml")
        End Get
    End Property

    ''' <summary>
    ''' A first start: no settings file, and the shared settings document read again.
    ''' </summary>
    Public Sub ForgetSettings()
        File.Delete(SettingsPath)
        Call New MyXmlSettingsFile().Reload()
    End Sub

    ''' <summary>
    ''' Clicks are posted, as a user's are, so a dialog they open runs outside the test's timer.
    ''' </summary>
    Public Sub ClickButton(ByVal f As Form, ByVal name As String)
        Dim b As Button = CType(f.Controls.Find(name, True)(0), Button)
        f.BeginInvoke(New Action(AddressOf b.PerformClick))
    End Sub

    ''' <summary>
    ''' A step that clicks a menu item (found by its text, at any depth of the menu) and is done.
    ''' </summary>
    Public Function ClickMenu(ByVal menu As Func(Of MainForm, ToolStrip), ByVal text As String) As Func(Of MainForm, Boolean)
        Return Function(main)
                   Dim item As ToolStripItem = FindItem(menu(main).Items, text)
                   main.BeginInvoke(New Action(AddressOf item.PerformClick))
                   Return True
               End Function
    End Function

    Private Function FindItem(ByVal items As ToolStripItemCollection, ByVal text As String) As ToolStripItem
        For Each item As ToolStripItem In items
            If item.Text.Replace("&", "") = text Then Return item
            Dim dropDown = TryCast(item, ToolStripDropDownItem)
            If dropDown IsNot Nothing AndAlso FindItem(dropDown.DropDownItems, text) IsNot Nothing Then Return FindItem(dropDown.DropDownItems, text)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs a scenario (a Shared Sub "Class.Method" of this assembly that starts the program once)
    ''' in a new process, as a user starts the program; fails with what the scenario threw.
    ''' </summary>
    Public Sub StartInNewProcess(ByVal scenario As String, ByVal ParamArray args() As String)
        Dim self As String = New Uri(GetType(UserAtTheScreen).Assembly.CodeBase).LocalPath
        Dim psi As New ProcessStartInfo("mono", String.Join(" ", {self, scenario}.Concat(args).Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            Dim errors As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, scenario & " failed: " & errors)
        End Using
    End Sub

    ''' <summary>
    ''' The scenario process: runs the scenario named by the first argument with the others, on
    ''' this (STA) thread.
    ''' </summary>
    ''' The process ends with Environment.Exit: a crash report still being posted by a worker (the
    ''' vendor's host can't be reached here) must not keep it alive.
    <STAThread>
    Public Sub Main(ByVal args() As String)
        Try
            Dim names() As String = args(0).Split("."c)
            Dim scenario = GetType(UserAtTheScreen).Assembly.GetType("DatabaseHealth2.Tests." & names(0)).GetMethod(names(1), Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            scenario.Invoke(Nothing, args.Skip(1).ToArray())
            Environment.Exit(0)
        Catch ex As Reflection.TargetInvocationException
            Console.Error.WriteLine(ex.InnerException.ToString())
            Environment.Exit(1)
        End Try
    End Sub

    ''' <summary>
    ''' The text of a message box (MsgBox) that is open, or Nothing for another window.
    ''' </summary>
    Public Function MessageText(ByVal f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, Nothing, CStr(field.GetValue(f)))
    End Function

    ''' <summary>
    ''' Presses a message box's button: 0 is OK (or Yes), 1 Cancel (or No).
    ''' </summary>
    Public Sub PressMessageButton(ByVal f As Form, ByVal index As Integer)
        Dim buttons() As Button = f.GetType().GetField("buttons", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
        f.BeginInvoke(New Action(AddressOf buttons(index).PerformClick))
    End Sub

    ''' <summary>
    ''' The texts of the message boxes shown in this process, in order.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' One start of the program on the UI thread. Each 200 ms every open window but MainForm goes
    ''' to answer; while no other window is open the current step runs, and moves on once it
    ''' returns True. After the last step the program is closed. Returns the type names of the
    ''' windows seen, in order; a step not done in time fails the run.
    ''' </summary>
    Public Function RunProgram(ByVal answer As Action(Of Form), ByVal ParamArray steps() As Func(Of MainForm, Boolean)) As List(Of String)
        Dim seenNow As New List(Of String)
        Dim main As MainForm = Global.DatabaseHealth2.My.MyProject.Forms.MainForm
        Dim started As DateTime = DateTime.Now
        Dim stepIndex As Integer = 0
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If MessageText(f) IsNot Nothing AndAlso Not Messages.Contains(MessageText(f)) Then Messages.Add(MessageText(f))
                    If Not seenNow.Contains(f.GetType().Name) Then seenNow.Add(f.GetType().Name)
                    If f IsNot main AndAlso f.Visible Then answer(f)
                Next
                If (DateTime.Now - started).TotalSeconds > 60 AndAlso stepIndex < steps.Length AndAlso Application.OpenForms.Count > 1 Then
                    ' A window left open (such as an error the program did not catch) would hang the
                    ' close below: the run fails here.
                    Console.Error.WriteLine("step " & (stepIndex + 1) & " of " & steps.Length & " was not done in 60 seconds; windows open: " & String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType().Name)))
                    Environment.Exit(1)
                ElseIf (DateTime.Now - started).TotalSeconds > 60 OrElse (stepIndex = steps.Length AndAlso Application.OpenForms.Count = 1) Then
                    ' A tick after the last step, with no other window open: that step may have run
                    ' in the modal loop of a dialog that was still closing, where closing the
                    ' program hangs it.
                    timer.Stop()
                    main.Close()
                ElseIf stepIndex < steps.Length AndAlso main.Visible AndAlso Application.OpenForms.Count = 1 AndAlso Not licencePagePending AndAlso steps(stepIndex)(main) Then
                    stepIndex += 1
                    started = DateTime.Now
                End If
            End Sub
        timer.Start()
        Application.Run(main)
        timer.Dispose()
        Assert.True(stepIndex = steps.Length, "step " & (stepIndex + 1) & " of " & steps.Length & " was not done in 60 seconds; windows seen: " & String.Join(", ", seenNow))
        Return seenNow
    End Function

    ''' <summary>
    ''' A user passes the expired-build message and ticks the licence agreement, as at any first
    ''' start.
    ''' </summary>
    Public Sub AcceptAsAUser(ByVal f As Form)
        If MessageText(f) IsNot Nothing Then
            PressMessageButton(f, 0)
        ElseIf TypeOf f Is ExpireMessage Then
            ClickButton(f, "OK_Button")
        ElseIf TypeOf f Is LicenseAgreement Then
            CType(f, LicenseAgreement).LicenseCheckBox.Checked = True
            ClickButton(f, "OK_Button")
        ElseIf TypeOf f Is ExpiringSoon Then
            CloseTheRegistrationReminder(f)
        End If
    End Sub

    ''' <summary>
    ''' The licence page that CloseTheRegistrationReminder opens is still to come: steps wait for
    ''' it, or it would replace the page that a step has just opened.
    ''' </summary>
    Private licencePagePending As Boolean

    ''' <summary>
    ''' No registration code can be had here, so a second after the reminder closes the program
    ''' checks again and shows it again. A user closes it and, once its ShowDialog has returned
    ''' and queued that check, opens the licence page in the tree, which drops it (Tree_AfterSelect).
    ''' </summary>
    Public Sub CloseTheRegistrationReminder(ByVal f As Form)
        f.BeginInvoke(New Action(AddressOf f.Close))
        Dim tree As TreeView = Global.DatabaseHealth2.My.MyProject.Forms.MainForm.Tree
        Dim later As New Windows.Forms.Timer With {.Interval = 100}
        licencePagePending = True
        AddHandler later.Tick, Sub()
                                   If f.Modal Then Return
                                   later.Dispose()
                                   tree.SelectedNode = Nothing
                                   tree.SelectedNode = tree.Nodes("SoftwareLicense")
                                   licencePagePending = False
                               End Sub
        later.Start()
    End Sub

    ''' <summary>
    ''' The tree is up and no timer mode (the splash) is pending.
    ''' </summary>
    Public Function TreeShown(ByVal main As MainForm) As Boolean
        Return main.Tree.Visible AndAlso main.Tree.Nodes.Count >= 2 AndAlso Not main.Timer1.Enabled
    End Function

    Public Function Setting(ByVal name As String) As String
        Dim doc As New Xml.XmlDocument()
        doc.Load(SettingsPath)
        Return doc.DocumentElement(name)?.InnerText
    End Function

    ''' <summary>
    ''' A step: the registration reminder at start has left the user on the licence page
    ''' (AcceptAsAUser).
    ''' </summary>
    Public Function OnTheLicencePage(ByVal main As MainForm) As Boolean
        Return main.Tree.SelectedNode IsNot Nothing AndAlso main.Tree.SelectedNode.Name = "SoftwareLicense"
    End Function

    Public Function SelectNode(ByVal node As Func(Of MainForm, TreeNode)) As Func(Of MainForm, Boolean)
        Return Function(main)
                   main.Tree.SelectedNode = node(main)
                   Return True
               End Function
    End Function

    Public Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(child) {child}.Concat(Descendants(child)))
    End Function

    ''' <summary>
    ''' A field of the program's object, read as the program keeps it.
    ''' </summary>
    Public Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
    End Function

End Module
