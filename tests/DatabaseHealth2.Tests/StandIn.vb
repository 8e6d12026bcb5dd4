Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The SQL Server stand-in (stubs/SqlServerStandIn, built by tests/run, path in STANDIN) on a free
''' port of this machine, answering from a data file under tests/data.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly LogPath As String = Path.GetTempFileName()
    Private ReadOnly m_process As Process

    Public Sub New(ByVal dataFile As String)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "data", dataFile)
        m_process = Process.Start(New ProcessStartInfo(Environment.GetEnvironmentVariable("STANDIN"), String.Format("{0} ""{1}"" ""{2}""", Port, data, LogPath)) With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public ReadOnly Property Server As String
        Get
            Return "127.0.0.1," & Port
        End Get
    End Property

    ''' <summary>
    ''' What the stand-in logged: every statement received and the entry that answered it.
    ''' </summary>
    Public Function Log() As String
        Using r As New StreamReader(New FileStream(LogPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return r.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_process.HasExited Then m_process.Kill()
        m_process.WaitForExit()
    End Sub

End Class
