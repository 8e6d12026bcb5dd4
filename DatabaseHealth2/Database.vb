' Wraps one SQL Server target, made of a connection-string fragment and a database name, and runs
' small queries against it. Each query builds its own unpooled connection from those two fields,
' then opens and disposes it within the call. Server facts such as name, edition, compatibility
' level and permission state are kept in SessionCachedDataValue under keys built from the database
' name and data source. A later call for the same key therefore skips the query once a value has
' been saved. The version tests instead read a cached ProductVersion under a key built from the
' parsed server name. Failures are mostly swallowed or passed to DebugMessages, and they come back
' as empty strings or zero.
Imports System.Data.SqlClient

Public Class Database
    ''' <summary>
    ''' Expected to start with "Data Source=&lt;server&gt;" followed by other ";"-separated
    ''' settings; both server-name parsers read only the first ";" segment of this value.
    ''' </summary>
    Protected dataSource As String = ""
    Protected databaseName As String = ""
    Public Sub New(ByVal dataSourceIn As String, Optional ByVal databaseNameIn As String = "")
        ' An empty name falls back to master, so a connection built from this object never names
        ' an empty database unless setDatabaseName is later called with "".
        If databaseNameIn = "" Then
            databaseNameIn = "master"
        End If
        dataSource = dataSourceIn
        databaseName = databaseNameIn
    End Sub

    'It should be noted that this does NOT return the _connectString.  We do not know what application name it was last opened as.  
    ' So each time this is returned, a new connectString is generated.
    Public Function getFullDataSourceString() As String
        ' Example: dataSource "Data Source=srv;Integrated Security=SSPI" with database "Sales"
        ' yields that text plus a fixed App name and ";database=Sales"; the execute methods then
        ' append ";Pooling=false;" to it.
        Return dataSource & ";App=Database Health Monitor;database=" & databaseName
    End Function

    Public Function getDataSource() As String
        Return dataSource

    End Function
    Public Function getDatabaseName() As String
        Return databaseName
    End Function
    ''' <summary>
    ''' The cache keys used by getServerName, getEdition, getCompatibilityLevel and
    ''' CheckServerStatePermission include the database name, so values cached under the old name
    ''' are not reused after a change.
    ''' </summary>
    Public Sub setDatabaseName(ByVal name As String)
        Me.databaseName = name

    End Sub

    ''' <summary>
    ''' Two objects are equal only when both the data source text and the database name match, so
    ''' the same server with another database compares unequal; with And, both comparisons are
    ''' evaluated.
    ''' </summary>
    Public Shared Operator =(ByVal d1 As Database, ByVal d2 As Database) As Boolean
        Dim returnValue As Boolean = False
        If (d1.dataSource = d2.dataSource And d1.databaseName = d2.databaseName) Then
            returnValue = True
        End If
        Return (returnValue)
    End Operator
    ''' <summary>
    ''' Exact inverse of the = operator, using the same two-field test.
    ''' </summary>
    Public Shared Operator <>(ByVal d1 As Database, ByVal d2 As Database) As Boolean
        Dim returnValue As Boolean = True
        If (d1.dataSource = d2.dataSource And d1.databaseName = d2.databaseName) Then
            returnValue = False
        End If
        Return (returnValue)
    End Operator

    'This is only used for running the Historic Repository setup.  
    Public Sub ExecuteNonQueryNoTryCatch(ByVal tsql As String, Optional ByVal timeoutSeconds As Integer = 30)
        'this is called by the all tables analysis class, but it is already inside a reconnect/retry loop so this function should not be wrapped in a reconnect/retry loop.

        Using connection As SqlConnection = New SqlConnection(getFullDataSourceString & ";Pooling=false;")
        Dim command As New SqlCommand(tsql)
        command.CommandTimeout = timeoutSeconds

        command.Connection = connection
        ' Open and execute errors are not caught here, so they propagate to the caller; Using
        ' still disposes the connection when an exception is thrown.
        connection.Open()
        command.ExecuteNonQuery()
        command.Connection.Close()
        connection.Close()
        End Using

    End Sub

    Public Sub ExecuteNonQuery(ByVal tsql As String, Optional ByVal timeoutSeconds As Integer = 30)
        'this is called by the all tables analysis class, but it is already inside a reconnect/retry loop so this function should not be wrapped in a reconnect/retry loop.
        Try
            ' Same steps as ExecuteNonQueryNoTryCatch, but a failure goes to DebugMessages.Send at
            ' level 9, which drops reconnect-type texts and otherwise may post a report. The
            ' caller cannot tell that the command failed.
            Using connection As SqlConnection = New SqlConnection(getFullDataSourceString & ";Pooling=false;")
            Dim command As New SqlCommand(tsql)
            command.CommandTimeout = timeoutSeconds

            command.Connection = connection
            connection.Open()
            command.ExecuteNonQuery()
            command.Connection.Close()
            connection.Close()
            End Using


        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)

        End Try

    End Sub

    Function getServerNameFromConnectString() As String
        'connectString is presumed to be in the format "Data Source=<server name>;Integrated Security=SSPI"
        'example: "Data Source=MYSERVER\SQLEXPRESS;Application Name=Database Health Monitor;Integrated Security=SSPI"
        'We can add additional parameters to the connection string like this: "Data Source=localhost;Integrated Security=SSPI;Application Name=Database Health Monitor".

        'With this code we should first split the string by ";" and then by "=".  The second item returned by doing the split-by-"=" is the string we are looking for.
        Dim ServerName As String = ""
        Try

            ' Trace: "Data Source=srv\SQLEXPRESS;Integrated Security=SSPI" splits on ";" to "Data
            ' Source=srv\SQLEXPRESS", and that splits on "=" to give "srv\SQLEXPRESS".
            Dim splitValues As String() = Split(dataSource, ";")
            If splitValues.Length > 0 Then
                Dim splitServerName As String() = Split(splitValues(0), "=")
                ' A first segment with no "=" yields one item, so the result stays "". For "A=b=c"
                ' only "b" is returned, because just the second split item is taken.
                If splitServerName.Length > 1 Then
                    ServerName = splitServerName(1)
                End If
            End If
        Catch ex As Exception
            DebugMessages.Send("Error in getServerNameFromConnectString   " + ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try
        Return ServerName
    End Function

    Function getServerNameFromConnectStringWithoutPortNumber() As String
        Dim serverName As String = ""
        Try
            Dim splitValues As String() = Split(dataSource, ";")
            If splitValues.Length > 0 Then
                Dim splitServerName As String() = Split(splitValues(0), "=")
                If splitServerName.Length > 1 Then
                    serverName = splitServerName(1)
                End If
            End If
            ' Trace: for "host,1433", InStr (1-based) finds the comma at 5, and Left takes 4
            ' characters, giving "host"; a name with no comma is returned unchanged.
            If InStr(serverName, ",") > 0 Then
                serverName = Left(serverName, InStr(serverName, ",") - 1)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try
        Return serverName


    End Function

    Function getServerName() As String
        Dim ServerName As String = ""

        Try
            ' The key is database name, ".", data source, with no "Key" prefix, unlike getEdition
            ' and getCompatibilityLevel.
            Dim KeyName As String = getDatabaseName() & "." & getDataSource()
            Dim value As String = SessionCachedDataValue.getSetting("ServerName", KeyName)
            ' An empty cached value counts as not cached, so the query runs again on each call
            ' until a non-empty name has been saved.
            If value.Length > 0 Then
                ServerName = value
            Else
                Using Connection As SqlConnection = New SqlConnection(dataSource & ";App=Database Health Monitor;database=" & databaseName & ";Pooling=false;")
                Connection.Open()
                Dim Command As New SqlCommand("select @@SERVERNAME; -- DatabaseHealth", Connection)
                Dim cmd As New Query
                Dim reader As SqlDataReader = cmd.WrapExecuteReader(Command, 90)
                If reader.Read Then
                    ' The setting is saved only when a row was read; any exception, including a
                    ' failed open, is swallowed, and "" is returned.
                    ServerName = reader(0)
                    SessionCachedDataValue.saveSetting("ServerName", ServerName.ToString, KeyName)
                End If
                reader.Close()
                Connection.Close()
                End Using
            End If

        Catch exp As Exception
        End Try
        Return ServerName

    End Function

    Function IsExpress() As Boolean
        Dim returnValue As Boolean = False
        ' Reads Edition under "Server." plus the parsed server name, not under getEdition's key;
        ' if nothing is cached there, IndexOf finds no "Express" and the result is False.
        Dim edition As String = SessionCachedDataValue.getSetting("Edition", "Server." + getServerNameFromConnectString())

        If edition.IndexOf("Express") > -1 Then
            returnValue = True
        End If

        Return returnValue

    End Function
    Function IsSqlServer2005orOlder() As Boolean
        Dim returnValue As Boolean = True
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        ' Keeps the text before the first dot as the major version, e.g. "13.0.5026.0" gives "13".
        ' This requires the cached value to contain a dot, and nothing here guards that.
        version = version.Substring(0, version.IndexOf("."))

        If CInt(version) > 9 Then
            returnValue = False
        End If
        Return returnValue

    End Function

    Function IsSqlServer2008orOlder() As Boolean
        Dim returnValue As Boolean = True
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))

        ' Trace: "10.50.2500.0" has major 10, which is not > 10, so the first four characters
        ' "10.5" are checked and the result becomes False. "10.0.1600.22" gives "10.0" and stays
        ' True, and major 11 or higher is False at once.
        If CInt(version) > 10 Then
            returnValue = False
        Else
            version = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
            version = version.Substring(0, 4)
            If version = "10.5" Then
                returnValue = False
            End If
        End If
        Return returnValue

    End Function

    Function IsSqlServer2008R2orOlder() As Boolean
        Dim returnValue As Boolean = True
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))
        ' Unlike IsSqlServer2008orOlder there is no "10.5" check, so both 10.0 and 10.50 versions
        ' return True and major 11 or higher returns False.
        If CInt(version) > 10 Then
            returnValue = False
        End If
        Return returnValue
    End Function

    Function IsSqlServer2008orNewer() As Boolean
        Dim returnValue As Boolean = False
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))
        ' These "orNewer" tests differ only in threshold: major >= 10, 12, 13, 14 or 15. For
        ' example, "14.0.1000.169" passes the 10, 12, 13 and 14 checks but not 15.
        If CInt(version) >= 10 Then
            returnValue = True
        End If
        Return returnValue
    End Function

    Function IsSqlServer2014orNewer() As Boolean
        Dim returnValue As Boolean = False
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))
        If CInt(version) >= 12 Then
            returnValue = True
        End If
        Return returnValue
    End Function


    Function IsSqlServer2016orNewer() As Boolean
        Dim returnValue As Boolean = False
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))
        If CInt(version) >= 13 Then
            returnValue = True
        End If
        Return returnValue
    End Function

    Function IsSqlServer2017orNewer() As Boolean
        Dim returnValue As Boolean = False
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))
        If CInt(version) >= 14 Then
            returnValue = True
        End If
        Return returnValue
    End Function

    Function IsSqlServer2019orNewer() As Boolean
        Dim returnValue As Boolean = False
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())
        version = version.Substring(0, version.IndexOf("."))
        If CInt(version) >= 15 Then
            returnValue = True
        End If
        Return returnValue
    End Function
    Function IsSqlServer2008R2RTM() As Boolean
        Dim returnValue As Boolean = False
        Dim version As String = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())

        version = SessionCachedDataValue.getSetting("ProductVersion", "Server." + getServerNameFromConnectString())


        ' Trace: "10.50.1600.1" starts with "10.50", and characters 6 to 9 are "1600", which is <
        ' 2500, so the result is True. "10.50.2500.0" gives False. This assumes a four-digit build
        ' after the second dot.
        If version.Substring(0, 5) = "10.50" Then
            If CInt(version.Substring(6, 4)) < 2500 Then
                returnValue = True
            End If
        End If
        Return returnValue
    End Function


    Function getEdition() As String
        Dim Edition As String = ""

        Try
            ' Cache key is "Key" followed by database name, ".", data source; the Edition value
            ' stored here is separate from the "Server."-keyed Edition that IsExpress reads.
            Dim KeyName As String = "Key" + getDatabaseName() & "." & getDataSource
            Dim value As String = SessionCachedDataValue.getSetting("Edition", KeyName)
            If value.Length > 0 Then
                Edition = value
            Else
                Using Connection As SqlConnection = New SqlConnection(dataSource & ";App=Database Health Monitor;database=" & databaseName & ";Pooling=false;")
                Connection.Open()
                Dim tsql As String = "SELECT SERVERPROPERTY('Edition') AS Edition; -- DatabaseHealth"
                Dim Command As New SqlCommand(tsql, Connection)
                Dim cmd As New Query
                Dim reader As SqlDataReader = cmd.WrapExecuteReader(Command, 90)
                If reader.Read Then
                    Edition = reader(0)
                    SessionCachedDataValue.saveSetting("Edition", Edition.ToString, KeyName)
                End If

                reader.Close()
                Connection.Close()
                End Using
            End If

        Catch exp As Exception


        End Try
        Return Edition

    End Function

    Function getCompatibilityLevel() As Integer
        Dim CompatibilityLevel As Integer = 0

        Try
            Dim KeyName As String = "Key" + getDatabaseName() & "." & getDataSource
            Dim value As String = SessionCachedDataValue.getSetting("CompatibilityLevel", KeyName)
            If value.Length > 0 Then
                ' The cached value is stored as text and turned back into an Integer with CInt; 0
                ' is returned when there is no row or when any step fails.
                CompatibilityLevel = CInt(value)
            Else
                Using Connection As SqlConnection = New SqlConnection(dataSource & ";App=Database Health Monitor;database=" & databaseName & ";Pooling=false;")
                Connection.Open()
                Dim tsql As String = "SELECT [compatibility_level] FROM sys.databases WHERE name = @dbName; -- DatabaseHealth"
                Dim Command As New SqlCommand(tsql, Connection)
                Dim cmd As New Query
                ' The database name is passed as the @dbName parameter rather than spliced into
                ' the SQL, so names containing quotes still match their sys.databases row.
                cmd.setQueryParamVarchar(Command, "@dbName", databaseName)
                Dim reader As SqlDataReader = cmd.WrapExecuteReader(Command, 90)
                If reader.Read Then
                    CompatibilityLevel = reader(0)
                    SessionCachedDataValue.saveSetting("CompatibilityLevel", CompatibilityLevel.ToString, KeyName)
                End If

                reader.Close()
                Connection.Close()
                End Using
            End If

        Catch exp As Exception

        End Try
        Return CompatibilityLevel


    End Function


    Sub killSpid(ByVal spid As Integer)
        Try
            ' spid is an Integer, so the KILL text can hold only digits and an optional minus
            ' sign.
            Dim tsql As String = "KILL " + spid.ToString
            Using Connection As SqlConnection = New SqlConnection(dataSource & ";App=Database Health Monitor;database=" & databaseName & ";Pooling=false;")
            Dim Command As New SqlCommand(tsql)


            Command.Connection = Connection
            Connection.Open()
            ' In ADO.NET a CommandTimeout of 0 means no time limit, so this call waits as long as
            ' the KILL statement takes.
            Command.CommandTimeout = 0
            Command.ExecuteNonQuery()
            Command.Connection.Close()
            Connection.Close()
            End Using
        Catch exp As Exception
            DebugMessages.Send(exp.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try

    End Sub

    Function getHistoricMonitoringName() As String
        Dim Name As String = ""

        Try
            Using Connection As SqlConnection = New SqlConnection(dataSource & ";App=Database Health Monitor;database=" & databaseName & ";Pooling=false;")
            Connection.Open()
            ' Returns the instance name only when the history database's instanceMonitor table has
            ' a row for this server's own @@SERVERNAME. A missing row, or an error such as that
            ' database not existing here, yields "". Nothing is cached.
            Dim tsql As String = "SELECT InstanceName FROM [DBHealthHistory].[dbo].[instanceMonitor] WHERE [InstanceName] = @@SERVERNAME; -- DatabaseHealth"
            Dim Command As New SqlCommand(tsql, Connection)
            Dim cmd As New Query
            Dim reader As SqlDataReader = cmd.WrapExecuteReader(Command, 90)
            If reader.Read Then
                Name = reader(0)
            End If
            reader.Close()
            Connection.Close()
            End Using

        Catch exp As Exception


        End Try
        Return Name
    End Function

    Function CheckServerStatePermission() As String
        Dim serverpermission As String = ""

        Try
            Dim KeyName As String = getDatabaseName() & "." & getDataSource
            Dim value As String = SessionCachedDataValue.getSetting("ServerStatePermission", KeyName)
            If value.Length > 0 Then
                serverpermission = value
            Else
                Using Connection As SqlConnection = New SqlConnection(dataSource & ";App=Database Health Monitor;database=" & databaseName & ";Pooling=false;")
                Connection.Open()
                ' The count is non-zero if the login holds either of the two view-state
                ' permissions.
                Dim Command As New SqlCommand("SELECT count(*) FROM sys.fn_my_permissions(NULL, 'server') " + vbCrLf +
                                              "WHERE permission_name = N'VIEW SERVER STATE' OR permission_name = N'VIEW SERVER PERFORMANCE STATE';", Connection)
                Dim cmd As New Query
                Dim reader As SqlDataReader = cmd.WrapExecuteReader(Command, 90)

                If reader.Read Then
                    serverpermission = reader(0)
                    ' The count is read into a String and compared to 0 through Visual Basic
                    ' conversion. Both outcomes are cached as the non-empty text "True" or
                    ' "False", so later calls never query again for this key.
                    If serverpermission = 0 Then
                        SessionCachedDataValue.saveSetting("ServerStatePermission", "False", KeyName)
                        serverpermission = "False"
                    Else
                        SessionCachedDataValue.saveSetting("ServerStatePermission", "True", KeyName)
                        serverpermission = "True"
                    End If
                    'serverpermission = 0 means no server state permission
                    'serverpermission = 1 means server state permission
                End If
                reader.Close()
                Connection.Close()
                End Using
            End If

        Catch exp As Exception
        End Try
        ' "" means the check failed or returned no row, which callers must tell apart from
        ' "False".
        Return serverpermission

    End Function

End Class
