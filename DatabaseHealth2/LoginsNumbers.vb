' Shows a panel of server login counts that are gathered off the UI thread.
' StartThreadBackgroundWorker prepares NumbersWithLabels1 and starts a BackgroundWorker with a
' LoginsNumbers_BackgroundWorker as its argument. DoWork hands that object's DoBackground the work
' of connecting, running one counting query and reporting each count through the worker's progress
' channel. Background_ProgressChanged runs on the UI thread and turns each reported state into a
' labelled point. It shows ErrorBox1 instead of the numbers when the connection fails, and redraws
' when it gets the DoneLoading state. Removing a child control or disposing the panel asks the
' worker to cancel, and Update checks for this before it queries.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting

Public Class LoginsNumbers
    ''' <summary>
    ''' Raised again when NumbersWithLabels1 reports a click, with this control as the sender.
    ''' </summary>
    Public Event ChartClicked(ByRef sender As Object, X As Integer, name As String)
    Dim worker As System.ComponentModel.BackgroundWorker = New BackgroundWorker
    Dim pointCount As Integer = 0

    Public labelStatus As System.Windows.Forms.Label = Nothing
    Dim lastValue As Long = 0
    Dim refreshInterval As Integer = 1000


    Public Sub StartThreadBackgroundWorker(connectString As String)
        Try
            ' Clears any points from an earlier run before new counts arrive.
            NumbersWithLabels1.ClearPoints()

            NumbersWithLabels1.setTitle("Database Logins")
            ' Matches the five counts that Update reports: total, sysadmin, Windows, SQL and
            ' disabled logins.
            NumbersWithLabels1.setMaxPoints(5)

            NumbersWithLabels1.Visible = True
            NumbersWithLabels1.Size = New System.Drawing.Size(Me.Width, Me.Height)

            With worker
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                AddHandler .DoWork, AddressOf Background_DoWork
                AddHandler .ProgressChanged, AddressOf Background_ProgressChanged
                AddHandler .RunWorkerCompleted, AddressOf Background_RunWorkerCompleted
            End With


            Dim defaultOne As New LoginsNumbers_BackgroundWorker
            ' The App keyword sets the SqlClient application name, so the server can tell where
            ' these sessions come from.
            defaultOne.m_connectString = connectString + ";App=Database Health Monitor"

            ' The argument reaches Background_DoWork as e.Argument.
            worker.RunWorkerAsync(defaultOne)
        Catch ex As Exception
            ' Failures while starting are logged, not rethrown.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub
    Private Sub Background_RunWorkerCompleted(sender As Object,
            e As RunWorkerCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so all UI updates must go through progress reports, not direct
    ''' control access.
    ''' </summary>
    Private Sub Background_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            Dim worker As BackgroundWorker = sender
            Dim tableResults As LoginsNumbers_BackgroundWorker = e.Argument

            Dim serverOverview As New ServerOverviewBackground

            tableResults.DoBackground(worker, e)
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub Background_ProgressChanged(sender As Object,
           e As ProgressChangedEventArgs)
        Try
            ' UserState carries the CurrentState object that the base class's reportProgress
            ' built.
            Dim currentState As BackgroundWorkerBaseClass.CurrentState = e.UserState

            'set the point on the chart

            If currentState.type = "ConnectFailed" Then
                ' The error box covers the whole control, and the numbers are hidden so the
                ' message replaces them.
                ErrorBox1.Top = 0
                ErrorBox1.Left = 0
                ErrorBox1.Width = Me.Width
                ErrorBox1.Height = Me.Height
                ErrorBox1.Visible = True
                ErrorBox1.Text = currentState.outputString1 + vbNewLine + currentState.outputString2
                NumbersWithLabels1.Visible = False
            ElseIf currentState.type = "DoneLoading" Then
                ' Update sends DoneLoading last, after all counts, so one redraw shows the full
                ' set.
                Application.DoEvents()
                NumbersWithLabels1.Refresh()
            Else
                ' Any other type, including the empty type Update uses for counts, sets one
                ' labelled point from the state's output strings.
                NumbersWithLabels1.setChartPoint(currentState.outputString2, currentState.outputString2, currentState.outputString1)
            End If
        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

    Private Sub objectControlRemoved(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        ' CancelAsync only raises CancellationPending, and Update sees it only at its own checks.
        worker.CancelAsync()
    End Sub

    Private Sub me_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try
            worker.CancelAsync()
        Catch ex As Exception
            'strangely if this is not hte correct function the cancelAsycn will thow an error, so just ignore it
        End Try
    End Sub

    Private Sub NumbersWithLabels1_ChartClicked(ByRef sender As Object, X As Integer, tooltip As String, name As String) Handles NumbersWithLabels1.ChartClicked
        RaiseEvent ChartClicked(Me, X, name)
    End Sub

    Private Sub LoginsNumbers_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        NumbersWithLabels1.Refresh()
    End Sub

End Class


''' <summary>
''' Runs a single pass of the login-count query on the worker thread, using the connection held by
''' the base class.
''' </summary>
Public Class LoginsNumbers_BackgroundWorker
    Inherits BackgroundWorkerBaseClass




    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' If the connection fails, it returns at once. Otherwise it runs Update and then the refresh
    ''' sleep, and errors from either go to HandleException, so the connection is closed in both
    ''' cases.
    ''' </summary>
    Public Sub DoBackground(worker As System.ComponentModel.BackgroundWorker, e As DoWorkEventArgs)
        If ConnectToDatabase(worker, e) = False Then
            Exit Sub
        End If

        Try
            Update(worker, e)
            m_refreshInterval = 5
            sleepForRefreshInterval(worker, e)
        Catch ex As Exception

            HandleException(ex, "LoginsNumbers_BackgroundWorker:while loop")
        End Try

        closeConnection()
    End Sub
    Private Sub Update(worker As System.ComponentModel.BackgroundWorker, e As DoWorkEventArgs)

        ' A cancel seen here returns before DoneLoading is reported.
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
        Try


            Dim queryString As String = ""
            Dim xe As XElement
            ' Returns one row of five scalar subquery counts. Each count is limited to SQL logins,
            ' Windows logins and Windows groups, and skips names that begin with ##. The sysadmin
            ' count and the disabled count join sys.syslogins.
            xe = <code><![CDATA[
SELECT (
	SELECT  count(*) as SysAdmins
	FROM    sys.server_principals p
			JOIN sys.syslogins s ON p.sid = s.sid
	WHERE   p.type_desc IN ('SQL_LOGIN', 'WINDOWS_LOGIN', 'WINDOWS_GROUP')
			-- Logins that are not process logins
			AND p.name NOT LIKE '##%'
			-- Logins that are sysadmins
			AND s.sysadmin = 1
			AND is_disabled = 0 ) as SysAdmins,
	(
	SELECT count(*) as TotalLogins
 	  FROM sys.server_principals p
     WHERE p.type_desc IN ('SQL_LOGIN', 'WINDOWS_LOGIN', 'WINDOWS_GROUP')
       AND p.name NOT LIKE '##%' ) as TotalLogins,
(
	SELECT count(*) as TotalLogins
 	  FROM sys.server_principals p
     WHERE p.type_desc IN ('WINDOWS_LOGIN', 'WINDOWS_GROUP')
       AND p.name NOT LIKE '##%' ) as WindowsLogins,(
	SELECT count(*) as TotalLogins
 	  FROM sys.server_principals p
     WHERE p.type_desc IN ('SQL_LOGIN')
       AND p.name NOT LIKE '##%' ) as SqlLogins,
	(
	SELECT  count(*) as DisabledLogins
	FROM    sys.server_principals p
			JOIN sys.syslogins s ON p.sid = s.sid
	WHERE   p.type_desc IN ('SQL_LOGIN', 'WINDOWS_LOGIN', 'WINDOWS_GROUP')
			-- Logins that are not process logins
			AND p.name NOT LIKE '##%'
			-- Logins that are sysadmins
			AND is_disabled = 1 ) as DisabledLogins;
  -- DatabaseHealth
        ]]></code>

            ' Value of the CDATA element gives the raw SQL text, with its quotes and line breaks
            ' and no XML escaping.
            queryString = xe.Value


            Dim sqlComm As New SqlCommand(queryString, m_sharedConnection)


            ' A second cancellation check, so no query runs if a cancel came while the command was
            ' being built.
            If worker.CancellationPending Then
                e.Cancel = True
            Else
                Dim q As New Query
                Dim rdr As SqlDataReader = q.WrapExecuteReader(sqlComm, 90)


                ' If no row comes back, no counts are reported, but DoneLoading is still sent
                ' below.
                If rdr.Read Then

                    ' The empty type makes Background_ProgressChanged treat each report as a chart
                    ' point.
                    reportProgress(worker, e, "", "Total Logins", CInt(rdr.Item("TotalLogins")), "")
                    reportProgress(worker, e, "", "SysAdmin Logins", CInt(rdr.Item("SysAdmins")), "")
                    reportProgress(worker, e, "", "Windows Logins", CInt(rdr.Item("WindowsLogins")), "")
                    reportProgress(worker, e, "", "SQL Logins", CInt(rdr.Item("SqlLogins")), "")
                    reportProgress(worker, e, "", "Disabled Logins", CInt(rdr.Item("DisabledLogins")), "")

                    System.Windows.Forms.Application.DoEvents()
                End If
                rdr.Close()
            End If


        Catch ex As Exception
            HandleException(ex, "LoginsNumbers_BackgroundWorker:Update")
        End Try
        ' Reached even after HandleException, so the UI gets DoneLoading unless the first
        ' cancellation check exited.
        System.Windows.Forms.Application.DoEvents()
        reportProgress(worker, e, "DoneLoading", "", 0, "")
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
