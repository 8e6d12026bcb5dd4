Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>
''' Tools > Blocking Query Monitor: a window of its own that watches one connected instance for
''' blocking. Like the realtime blocking chart it polls every ServerRefreshInterval seconds, and
''' like the Blocking Queries report it lists each chain from its head blocker down, one row per
''' session with the query indented one step per level.
''' </summary>
Public Class BlockingMonitor

    ''' <summary>
    ''' The data source of each entry of ServerComboBox, in the same order. These are the server
    ''' nodes of the main window's tree, which are named by their data source.
    ''' </summary>
    Private m_datasources As New List(Of String)

    Private Sub BlockingMonitor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BlockingListView.MakeColumnHeaders("Blocking Chain", 140, HorizontalAlignment.Left,
                                           "spid", 65, HorizontalAlignment.Center,
                                           "Blocked By", 85, HorizontalAlignment.Center,
                                           "Database", 120, HorizontalAlignment.Left,
                                           "Query", 600, HorizontalAlignment.Left)

        For Each serverNode As TreeNode In MainForm.Tree.Nodes("ServerHealth").Nodes
            m_datasources.Add(serverNode.Name)
            ServerComboBox.Items.Add(serverNode.Text)
        Next

        If m_datasources.Count = 0 Then
            StatusLabel.Text = "Connect to a SQL Server first (Database > Connect)."
        Else
            ' Starts on the server selected in the main window, or else on the first one.
            ServerComboBox.SelectedIndex = Math.Max(0, m_datasources.IndexOf(MainForm.m_datasourceString))
        End If
    End Sub

    Private Sub ServerComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ServerComboBox.SelectedIndexChanged
        BlockingListView.Items.Clear()
        StatusLabel.Text = "Checking " & ServerComboBox.Text & " for blocking ..."
        RefreshTimer.Interval = 10
        RefreshTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' One check per tick; the timer is started again when the check has finished.
    ''' </summary>
    Private Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        RefreshTimer.Enabled = False
        If Not BlockingBackgroundWorker.IsBusy Then
            BlockingBackgroundWorker.RunWorkerAsync(m_datasources(ServerComboBox.SelectedIndex))
        End If
    End Sub

    ''' <summary>
    ''' The chains as rows of chain, spid, blocked by, database and indented query.
    ''' </summary>
    Private Sub BlockingBackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles BlockingBackgroundWorker.DoWork
        ' sysprocesses is copied once so every part of the query reads the same snapshot. A head
        ' blocker blocks others but is not blocked itself; if 53 blocks 60 and 60 blocks 71, the
        ' chain of 71 is "53->60->71" at level 2.
        Dim xCode As New XElement("code")
        xCode.Add(New XCData("
SELECT * INTO #runningQueries
FROM master..sysprocesses
WHERE ecid = 0;

;WITH BlockingCTE AS
(
	SELECT DISTINCT q1.blocked AS spid
	FROM #runningQueries q1
	WHERE q1.blocked != 0
	AND q1.blocked NOT IN (SELECT spid FROM #runningQueries q2 WHERE q2.blocked != 0)
)
, recursiveBlocking AS
(
	SELECT b.spid, CAST(0 AS SMALLINT) AS blocked,
	CAST(b.spid AS VARCHAR(1000)) AS treePath, 0 AS level,
	sp1.sql_handle, sp1.dbid
	FROM BlockingCTE b
	INNER JOIN #runningQueries sp1 ON sp1.spid = b.spid

	UNION ALL

	SELECT sp.spid, rb.spid AS blocked,
	CAST(rb.treePath + '->' + CAST(sp.spid AS VARCHAR(1000)) AS VARCHAR(1000)) AS treePath,
	rb.level + 1 AS level, sp.sql_handle, sp.dbid
	FROM #runningQueries sp
	INNER JOIN recursiveBlocking AS rb ON rb.spid = sp.blocked
)
SELECT rb.spid, rb.blocked, rb.treePath, rb.level, DB_NAME(rb.dbid) AS DatabaseName,
	ISNULL(t.[text], '') AS theQuery
FROM recursiveBlocking rb
OUTER APPLY sys.dm_exec_sql_text(rb.sql_handle) t
ORDER BY rb.treePath;

DROP TABLE #runningQueries; -- DatabaseHealth
"))

        Dim rows As New List(Of String())
        Dim db As New Database(CStr(e.Argument), "master")
        Using connection As New SqlConnection(db.getFullDataSourceString() & ";Pooling=false;")
            connection.Open()
            Dim command As New SqlCommand(xCode.Value, connection)
            Dim q As New Query
            Dim reader As SqlDataReader = q.WrapExecuteReader(command, 90)
            ' A timed out check returns no reader and lists nothing.
            If reader IsNot Nothing Then
                While reader.Read()
                    Dim theQuery As String = reader("theQuery").ToString().Trim()
                    For i As Integer = 1 To CInt(reader("level"))
                        theQuery = "." & "   " & theQuery
                    Next
                    rows.Add({reader("treePath").ToString(), reader("spid").ToString(), reader("blocked").ToString(), reader("DatabaseName").ToString(), theQuery})
                End While
                reader.Close()
            End If
        End Using
        e.Result = rows
    End Sub

    Private Sub BlockingBackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BlockingBackgroundWorker.RunWorkerCompleted
        ' The window may have been closed while the check ran.
        If Me.IsDisposed Then Return

        Dim checkedAt As String = DateTime.Now.ToLongTimeString()
        If e.Error IsNot Nothing Then
            StatusLabel.Text = "Could not check " & ServerComboBox.Text & " at " & checkedAt & ": " & e.Error.Message
        Else
            Dim rows As List(Of String()) = CType(e.Result, List(Of String()))
            BlockingListView.BeginUpdate()
            BlockingListView.Items.Clear()
            For Each row As String() In rows
                BlockingListView.AddRow(5, row(0), row(1), row(2), row(3), row(4))
            Next
            BlockingListView.EndUpdate()

            ' Head blockers are blocked by no one (0).
            Dim chains As Integer = rows.Where(Function(r) r(2) = "0").Count()
            If chains = 0 Then
                StatusLabel.Text = "No blocking on " & ServerComboBox.Text & " at " & checkedAt & "."
            Else
                StatusLabel.Text = chains & " blocking chain(s), " & (rows.Count - chains) & " blocked session(s) on " & ServerComboBox.Text & " at " & checkedAt & "."
            End If
        End If

        RefreshTimer.Interval = getRefreshInterval()
        RefreshTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' The setting is in seconds, default "5"; at least one second.
    ''' </summary>
    Private Function getRefreshInterval() As Integer
        Dim mySettingsFile As New MyXmlSettingsFile
        Dim stringHelper As New StringHelper
        Return Math.Max(1, stringHelper.NumbersOnlyAsInt32(mySettingsFile.GetValue("ServerRefreshInterval", "5"))) * 1000
    End Function

    Private Sub BlockingMonitor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RefreshTimer.Enabled = False
    End Sub

End Class
