Imports System.Xml

Public Class StartTests

    ''' <summary>
    ''' A user passes the expired-build message and ticks the licence agreement, as at any first
    ''' start.
    ''' </summary>
    Private Shared Sub AcceptAsAUser(ByVal f As Form)
        If TypeOf f Is ExpireMessage Then
            ClickButton(f, "OK_Button")
        ElseIf TypeOf f Is LicenseAgreement Then
            CType(f, LicenseAgreement).LicenseCheckBox.Checked = True
            ClickButton(f, "OK_Button")
        End If
    End Sub

    ''' <summary>
    ''' The tree is up, no other window is open and no timer mode is pending (the splash has been).
    ''' </summary>
    Private Shared Function TreeShown(ByVal main As MainForm) As Boolean
        Return main.Tree.Visible AndAlso main.Tree.Nodes.Count >= 2 AndAlso Application.OpenForms.Count = 1 AndAlso Not main.Timer1.Enabled
    End Function

    Private Shared Function Setting(ByVal name As String) As String
        Dim doc As New XmlDocument()
        doc.Load(SettingsPath)
        Return doc.DocumentElement(name)?.InnerText
    End Function

    <Fact>
    Public Sub J01_FirstStartAsksForTheAgreementOnceAndShowsTheTree()
        OnUiThread(AddressOf FirstAndSecondStart)
    End Sub

    Private Sub FirstAndSecondStart()
        ForgetSettings()
        Dim rootNodes As New List(Of String)
        Dim title As String = ""
        Dim seen = RunProgram(AddressOf AcceptAsAUser,
                              Function(main)
                                  If Not TreeShown(main) Then Return False
                                  rootNodes = main.Tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()
                                  title = main.Text
                                  Return True
                              End Function)

        Assert.Equal({"ExpireMessage", "LicenseAgreement", "SplashScreen2"}, seen.Where(Function(n) n <> "MainForm"))
        Assert.Equal({"Server Health", "Software License"}, rootNodes)
        Assert.Contains("Trial license", title)
        Dim v As Version = GetType(MainForm).Assembly.GetName().Version
        Assert.Equal("True", Setting("LicenseAgreementAccepted"))
        Assert.Equal(String.Format("Version {0}.{1:00}.{2}.{3}", v.Major, v.Minor, v.Build, v.Revision), Setting("VersionAccepted"))
        Assert.Equal("1", Setting("UseCount"))

        Dim shownAgain As Boolean = False
        seen = RunProgram(AddressOf AcceptAsAUser, Function(main) (TreeShown(main) AndAlso main.Tree.Nodes(0).Text = "Server Health") AndAlso Assign(shownAgain, True))
        Assert.True(shownAgain)
        Assert.DoesNotContain("LicenseAgreement", seen)
        Assert.Equal("2", Setting("UseCount"))
    End Sub

    Private Shared Function Assign(Of T)(ByRef target As T, ByVal value As T) As Boolean
        target = value
        Return True
    End Function

End Class
