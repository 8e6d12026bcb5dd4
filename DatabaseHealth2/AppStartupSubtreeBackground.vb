' Runs the startup probe for one server on a BackgroundWorker thread. DoSubtree opens a
' master-database connection from m_connectString and then calls the version, memory, plan cache,
' server info and active query steps in that order. Each step sends its results to the receiving
' side as CurrentState objects through ReportProgress. The version step must come first, because
' it fills m_majorVersion and m_minorVersion, which the memory and plan cache steps use to choose
' their queries. The direct SQL steps share the connection field, server info reads through
' m_dataCache, and every step checks for cancellation and sets e.Cancel so the worker ends as
' cancelled.
Imports DatabaseHealthComponents

Public Class AppStartupSubtreeBackground

    ''' <summary>
    ''' Set only by getServerVersionDetails; if that step fails or returns no row it stays 0, which
    ''' sends the memory and plan cache steps to their older-server queries.
    ''' </summary>
    Dim m_majorVersion As Integer
    Dim m_minorVersion As Integer
    ''' <summary>
    ''' Replaced in DoSubtree by a connection built from m_connectString; the version, memory, plan
    ''' cache and active query steps all run their commands on it.
    ''' </summary>
    Dim connection As New SqlClient.SqlConnection
    Private m_dataCache As New DataCache()
    ''' <summary>
    ''' Must be set before the worker starts; when it is empty DoSubtree does nothing and reports
    ''' nothing.
    ''' </summary>
    Public m_connectString As String = ""

    ''' <summary>
    ''' Every ReportProgress call here passes 0 as the percent, so the receiver tells messages apart
    ''' only by the action string in the CurrentState payload.
    ''' </summary>
    Public Sub DoSubtree(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If m_connectString.Length > 0 Then

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Dim state As New CurrentState
                ' StartConnecting is sent before the open attempt, so the receiver can show the
                ' server as connecting while Open may wait up to the 5 second timeout.
                state.action = "StartConnecting"
                state.connectString = m_connectString

                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                Else
                    worker.ReportProgress(0, state)
                End If
            End If

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Try
                    Threading.Thread.Sleep(1)
                    ' The appended keys name the application, select the master database, limit
                    ' the connect wait to 5 seconds and turn pooling off, so Close really ends the
                    ' session.
                    connection = New SqlClient.SqlConnection(m_connectString & _
                        ";App=Database Health Monitor;database=master;Connection Timeout=5;Pooling=false;")
                    Threading.Thread.Sleep(1)
                    connection.Open()
                    Threading.Thread.Sleep(1)
                    ' The cache is handed the connect string only after Open succeeds, so when the
                    ' open fails the cache is not pointed at this server.
                    m_dataCache.setConnectString(m_connectString)

                    ' Worker status is calling out separately, since these connection alerts appear first when loading a server
                    ' hence the immediate call.

                    Dim state As New CurrentState
                    state.action = "ConnectionComplete"
                    state.connectString = m_connectString

                    If worker.CancellationPending Then
                        e.Cancel = True
                        connection.Close()
                        Exit Sub
                    Else
                        worker.ReportProgress(0, state)
                    End If

                Catch ex As Exception

                    ' Any exception from building or opening the connection lands here and is
                    ' reported as ConnectionFailed; the later steps below are still attempted.
                    Dim state As New CurrentState
                    state.action = "ConnectionFailed"
                    state.connectString = m_connectString

                    If worker.CancellationPending Then
                        e.Cancel = True
                        connection.Close()
                        Exit Sub
                    Else
                        worker.ReportProgress(0, state)
                    End If
                End Try
            End If


            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Threading.Thread.Sleep(1)
                getServerVersionDetails(worker, e)
            End If

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Threading.Thread.Sleep(1)
                getServerMemoryAndAvailable(worker, e)
            End If

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Threading.Thread.Sleep(1)
                getPlanCacheSize(worker, e)
            End If

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Threading.Thread.Sleep(1)
                getServerInfo(worker, e)
            End If

            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Threading.Thread.Sleep(1)
                getActiveQueryCount(worker, e)
            End If

            ' Reached even when a step above set e.Cancel, so both the cache connection and the
            ' direct one are closed; only the Exit Sub paths earlier skip this.
            Threading.Thread.Sleep(1)
            m_dataCache.closeConnection()
            connection.Close()
        End If
    End Sub

    Private Function checkServerLicensing(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As String
        Return ""
    End Function

    ''' <summary>
    ''' Reads each value from m_dataCache by key and prefixes a label, except ProductVersion and
    ''' Edition, which are sent bare. Only a permission-denied exception is reported; any other
    ''' exception ends the method quietly, and the values after the failing one are not sent.
    ''' </summary>
    Private Sub getServerInfo(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            reportStartupProgress(worker, e, "StartupInstallDate", "Install Date: " & m_dataCache.getServerInfo("InstallDate"))
            reportStartupProgress(worker, e, "ProductVersion", m_dataCache.getServerInfo("ProductVersion"))
            reportStartupProgress(worker, e, "StartupConnections", "Connections: " & m_dataCache.getServerInfo("Connections"))
            reportStartupProgress(worker, e, "StartupLastStartup", "Last Startup: " & m_dataCache.getServerInfo("Startup"))
            reportStartupProgress(worker, e, "StartupEdition", m_dataCache.getServerInfo("Edition"))
            reportStartupProgress(worker, e, "StartupUptime", "Uptime: " & m_dataCache.getServerInfo("Uptime"))

            ' Example: a ratio of 0.987 is sent as "98.7%". A ratio of 0 or below sends nothing,
            ' and a value that cannot convert to Double throws into the Catch below.
            Dim ratio As Double = CType(m_dataCache.getServerInfo("CacheHitRatio"), Double)
            If ratio > 0.0 Then
                reportStartupProgress(worker, e, "StartupPlanCacheHitRatio", "Plan Cache Hit Ratio: " & Format(ratio * 100.0, "0.0") & "%")
            End If

        Catch x As Exception
            ' Only the permission-denied message is passed on as StartupNotEnoughPermissions; the
            ' other steps in this class follow the same rule.
            If x.Message.IndexOf("The user does not have permission to perform this action.") <> -1 Then
                reportStartupProgress(worker, e, "StartupNotEnoughPermissions", x.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' On major version 10 and above it reads sys.dm_os_sys_memory and reports both total and
    ''' available memory; below 10, including the default 0, it reports only total memory from
    ''' xp_msver.
    ''' </summary>
    Private Sub getServerMemoryAndAvailable(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            Dim q As New Query

            Dim cmdText As String = ""
            If m_majorVersion >= 10 Then
                ' Multiplying by 10 before the integer divisions keeps one decimal place:
                ' 8,000,000 KB × 10 = 80,000,000, / 1024 = 78,125, / 1024 = 76, / 10.0 = 7.6 GB.
                Dim sCommand As XElement = _
                    <code><![CDATA[
SELECT CAST( total_physical_memory_kb * 10 / 1024 / 1024 / 10.0  AS DECIMAL(18,1)) AS Total_Memory_GB, 
       CAST( available_physical_memory_kb * 10 / 1024 / 1024 / 10.0 AS DECIMAL(18,1)) AS Available_Memory_GB
  FROM sys.dm_os_sys_memory; --DatabaseHealth
]]></code>
                cmdText = sCommand.Value

                Dim cmd As New SqlClient.SqlCommand(cmdText, connection)

                Dim reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)

                If reader.Read Then
                    reportStartupProgress(worker, e, "StartupTotalMemory", "Total Memory: " & reader(0).ToString() & "GB")
                    reportStartupProgress(worker, e, "StartupAvailableMemory", "Available: " & reader(1).ToString() & "GB")
                End If
                reader.Close()
            Else
                ' Captures the xp_msver result set in a table variable and returns the
                ' PhysicalMemory row's Internal_Value divided by 1024 as an integer division, so
                ' the GB figure is truncated.
                Dim sCommand As XElement = _
                    <code><![CDATA[
DECLARE @SVer as table (ID int,  Name  sysname, Internal_Value int, Value nvarchar(512));
INSERT @SVer exec master.dbo.xp_msver;
                
SELECT Internal_Value / 1024
FROM @SVer
WHERE Name = 'PhysicalMemory'; --DatabaseHealth
]]></code>
                cmdText = sCommand.Value
                Dim cmd As New SqlClient.SqlCommand(cmdText, connection)
                Dim reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
                If reader IsNot Nothing Then
                    If reader.Read Then
                        reportStartupProgress(worker, e, "StartupTotalMemory", "Total Memory: " & reader(0).ToString() & "GB")
                    End If
                    reader.Close()
                End If
            End If

        Catch x As Exception
            If x.Message.IndexOf("The user does not have permission to perform this action.") <> -1 Then
                reportStartupProgress(worker, e, "StartupNotEnoughPermissions", x.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' From major version 11 it sums pages_kb; earlier versions sum single_pages_kb plus
    ''' multi_pages_kb. Both forms total the memory clerk named in the query and return KB.
    ''' </summary>
    Private Sub getPlanCacheSize(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            Dim q As New Query
            Dim cmdText As String = ""

            If m_majorVersion >= 11 Then
                cmdText = "select sum(pages_kb) KBUsed from sys.dm_os_memory_clerks where name = 'SQL PLans' group by name;"
            Else
                cmdText = "select SUM(single_pages_kb + multi_pages_kb) KBUsed from sys.dm_os_memory_clerks where name = 'SQL PLans' group by name;"
            End If
            Dim cmd As New SqlClient.SqlCommand(cmdText, connection)
            Dim reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
            If reader IsNot Nothing Then
                If reader.Read Then
                    ' KB times 1024 gives the bytes for BytesAsString: 2,048 KB becomes 2,097,152
                    ' bytes.
                    reportStartupProgress(worker, e, "StartupPlanCacheSize", "Plan Cache Size: " & NumberFormatter.BytesAsString(reader(0) * 1024))
                End If
                reader.Close()
            End If
        Catch x As Exception
            If x.Message.IndexOf("The user does not have permission to perform this action.") <> -1 Then
                reportStartupProgress(worker, e, "StartupNotEnoughPermissions", x.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for its ProductVersion, splits it at the dots, and returns a release name
    ''' together with the major and minor numbers. It must run before the memory and plan cache
    ''' steps, because the version fields it sets decide their queries.
    ''' </summary>
    Private Sub getServerVersionDetails(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            ' The recursive CTE yields one row for each dot-separated part, numbered in order,
            ' with the last part taking the rest of the string because its endPos is 0. Chunk 1 is
            ' the major number and chunk 2 the minor. If no known major and minor pair matches,
            ' @versionString keeps the raw version text, and that text is what gets reported.
            Dim sCommand As XElement = _
                  <code><![CDATA[
DECLARE @versionString as NVARCHAR(30);
SET @versionString = '';

SELECT @versionString = CAST(SERVERPROPERTY('ProductVersion') as NVARCHAR(30));

DECLARE @versionSplit TABLE(
versionNumber INTEGER,
chunk INTEGER);

;WITH versionCTE AS
(
    SELECT @versionString as fullVersion, 0 as startPos, CHARINDEX('.', @versionString) as endPos
 UNION ALL
    SELECT @versionString as fullVersion, endPos + 1 as startPos, CHARINDEX('.', @versionString, endPos + 1) as endPos 
     FROM versionCTE
	WHERE endPos > 0
),
versionBreakerCTE AS
(
SELECT SUBSTRING(@versionString, startPos, case when endPos - startPos < 0 then len(@versionString) else endPos - startPos end ) as versionNum, 
    row_number() OVER ( order by startPos) as chunk
  FROM versionCTE
)
INSERT INTO @versionSplit
SELECT * 
FROM versionBreakerCTE;

DECLARE @knownVersions TABLE(
major INTEGER,
minor INTEGER,
revision INTEGER,
textName NVARCHAR(100));

INSERT INTO @knownVersions VALUES ('16', '0', '', 'SQL Server 2022');
INSERT INTO @knownVersions VALUES ('15', '0', '', 'SQL Server 2019');
INSERT INTO @knownVersions VALUES ('14', '0', '', 'SQL Server 2017');
INSERT INTO @knownVersions VALUES ('13', '0', '', 'SQL Server 2016');
INSERT INTO @knownVersions VALUES ('12', '0', '', 'SQL Server 2014');
INSERT INTO @knownVersions VALUES ('11', '0', '', 'SQL Server 2012');
INSERT INTO @knownVersions VALUES ('10', '50', '', 'SQL Server 2008R2');
INSERT INTO @knownVersions VALUES ('10', '0', '', 'SQL Server 2008');
INSERT INTO @knownVersions VALUES ('9', '0', '', 'SQL Server 2005');
INSERT INTO @knownVersions VALUES ('8', '0', '', 'SQL Server 2000');

SELECT @versionString = textName
  FROM @knownVersions 
 WHERE major = (SELECT versionNumber FROM @versionSplit WHERE chunk = 1)
   AND minor = (SELECT versionNumber FROM @versionSplit WHERE chunk = 2)


select @versionString, 
       (SELECT versionNumber FROM @versionSplit WHERE chunk = 1) as Major, 
	  (SELECT versionNumber FROM @versionSplit WHERE chunk = 2) as Minor;
]]></code>

            Dim cmdText As String = sCommand.Value
            Dim cmd As New SqlClient.SqlCommand(cmdText, connection)
            Dim q As New Query
            Dim reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
            If reader IsNot Nothing Then
                If reader.Read Then
                    ' Columns 1 and 2 are Major and Minor. Column 0 is the release name, or the
                    ' raw version text when no pair matched.
                    m_majorVersion = CType(reader(1), Integer)
                    m_minorVersion = CType(reader(2), Integer)
                    reportStartupProgress(worker, e, "SqlVersionName", reader(0).ToString())
                End If
                reader.Close()
            End If
        Catch x As Exception
            If x.Message.IndexOf("The user does not have permission to perform this action.") <> -1 Then
                reportStartupProgress(worker, e, "StartupNotEnoughPermissions", x.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds one CurrentState and sends it. When cancellation is pending, the message is dropped
    ''' and e.Cancel is set instead.
    ''' </summary>
    Private Sub reportStartupProgress(ByVal worker As System.ComponentModel.BackgroundWorker, _
                                 ByVal e As System.ComponentModel.DoWorkEventArgs, _
                                 ByVal action As String, _
                                 ByVal dataString As String, _
                                 Optional ByVal secondParam As String = "")
        Dim state As New CurrentState
        state.action = action
        state.dataString = dataString
        state.secondParam = secondParam
        state.connectString = m_connectString
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        Else
            worker.ReportProgress(0, state)
        End If
    End Sub


    ''' <summary>
    ''' Snapshots user requests, waits one second on the server, then counts the user requests whose
    ''' session's last request start matches the request start time, leaving out this connection's
    ''' own session. The count is sent as ActiveQueries, and the 90 second timeout covers the one
    ''' second wait.
    ''' </summary>
    Private Sub getActiveQueryCount(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            Dim sCommand As XElement = _
            <code><![CDATA[
DECLARE @OpenQueries TABLE (cpu_time INT, logical_reads INT, session_id INT)
INSERT INTO @OpenQueries(cpu_time, logical_reads, session_id)
select r.cpu_time ,r.logical_reads, r.session_id
from sys.dm_exec_sessions as s inner join sys.dm_exec_requests as r
on s.session_id =r.session_id and s.last_request_start_time=r.start_time
where is_user_process = 1
and s.session_id <> @@SPID
waitfor delay '00:00:01'
select count(1) as Active
from sys.dm_exec_sessions as s inner join sys.dm_exec_requests as r
on s.session_id =r.session_id and s.last_request_start_time=r.start_time
left join @OpenQueries as t on t.session_id=s.session_id
CROSS APPLY sys.dm_exec_sql_text(r.sql_handle) h
where is_user_process = 1
and s.session_id <> @@SPID; -- DatabaseHealth 
]]></code>
            Dim cmdText As String = sCommand.Value

            Dim cmd As New SqlClient.SqlCommand(cmdText, connection)
            Dim q As New Query
            Dim reader As SqlClient.SqlDataReader = q.WrapExecuteReader(cmd, 90)
            If reader IsNot Nothing Then
                If reader.Read Then
                    Dim state As New CurrentState
                    state.action = "ActiveQueries"
                    state.dataString = reader(0).ToString()
                    state.connectString = m_connectString
                    If worker.CancellationPending Then
                        e.Cancel = True
                        ' Closing here does not stop DoSubtree from reaching its final Close, and
                        ' calling Close on an already closed SqlConnection does not throw.
                        connection.Close()
                        Exit Sub
                    Else
                        worker.ReportProgress(0, state)
                    End If
                End If
                reader.Close()
            End If
        Catch x As Exception
            If x.Message.IndexOf("The user does not have permission to perform this action.") <> -1 Then
                reportStartupProgress(worker, e, "StartupNotEnoughPermissions", x.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Progress payload for ReportProgress. action selects what it means, dataString and
    ''' secondParam carry the text, and connectString shows which server it came from.
    ''' </summary>
    Public Class CurrentState
        Public action As String
        Public connectString As String
        Public dataString As String
        Public secondParam As String
    End Class

End Class
