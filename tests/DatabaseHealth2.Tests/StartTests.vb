''' <summary>
''' Runs two program starts in separate processes over one settings file, which is deleted before
''' the first start. The first start must show the licence agreement among its dialogs and end with
''' the two root nodes and a trial title. It must also save the acceptance and version. The second
''' start must skip the agreement. UseCount, read after each process exits, must go from 1 to 2.
''' </summary>
Public Class StartTests

    Private Shared Sub FirstStart()
        Dim rootNodes As New List(Of String)
        Dim title As String = ""
        Dim seen = RunProgram(AddressOf AcceptAsAUser,
                              Function(main)
                                  If Not TreeShown(main) Then Return False
                                  rootNodes = main.Tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()
                                  title = main.Text
                                  Return True
                              End Function)
        ' MainForm and the splash are left out, so only the dialogs AcceptAsAUser answered are
        ' compared, in the order they opened.
        Assert.Equal({"ExpireMessage", "LicenseAgreement", "ExpiringSoon"}, seen.Where(Function(n) n <> "MainForm" AndAlso n <> "SplashScreen2"))
        Assert.Equal({"Server Health", "Software License"}, rootNodes)
        Assert.Contains("Trial license", title)
        ' My.Application.Info reads the version of the program that runs (here this test host).
        Dim v As Version = Reflection.Assembly.GetEntryAssembly().GetName().Version
        Assert.Equal("True", Setting("LicenseAgreementAccepted"))
        Assert.Equal(String.Format("Version {0}.{1:00}.{2}.{3}", v.Major, v.Minor, v.Build, v.Revision), Setting("VersionAccepted"))
    End Sub

    Private Shared Sub SecondStart()
        Dim seen = RunProgram(AddressOf AcceptAsAUser, AddressOf TreeShown)
        Assert.Equal({"ExpireMessage", "ExpiringSoon"}, seen.Where(Function(n) n <> "MainForm" AndAlso n <> "SplashScreen2"))
    End Sub

    <Fact>
    Public Sub J01_FirstStartAsksForTheAgreementOnceAndShowsTheTree()
        ForgetSettings()
        StartInNewProcess("StartTests.FirstStart")
        Assert.Equal("1", Setting("UseCount"))

        StartInNewProcess("StartTests.SecondStart")
        Assert.Equal("2", Setting("UseCount"))
    End Sub

End Class
