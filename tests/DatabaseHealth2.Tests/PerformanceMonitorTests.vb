Imports System.IO

Public Class PerformanceMonitorTests

    ''' <summary>
    ''' The viewers started are checked and ended here: they hold this process's error output open.
    ''' </summary>
    Private Shared Sub StartTheMonitor(ByVal server As String)
        ' The Finally block kills every viewer found even when RunProgram or the assertion throws.
        Try
            RunProgram(AddressOf AcceptAsAUser, ServerTests.DatabasesShown(New List(Of String)),
                       ClickMenu(Function(main) main.MenuStrip1, "SQL Performance Monitor"),
                       ClickMenu(AddressOf ServerTests.ServerMenu, "Start SQL Performance Monitor for " & server),
                       Function(main) True)
            ' Exactly two viewers are expected, one with no argument and one with the server name;
            ' sorting makes the order they started irrelevant, and "" sorts first.
            Assert.Equal({"", server}, ViewersRunning().Values.OrderBy(Function(a) a))
        Finally
            For Each id As Integer In ViewersRunning().Keys
                Process.GetProcessById(id).Kill()
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The processes running PerformanceViewer.exe of the program's folder (here this test's), by
    ''' id, with their argument.
    ''' </summary>
    Private Shared Function ViewersRunning() As Dictionary(Of Integer, String)
        Dim viewer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PerformanceViewer.exe")
        Dim found As New Dictionary(Of Integer, String)
        ' Each numeric entry of /proc is a process whose cmdline lists its arguments separated by
        ' NUL characters.
        For Each dir As String In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Not Integer.TryParse(Path.GetFileName(dir), id) Then Continue For
            Try
                Dim args() As String = File.ReadAllText(Path.Combine(dir, "cmdline")).Split(ChrW(0))
                Dim i As Integer = Array.IndexOf(args, viewer)
                ' The trailing NUL leaves an empty last element, which Trim removes:
                ' "viewer\0srv\0" gives "srv ", then "srv".
                If i >= 0 Then found(id) = String.Join(" ", args.Skip(i + 1)).Trim()
            Catch ex As IOException
            End Try
        Next
        Return found
    End Function

    <Fact>
    Public Sub J17_TheToolsMenuAndTheServerMenuStartThePerformanceViewer()
        Using sql As New StandIn("server.data")
            ForgetSettings()
            StartInNewProcess("ServerTests.ConnectFromTheMenu", sql.Server)
            StartInNewProcess("PerformanceMonitorTests.StartTheMonitor", sql.Server)
        End Using
    End Sub

End Class
