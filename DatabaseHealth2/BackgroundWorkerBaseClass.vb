''' <summary>
''' Holds the state and helpers shared by report code that runs on a BackgroundWorker: a connection
''' string, a refresh interval and one shared SQL connection. ConnectToDatabase opens the
''' connection. HandleException sets m_needToReconnect. checkForNeedToReconnect reads that flag to
''' close and reopen the connection, and a successful reopen clears the flag and resets the error
''' count. reportProgress and sleepForRefreshInterval both stand down once cancellation is pending.
''' </summary>
Public Class BackgroundWorkerBaseClass

    ' this is needed to use an arbitrary # of arguments with backgroundworker
    Public m_connectString As String = ""
    ''' <summary>
    ''' Milliseconds, because sleepForRefreshInterval passes it straight to Thread.Sleep.
    ''' </summary>
    Public m_refreshInterval As Integer = 50
    Protected m_exceptionCount As Integer = 0
    Protected m_needToReconnect As Boolean = False
    Protected m_sharedConnection As SqlClient.SqlConnection

    ''' <summary>
    ''' Travels as the UserState of ReportProgress. The type field tags the kind of message, such as
    ''' "ConnectFailed", and any unused strings stay empty.
    ''' </summary>
    Public Class CurrentState
        Public type As String
        Public outputString1 As String
        Public outputString2 As String
        Public outputString3 As String
    End Class

    Public instanceName As String = ""
    Public databaseName As String = ""
    Protected Sub reportProgress(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs, ByVal type As String, ByVal outputString1 As String, Optional ByVal outputString2 As String = "", Optional ByVal outputString3 As String = "")
        Dim c As New CurrentState
        c.type = type
        c.outputString1 = outputString1
        c.outputString2 = outputString2
        c.outputString3 = outputString3

        ' Once cancellation is requested, the message is dropped and e.Cancel is set instead. The
        ' percentage is always 0 because only UserState carries data.
        If worker.CancellationPending Then
            e.Cancel = True
        Else
            worker.ReportProgress(0, c)
        End If
    End Sub
    Public Sub sleepForRefreshInterval(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs)
        If Not worker.CancellationPending Then System.Threading.Thread.Sleep(m_refreshInterval)
    End Sub
    ''' <summary>
    ''' Dispose errors are swallowed and the field is cleared either way, so the next open builds a
    ''' new connection object.
    ''' </summary>
    Sub closeConnection()
        Try
            If m_sharedConnection IsNot Nothing Then
                m_sharedConnection.Dispose()
                m_sharedConnection = Nothing
            End If

        Catch ex As Exception
        End Try
        m_sharedConnection = Nothing
    End Sub

    Protected Function ConnectToDatabase(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean
        If (m_connectString = ";App=Database Health Monitor" Or m_connectString = ";App=Database Health Monitor;database=DBHealthHistory;App=Database Health Monitor") Then ' the app opens without connecting to a database/instance
            Return False
        End If
        If worker.CancellationPending Then
            e.Cancel = True
        Else
            Try
                ' Pooling=false gives each open its own physical session, so disposing it ends
                ' that session instead of returning it to a pool.
                m_sharedConnection = New SqlClient.SqlConnection(m_connectString & ";Pooling=false;")
                m_sharedConnection.Open()
            Catch ex As Exception
                reportProgress(worker, e, "ConnectFailed", "Connection Failed", ex.Message)
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when a needed reconnect failed to open, and False when none was needed or
    ''' it succeeded. Cancellation is tested again after closing, so a cancel that arrives in
    ''' between prevents reopening.
    ''' </summary>
    Protected Function checkForNeedToReconnect(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Boolean
        If Not worker.CancellationPending And m_needToReconnect Then
            closeConnection()
        End If
        If Not worker.CancellationPending And m_needToReconnect Then
            Try
                m_sharedConnection = New SqlClient.SqlConnection(m_connectString & ";Pooling=false;")
                m_sharedConnection.Open()
            Catch ex As Exception
                reportProgress(worker, e, "ConnectFailed", "Connection Failed", ex.Message)
                Return True
            End Try

            Try
                m_needToReconnect = False
                m_exceptionCount = 0
            Catch ex As Exception
                HandleException(ex, "BackgroundWorkerBaseClass:Reconnect, setting variables")
                Return True
            End Try
        End If
        Return False
    End Function
    Protected Sub HandleException(ByRef ex As Exception, Optional additionalMessage As String = "")
        ' The flag is overwritten on every call, so an error that needs no reconnect sets it back
        ' to False.
        m_needToReconnect = DebugMessages.checkForReconnectError(ex)

        If Not m_needToReconnect Then
            m_exceptionCount += 1
            ' Only the first two errors since the last successful reconnect are sent, and timeout
            ' messages never are. For example, a third error makes the count 3, which fails the
            ' test.
            If m_exceptionCount < 3 AndAlso ex.Message.IndexOf("Execution Timeout Expired") = -1 Then
                DebugMessages.Send(additionalMessage & ":" & vbCrLf & vbCrLf & ex.Message, , additionalMessage)
            End If
        End If
    End Sub

End Class
