''' <summary>
''' Reads a fixed set of SQL Server instance facts with one query and caches them for 90 seconds per
''' connection string in two Shared dictionaries. The facts are start time, uptime, edition,
''' version, plan cache hit ratio, connection count and install date. getServerInfo is the entry
''' point. It expires a stale timestamp, opens a connection through openConnection when no fresh
''' timestamp exists, and stores every column through setDictionaryValue. It then returns the one
''' attribute asked for. setConnectString must be called first, and the connection stays open after
''' a read until closeConnection is called.
''' </summary>
Public Class DataCache
    ''' <summary>
    ''' An empty string means no server is set, so openConnection does nothing and getServerInfo
    ''' returns an empty string; the value is also the prefix of every cache key.
    ''' </summary>
    Public m_connectString As String = ""
    ''' <summary>
    ''' Replaced by a new object on each successful open; the initial unconfigured instance lets
    ''' closeConnection run before any open.
    ''' </summary>
    Private m_connection As SqlClient.SqlConnection = New SqlClient.SqlConnection
    ''' <summary>
    ''' Set only after Open succeeds and cleared only after Close succeeds; while True,
    ''' openConnection does nothing, so a changed connect string takes effect only after
    ''' closeConnection.
    ''' </summary>
    Private m_isConnectionOpen As Boolean = False
    ''' <summary>
    ''' Time of the last successful read, keyed as connectString &amp; ":getServerInfo" and shared
    ''' by all instances; an entry older than 90 seconds is removed on the next lookup, which forces
    ''' a new query.
    ''' </summary>
    Public Shared m_dictionaryCacheAge As New Dictionary(Of String, DateTime)
    ''' <summary>
    ''' Values keyed as connectString &amp; ":getServerInfo:" &amp; attribute; entries are only
    ''' added or overwritten, never removed, so values from an earlier read remain if a refresh
    ''' fails.
    ''' </summary>
    Public Shared m_dictionaryCache As New Dictionary(Of String, String)

    Public Sub setConnectString(connectString As String)
        m_connectString = connectString
    End Sub

    Private Sub openConnection()
        Try
            If m_connectString.Length > 0 AndAlso m_isConnectionOpen = False Then
                ' The appended keywords force the master database, a 5-second connect timeout and
                ' no pooling, so each open makes a new physical connection; repeated keywords in a
                ' connection string take their last value.
                m_connection = New SqlClient.SqlConnection(m_connectString & ";App=Database Health Monitor;database=master;Connection Timeout=5;Pooling=false;")
                m_connection.Open()
                m_isConnectionOpen = True
            End If
        Catch ex As Exception
            ' Failures expected when a server is down or a login is rejected are matched by
            ' message text and dropped silently; any other failure goes to DebugMessages. The
            ' matching is case-sensitive.
            Dim pos As Integer = ex.Message.IndexOf("The server was not found or was not accessible.")
            If pos = -1 Then
                pos = ex.Message.IndexOf("Login failed for user")
            End If
            If pos = -1 Then
                pos = ex.Message.IndexOf("A connection was successfully established With the server, but then an error occurred during the login process")
            End If
            If pos = -1 Then
                DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            End If
        End Try
    End Sub

    Public Sub closeConnection()
        Try
            ' m_connection is kept, and the next openConnection replaces it with a new object.
            m_connection.Close()
            m_isConnectionOpen = False
        Catch ex As Exception
            ' Same silent filter for expected connection failures as in openConnection.
            Dim pos As Integer = ex.Message.IndexOf("The server was not found or was not accessible.")
            If pos = -1 Then
                pos = ex.Message.IndexOf("Login failed for user")
            End If
            If pos = -1 Then
                pos = ex.Message.IndexOf("A connection was successfully established With the server, but then an error occurred during the login process")
            End If
            If pos = -1 Then
                DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Shared across instances: calls counts every lookup with a connect string, databaseCalls only
    ''' those that ran the query, so their difference is the cache hits.
    ''' </summary>
    Private Shared calls As Integer = 0
    Private Shared databaseCalls As Integer = 0
    ''' <summary>
    ''' Returns the stored text for Startup, Connections, InstallDate, ProductVersion, Edition,
    ''' Uptime or CacheHitRatio, refreshing all of them together when needed; any other name gives
    ''' an empty string.
    ''' </summary>
    Public Function getServerInfo(attribute As String) As String
        Dim strReturn As String = ""
        ' Step trail sent together with an unexpected error message, showing how far the method
        ' got before it failed.
        Dim str As String = ""
        Try
            str = "Step1" & vbCrLf
            If m_connectString.Length > 0 Then

                Dim cacheString As String = m_connectString & ":getServerInfo"

                ' Clear cache entries older than 90 seconds
                If m_dictionaryCacheAge.ContainsKey(cacheString) Then
                    ' A timestamp set at time t is still fresh at t+89 seconds and is removed at
                    ' t+91 seconds.
                    If DateTime.Compare(m_dictionaryCacheAge(cacheString), Now.AddSeconds(-90)) < 0 Then
                        m_dictionaryCacheAge.Remove(cacheString)
                    End If
                End If

                calls += 1
                str += "Step2" & vbCrLf
                If Not m_dictionaryCacheAge.ContainsKey(m_connectString & ":getServerInfo") Then

                    ' openConnection swallows its own failures, so execution continues with
                    ' m_connection in whatever state it was left.
                    openConnection()
                    databaseCalls += 1
                    Dim q As New Query
                    Dim sql As String = ""
                    str += "Step3" & vbCrLf
                    Dim xEle As New XElement(XName.Get("code", ""))
                    ' Rows are read below by position (0 crdate, 1 uptime minutes, 2 Edition, 6
                    ' ProductVersion, 7 ratio, 8 NumConnections), so reordering or inserting
                    ' columns changes what each key holds. The ratio divides a counter by its
                    ' matching Base counter and yields 0 when the base is 0 or no row matches.
                    xEle.Add(New XCData(vbLf &
              "       select crdate, " & vbLf &
              "               CAST(CAST(GETDATE() - crdate AS FLOAT) * 24 * 60 AS INTEGER) AS uptimeInMinutes," & vbLf &
              "               SERVERPROPERTY('Edition') AS Edition," & vbLf &
              "               SERVERPROPERTY('EngineEdition') AS EngineEdition," & vbLf &
              "               SERVERPROPERTY('InstanceName') AS InstanceName," & vbLf &
              "               SERVERPROPERTY('MachineName') AS MachineName," & vbLf &
              "               SERVERPROPERTY('ProductVersion') AS ProductVersion," & vbLf &
              "        " & vbTab & "   ISNULL((SELECT " & vbLf &
              "        " & vbTab & vbTab & vbTab & " CASE WHEN CntrBase.cntr_value = 0" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "THEN 0" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ELSE CAST(CntrVal.cntr_value AS FLOAT) / CntrBase.cntr_value" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & "   END AS PlanCacheHitRatio" & vbLf &
              "        " & vbTab & vbTab & vbTab & "FROM sys.dm_os_performance_counters CntrVal WITH (NOLOCK) " & vbLf &
              "        " & vbTab & vbTab & vbTab & "  JOIN sys.dm_os_performance_counters CntrBase WITH (NOLOCK) " & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & "ON CntrVal.object_name = CntrBase.object_name" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & "  AND CntrVal.instance_name = CntrBase.instance_name" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & "  AND (" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & "   RTRIM(CntrVal.counter_name) + N' Base' = CntrBase.counter_name" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & "   OR (" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "   CntrVal.counter_name = N'Worktables From Cache Ratio'" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "   AND CntrBase.counter_name = N'Worktables From Cache Base'" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "  )" & vbLf &
              "        " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & ")" & vbLf &
              "        " & vbTab & vbTab & vbTab & "WHERE CntrVal.cntr_type = 537003264" & vbLf &
              "        " & vbTab & vbTab & vbTab & "and CntrVal.counter_name like 'Cache Hit Ratio%'" & vbLf &
              "        " & vbTab & vbTab & vbTab & "and CntrVal.object_name like '%:Plan Cache%'" & vbLf &
              "        " & vbTab & vbTab & vbTab & "and CntrVal.instance_name like '_Total%'" & vbLf &
              "        " & vbTab & vbTab & "), 0) as PlanCacheHitRatio," & vbLf &
              "        " & vbTab & vbTab & "(select count(1) NumDbConnections" & vbLf &
              "        " & vbTab & vbTab & "   from master.dbo.sysprocesses WITH (NOLOCK) " & vbLf &
              "        " & vbTab & vbTab & "   inner join master.dbo.sysdatabases on master.dbo.sysdatabases.dbid = master.dbo.sysprocesses.dbid" & vbLf &
              "        " & vbTab & vbTab & ") as NumConnections," & vbLf &
              "        " & vbTab & "   CONVERT(varchar,GETDATE(),108) as CounterTime," & vbLf &
              "        " & vbTab & "   (SELECT cast(createdate as datetime)" & vbLf &
              "        " & vbTab & vbTab & "  FROM sys.syslogins WITH (NOLOCK) " & vbLf &
              "        " & vbTab & vbTab & "  WHERE [sid] = 0x010100000000000512000000) AS InstallDate" & vbLf &
              "          from sys.sysdatabases WITH (NOLOCK)" & vbLf &
              "         where name = 'tempdb';   -- DatabaseHealth" & vbLf &
              "        "))
                    ' Value returns the CDATA text unchanged, so the query runs exactly as written
                    ' above.
                    sql = xEle.Value
                    str += "Step4" & vbCrLf
                    Dim cmd = New SqlClient.SqlCommand(sql, m_connection)
                    str += "Step5" & vbCrLf
                    ' If the reader is Nothing or has no row, no timestamp is stored, so the next
                    ' call queries again.
                    Dim dataReader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
                    str += "Step6" & vbCrLf

                    If Not dataReader Is Nothing Then
                        If dataReader.Read Then
                            str += "Step7" & vbCrLf
                            ' The timestamp is added before the values, so if a conversion below
                            ' throws, lookups for the next 90 seconds skip the query and return
                            ' whatever values are already stored.
                            m_dictionaryCacheAge.Add(cacheString, Now)

                            ' CStr formats the tempdb creation time with the current culture's
                            ' date format.
                            setDictionaryValue(cacheString & ":Startup", CStr(dataReader(0)))

                            str += "Step7.1" & vbCrLf
                            setDictionaryValue(cacheString & ":Connections", dataReader(8).ToString)
                            str += "Step7.2" & vbCrLf
                            setDictionaryValue(cacheString & ":InstallDate", dataReader("InstallDate").ToString)

                            str += "Step8" & vbCrLf
                            setDictionaryValue(cacheString & ":ProductVersion", dataReader(6).ToString)
                            ' Column 6 is reused, giving "Edition [Version]".
                            setDictionaryValue(cacheString & ":Edition", dataReader(2) + " [" + dataReader(6) + "]")
                            ' Uptime arrives in minutes and is converted to seconds first; for
                            ' example, 90 minutes becomes 5400 seconds.
                            setDictionaryValue(cacheString & ":Uptime", DatabaseHealthComponents.NumberFormatter.SecondsAsString(dataReader(1) * 60))
                            ' Stored as the raw division result, not scaled to a percentage.
                            setDictionaryValue(cacheString & ":CacheHitRatio", dataReader(7).ToString)
                            str += "Step9" & vbCrLf
                        End If
                        dataReader.Close()
                    End If
                End If
                str += "Step10" & vbCrLf
                ' Runs for both a cache hit and a fresh read; attribute names are case-sensitive
                ' dictionary keys.
                If m_dictionaryCache.ContainsKey(cacheString & ":" & attribute) Then
                    strReturn = m_dictionaryCache.Item(cacheString & ":" & attribute)
                End If
                str += "Step11" & vbCrLf
            End If
            str += "End ... Before Catch" & vbCrLf
        Catch ex As Exception
            ' Expected errors are matched by text and not logged: unreachable server, timeout,
            ' rejected login, dropped transport, messages containing "An item ", and denied
            ' server-state permissions. Only other errors are sent, together with the step trail.
            Dim i As Integer = ex.Message.IndexOf("The server was not found or was not accessible.")
            If i = -1 Then
                i = ex.Message.IndexOf("Timeout Expired")
            End If
            If i = -1 Then
                i = ex.Message.IndexOf("Login failed for user")
            End If
            If i = -1 Then
                i = ex.Message.IndexOf("A connection was successfully established With the server, but then an error occurred during the login process")
            End If
            'An error occurred during the login process. The process time was 26 seconds. (provider: TCP Provider, error: 0 - The semaphore timeout period has expired.)"
            If i = -1 Then
                i = ex.Message.IndexOf("A transport-level error has occurred when receiving results from the server")
            End If

            If i = -1 Then
                i = ex.Message.IndexOf("An item ")
            End If

            ' Filter out Severity 14 Errors from objects.
            If i = -1 Then
                i = ex.Message.IndexOf("VIEW SERVER STATE permission was denied")
            End If
            If i = -1 Then
                i = ex.Message.IndexOf("VIEW SERVER PERFORMANCE STATE permission was denied")
            End If

            If i = -1 Then
                str = str & "=============================" & vbCrLf & ex.Message
                DebugMessages.Send(str, DebugMessages.MessageTypes.MSG_ERROR, "DataCache.getServerInfo()", Nothing)
            End If
        End Try
        ' Empty after a failure unless an earlier read already stored the attribute.
        Return strReturn
    End Function

    ''' <summary>
    ''' Adds or overwrites, so each refresh reuses the same keys without a duplicate-key exception.
    ''' </summary>
    Private Sub setDictionaryValue(key As String, value As String)
        Try
            If m_dictionaryCache.ContainsKey(key) Then
                m_dictionaryCache.Item(key) = value
            Else
                m_dictionaryCache.Add(key, value)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

End Class
