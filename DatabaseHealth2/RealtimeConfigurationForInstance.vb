Imports System.ComponentModel
Imports System.Data.SqlClient
''' <summary>
''' User control that shows configuration facts for one server instance: a BackgroundWorker runs a
''' single query off the UI thread, and each value comes back as a typed progress message that is
''' written into a matching label.
''' </summary>
Public Class RealtimeConfigurationForInstance
    ' update status of object that shows the server name and the server properites
    Dim worker As New BackgroundWorker()

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Wires the three worker events and starts the background run with a
    ''' RealtimeConfigurationForInstance_BackgroundWorker that carries the connection string.
    ''' Handlers are added on every call, so each call adds another set to the same worker field.
    ''' </summary>
    Public Sub StartThreadBackgroundWorker(ByVal connectString As String)
        'indicate whether the background worker can report progress
        'this will update the thread, so the user interface can update
        Try
            With worker
                ' Progress reporting must be on, because every result reaches the UI only through
                ' ReportProgress and Background_ProgressChanged. Without it, reportProgress calls
                ' would fail.
                .WorkerReportsProgress = True

                'indicate the background worker supports cancellation
                .WorkerSupportsCancellation = True

                'specify the method to run when doing work in the background
                'this is the method that executes in the background thread
                AddHandler .DoWork, AddressOf Background_DoWork

                'specify the method to run when the progress of the background
                'worker changes
                'this method is invoked in the main UI thread, so it 
                'allows updating the UI thread with its progress
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged

                'specify the method to execute once the background worker
                'performs a run worker completed or cancel run worker
                'is completed
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
                'run the worker in the background

                Dim args As New RealtimeConfigurationForInstance_BackgroundWorker()
                ' Appends an application name to the connection string so the sessions this
                ' control opens can be picked out on the server.
                args.m_connectString = connectString + ";App=Database Health Monitor"
                ' RunWorkerAsync raises InvalidOperationException if the worker is still busy. The
                ' catch below logs it, so a second start during a run does nothing visible.
                .RunWorkerAsync(args)
            End With
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    Private Sub Background_RunWorkerCompleted(ByVal sender As Object, _
        ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Reads the refresh interval in seconds from the settings file, default "5", and returns it in
    ''' milliseconds. For example, "5" gives 5 * 1000 = 5000. If reading or converting throws, the
    ''' error is logged and 0 is returned.
    ''' </summary>
    Private Function getRefreshInterval() As Integer

        Dim theInterval As Integer = 0

        Try
            Dim settings As New MyXmlSettingsFile
            Dim refreshInterval = settings.GetValue("ServerRefreshInterval", "5")
            Dim conv As New StringHelper
            theInterval = conv.NumbersOnlyAsInt32(refreshInterval) * 1000

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
        Return theInterval
    End Function
    Private Sub Background_DoWork(ByVal sender As Object, _
        ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try

            ' This local shadows the class field. It is the worker passed as sender, and its
            ' CancellationPending is checked inside Update.
            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            Dim args As RealtimeConfigurationForInstance_BackgroundWorker = CType(e.Argument, RealtimeConfigurationForInstance_BackgroundWorker)
            ' The interval is set on the argument object before DoBackground runs, so it is in
            ' place for the whole background pass. It is read here on the worker thread, not the
            ' UI thread.
            args.m_refreshInterval = getRefreshInterval()
            args.DoBackground(worker, e)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread, so labels can be set directly. The type string chosen in Update
    ''' selects the label, and those strings must match exactly; an unknown type falls through the
    ''' Select and changes nothing.
    ''' </summary>
    Private Sub Background_ProgressChanged(ByVal sender As Object, _
           ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            ' UserState must be a CurrentState. Any other object makes the cast throw, and the
            ' error is only logged.
            Dim state As BackgroundWorkerBaseClass.CurrentState = CType(e.UserState, BackgroundWorkerBaseClass.CurrentState)

            Select Case state.type

                Case "PermissionsIssue"
                    ' A permission error has no label of its own, so the message takes the place
                    ' of the server and OS text.
                    ServerAndOSLabel.Text = state.outputString1

                Case "PhysicalCPU"
                    PhysicalCPULabel.Text = "Physical CPUs: " & state.outputString1

                Case "LogicalCPU"
                    LogicalCPULabel.Text = "Logical CPUs: " & state.outputString1

                Case "StartTime"
                    StartTimeLabel.Text = "SQL Server Start Time: " + state.outputString1

                Case "InstallDate"
                    Dim date1 As String = state.outputString1
                    ' Keeps only the text before the first space, dropping a time part. A value
                    ' with no space, or one starting with a space (IndexOf = 0), is shown
                    ' unchanged.
                    If date1.IndexOf(" ") > 0 Then
                        date1 = date1.Substring(0, date1.IndexOf(" ")) ' remove the time stuff
                    End If
                    InstallDateLabel.Text = "SQL Server Install Date: " + date1

                Case "VMtype"
                    ' The comparisons are case-sensitive. Any value other than the three checked
                    ' strings, including the raw manufacturer text or "unknown", is shown as
                    ' received.
                    If state.outputString1 = "NONE" Then
                        vmTypeLabel.Text = "Not a virtual machine."
                    ElseIf state.outputString1 = "HYPERVISOR" Then
                        vmTypeLabel.Text = "Virtual Machine Type: Hyper-V"
                    ElseIf state.outputString1 = "VMWare" Then
                        vmTypeLabel.Text = "Virtual Machine Type: VMWare"
                    Else
                        vmTypeLabel.Text = state.outputString1
                    End If

                Case "ServerName"
                    ServerNameLabel.Text = state.outputString1

                Case "ServerAndOS"
                    Dim serverAndOS As String = state.outputString1

                    serverAndOS = serverAndOS.Replace(vbCr, "")
                    serverAndOS = serverAndOS.Replace(vbLf, "")
                    serverAndOS = serverAndOS.Replace(vbTab, " ")
                    serverAndOS = serverAndOS.Replace("Copyright (c) Microsoft Corporation", "")


                    ' Rewrites three kernel version strings into readable OS names. Other OS
                    ' versions pass through unchanged.
                    serverAndOS = serverAndOS.Replace("Windows NT 6.3", "Win 8.1 or Server 2012 R2")
                    serverAndOS = serverAndOS.Replace("Windows NT 6.2", "Win 8 or Server 2012")
                    serverAndOS = serverAndOS.Replace("Windows NT 6.1", "Win 7 or Server 2008 R2")

                    ServerAndOSLabel.Text = serverAndOS
                Case "VersionNumber"
                    ' An unknown build number gives an empty name, and the raw number is shown
                    ' instead.
                    Dim versionName As String = lookupVersionName(state.outputString1)
                    If versionName.Length > 0 Then
                        SqlVersion.Text = "SQL Version: " + versionName
                    Else
                        SqlVersion.Text = "SQL Version: " + state.outputString1
                    End If

            End Select

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Maps an exact product version string to a readable build name. The dictionary is rebuilt on
    ''' each call. A key missing from the table, or a slightly different format, returns "". For
    ''' example, "12.0.2370.0" finds an entry, while any build not listed returns "".
    ''' </summary>
    Private Function lookupVersionName(ByVal versionNumber As String) As String
        Dim output As String = ""
        Dim versionList As New Dictionary(Of String, String)
        versionList.Add("12.0.2269.0", "SQL Server 2014: Security Update MS15-058")
        versionList.Add("12.0.2342.0", "SQL Server 2014: Cumulative update 1 (Apr 21, 2014)")
        versionList.Add("12.0.2370.0", "SQL Server 2014: Cumulative update 2 (Jun 27, 2014)")
        versionList.Add("12.0.2402.0", "SQL Server 2014: Cumulative update 3 (Aug 18, 2014)")
        versionList.Add("12.0.2430.0", "SQL Server 2014: Cumulative update 4 (Oct 21, 2014)")
        versionList.Add("12.0.2456.0", "SQL Server 2014: Cumulative update 5 (Dec 17, 2014)")
        versionList.Add("12.0.2480.0", "SQL Server 2014: Cumulative update 6 (Feb 16, 2015)")
        versionList.Add("12.0.2495.0", "SQL Server 2014: Cumulative update 7 (Apr 20, 2015)")
        versionList.Add("12.0.2546.0", "SQL Server 2014: Cumulative update 8 (Jun 19, 2015)")
        versionList.Add("12.0.2553.0", "SQL Server 2014: Cumulative update 9 (Aug 17, 2015)")

        If versionList.ContainsKey(versionNumber) Then
            output = versionList(versionNumber)
        End If

        Return output


    End Function
    ''' <summary>
    ''' Removing any child control requests cancellation. CancelAsync only sets CancellationPending,
    ''' which Update checks at fixed points; a query already running is not interrupted.
    ''' </summary>
    Private Sub objectControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        worker.CancelAsync()

    End Sub

    ''' <summary>
    ''' Disposal also requests cancellation, and any exception from CancelAsync is ignored so
    ''' disposal can go on.
    ''' </summary>
    Private Sub me_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception
        End Try

    End Sub
End Class

''' <summary>
''' Holds the arguments and the work for one background pass: it connects, runs one configuration
''' query, and reports each column as a progress message.
''' </summary>
Public Class RealtimeConfigurationForInstance_BackgroundWorker
    Inherits BackgroundWorkerBaseClass
    Public Sub DoBackground(ByVal worker As BackgroundWorker, _
      ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Update runs only if ConnectToDatabase succeeds. Any exception from Update is handled
        ' before closeConnection, so the shared connection is closed even when the query fails.
        If (ConnectToDatabase(worker, e)) Then
            Try
                Update(worker, e)
            Catch ex As Exception
                HandleException(ex, "RealtimeConfigurationForInstance_BackgroundWorker:while loop")
            End Try
            ' only close the connection when the entire thing is complete
            closeConnection()

        End If


    End Sub
    Private Sub Update(ByVal worker As BackgroundWorker, _
        ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim compatText As String = ""
        ' If cancellation was asked for before any work started, the pass is marked cancelled and
        ' no query is built or run.
        If (worker.CancellationPending = True) Then
            e.Cancel = True
            Exit Sub
        End If
        Try

            Dim sql As String = ""
            ' The compatibility level of master selects the query text. Above 100 uses the first
            ' variant, exactly 90 uses the second, and every other level, such as 100 or 80, uses
            ' the third.
            Dim db As New Database(m_connectString, "master")
            compatText = db.getCompatibilityLevel.ToString
            If (db.getCompatibilityLevel() > 100) Then
                Dim sqlXml As New XElement("code")
                ' In this variant the error log is read whole, and a missing manufacturer line
                ' gives "unknown". The log is only read for sysadmin members; for anyone else the
                ' table variable stays empty and the machine type falls back.
                sqlXml.Add(New XCData(<![CDATA[
DECLARE @errorLog as TABLE
(  errdate DATETIME,
   errproc VARCHAR(4000),
   errtext VARCHAR(4000)
);
IF IS_SRVROLEMEMBER ('sysadmin') = 1
BEGIN
    INSERT INTO @errorLog EXEC sys.xp_readerrorlog 0, 1;
END
SELECT cpu_count AS [Logical CPU Count], 
       cpu_count / hyperthread_ratio AS [Physical CPU Count], 
       max_workers_count AS [Max Workers Count], 
	   affinity_type_desc AS [Affinity Type], 
       sqlserver_start_time AS [SQL Server Start Time], 
	   (SELECT cast(createdate as date)
		  FROM sys.syslogins WITH (NOLOCK) 
		  WHERE [sid] = 0x010100000000000512000000) AS InstallDate ,
	   ISNULL(cast((SELECT 'VMware' as MachineType
  FROM @errorLog
 WHERE errtext like 'System Manufacturer%' 
   AND errtext like '%VMware%') as varchar(50)), 
   REPLACE(REPLACE(ISNULL(
   (SELECT substring(errtext, 22, 1000) as MachineType
  FROM @errorLog
 WHERE errtext like 'System Manufacturer%' ),
    'unknown'), ', System Model:', ''), '''', ''))AS [Virtual Machine Type],
	   @@SERVERNAME AS [Server Name], 
	   @@VERSION AS [SQL Server and OS Version Info],
	   SERVERPROPERTY('productversion') as VersionNumber
FROM sys.dm_os_sys_info WITH (NOLOCK) OPTION (RECOMPILE); -- DBHealth
]]>.Value))
                sql = sqlXml.Value
            ElseIf (db.getCompatibilityLevel() = 90) Then
                Dim sqlXml As New XElement("code")
                ' For level 90 the start time is the literal 'unknown', affinity is empty, and the
                ' install date is cast to datetime. That datetime value is why the UI trims text
                ' after the first space.
                sqlXml.Add(New XCData(<![CDATA[
DECLARE @errorLog as TABLE
(  errdate DATETIME,
   errproc VARCHAR(4000),
   errtext VARCHAR(4000)
);
IF IS_SRVROLEMEMBER ('sysadmin') = 1
BEGIN
    INSERT INTO @errorLog  EXEC sys.xp_readerrorlog 0, 1, N'System Manufacturer';
END

SELECT cpu_count AS [Logical CPU Count], 
       cpu_count / hyperthread_ratio AS [Physical CPU Count], 
       max_workers_count AS [Max Workers Count], 
	   '' AS [Affinity Type], 
       'unknown' AS [SQL Server Start Time], 
	   (SELECT cast(createdate as datetime)
		  FROM sys.syslogins WITH (NOLOCK) 
		  WHERE [sid] = 0x010100000000000512000000) AS InstallDate ,
	   ISNULL(cast((SELECT 'VMware' as MachineType
  FROM @errorLog
 WHERE errtext like 'System Manufacturer%' 
   AND errtext like '%VMware%') as varchar(50)), 
   REPLACE(REPLACE(ISNULL(
   (SELECT substring(errtext, 22, 1000) as MachineType
  FROM @errorLog
 WHERE errtext like 'System Manufacturer%' ),
    ''), ', System Model:', ''), '''', '')) AS [Virtual Machine Type],
	   @@SERVERNAME AS [Server Name], 
	   @@VERSION AS [SQL Server and OS Version Info],
	   SERVERPROPERTY('productversion') as VersionNumber
FROM sys.dm_os_sys_info WITH (NOLOCK) OPTION (RECOMPILE); -- DBHealth
]]>.Value))
                sql = sqlXml.Value
            Else
                Dim sqlXml As New XElement("code")
                ' Same as the level-90 text except that the real start time is returned. Like that
                ' variant, the error log is pre-filtered to manufacturer lines and the
                ' empty-string fallback is used.
                sqlXml.Add(New XCData(<![CDATA[
DECLARE @errorLog as TABLE
(  errdate DATETIME,
   errproc VARCHAR(4000),
   errtext VARCHAR(4000)
);
    
IF IS_SRVROLEMEMBER ('sysadmin') = 1
BEGIN
    INSERT INTO @errorLog  EXEC sys.xp_readerrorlog 0, 1, N'System Manufacturer';
END

SELECT cpu_count AS [Logical CPU Count], 
       cpu_count / hyperthread_ratio AS [Physical CPU Count], 
       max_workers_count AS [Max Workers Count], 
	   '' AS [Affinity Type], 
       sqlserver_start_time AS [SQL Server Start Time], 
	   (SELECT cast(createdate as date)
		  FROM sys.syslogins WITH (NOLOCK) 
		  WHERE [sid] = 0x010100000000000512000000) AS InstallDate ,
	   ISNULL(cast((SELECT 'VMware' as MachineType
  FROM @errorLog
 WHERE errtext like 'System Manufacturer%' 
   AND errtext like '%VMware%') as varchar(50)), 
   REPLACE(REPLACE(ISNULL(
   (SELECT substring(errtext, 22, 1000) as MachineType
  FROM @errorLog
 WHERE errtext like 'System Manufacturer%' ),
    ''), ', System Model:', ''), '''', '')) AS [Virtual Machine Type],
	   @@SERVERNAME AS [Server Name], 
	   @@VERSION AS [SQL Server and OS Version Info],
	   SERVERPROPERTY('productversion') as VersionNumber
FROM sys.dm_os_sys_info WITH (NOLOCK) OPTION (RECOMPILE); -- DBHealth
]]>.Value))
                sql = sqlXml.Value
            End If


            ' Cancellation is checked again after the SQL is built, so a stop requested during
            ' setup skips running the query.
            If worker.CancellationPending = True Then
                e.Cancel = True
            Else

                Dim errorMessage As String = ""

                Dim cmd As New SqlCommand(sql, m_sharedConnection)
                errorMessage = ""
                ' The 90-second timeout is set on the command and also passed to
                ' WrapExecuteReader.
                cmd.CommandTimeout = 90
                Dim q As New Query
                Dim reader As SqlDataReader = Nothing
                Try

                    reader = q.WrapExecuteReader(cmd, 90)
                Catch ex As Exception
                    ' Only a denied VIEW SERVER STATE message is passed to the UI as a permissions
                    ' message. Other failures are handled here, and reader stays Nothing, so
                    ' nothing is reported.
                    If ex.Message.IndexOf("VIEW SERVER STATE permission was denied") > -1 Then
                        errorMessage = ex.Message
                    Else
                        HandleException(ex, "Update.. WrapExecuteReader: Compatibility Level = " & compatText & vbNewLine & sql)
                    End If
                End Try

                If errorMessage.Length > 0 Then
                    reportProgress(worker, e, "PermissionsIssue", errorMessage, "", "")
                ElseIf Not reader Is Nothing Then
                    ' Only the first row is read, since the query returns one row per instance. A
                    ' cancel requested by now skips all reports, but the reader is still closed.
                    If reader.Read And Not worker.CancellationPending Then

                        ' The type strings sent here must match the Case labels in
                        ' Background_ProgressChanged. Each column becomes a separate progress
                        ' message, sent in this order.
                        reportProgress(worker, e, "PhysicalCPU", reader("Physical CPU Count").ToString, "", "")
                        reportProgress(worker, e, "LogicalCPU", reader("Logical CPU Count").ToString, "", "")
                        reportProgress(worker, e, "StartTime", reader("SQL Server Start Time").ToString, "", "")
                        reportProgress(worker, e, "InstallDate", reader("InstallDate").ToString, "", "")
                        reportProgress(worker, e, "VMtype", reader("Virtual Machine Type").ToString, "", "")
                        reportProgress(worker, e, "ServerName", reader("Server Name").ToString, "", "")
                        reportProgress(worker, e, "ServerAndOS", reader("SQL Server and OS Version Info").ToString, "", "")
                        reportProgress(worker, e, "VersionNumber", reader("VersionNumber").ToString, "", "")
                    End If

                    reader.Close()
                End If
            End If

        Catch ex As Exception
            ' Any other failure is tagged with the compatibility level, which shows which query
            ' variant was running.
            HandleException(ex, "RealtimeConfigurationForInstance_BackgroundWorker:Update: Compatibility Level = " & compatText)
        End Try
    End Sub

End Class
