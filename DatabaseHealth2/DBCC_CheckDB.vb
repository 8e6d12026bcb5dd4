''' <summary>
''' Runs DBCC CheckDB against one database on a background worker, while a second worker polls and
''' reports the scan's progress to the form's labels and progress bar. Button1 starts both workers,
''' and the statusWorker field doubles as the guard that stops a second run from starting until the
''' status worker has finished. The check worker reports 100 for success or 99 with the exception
''' message. The status worker reports codes 1 to 5 for elapsed time, percent, remaining time,
''' object and command. Cancel stops both workers and, if the check is still running, kills the
''' server session running it.
''' </summary>
Public Class DBCC_CheckDB
	Public connectString As String
	Public databaseName As String
	Private statusWorker As System.ComponentModel.BackgroundWorker = Nothing

	Private Sub OK_Button_Click(sender As Object, e As EventArgs)
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	''' <summary>
	''' Cancel requests are only flags, and the check's single blocking SQL call won't see them, so
	''' the server-side session itself has to be killed.
	''' </summary>
	Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
		DbccBackgroundWorker.CancelAsync()
		DbccBackgroundWorker.Dispose()
		If statusWorker IsNot Nothing Then statusWorker.CancelAsync()
		' The script runs against master, finds the first request whose DBCC text matches this
		' database, and kills its session id; if none matches, @sessionID stays 0 and nothing is
		' killed.
		If DbccBackgroundWorker.IsBusy Then
			Dim db As Database = New Database(connectString, "master")
			Dim tsql = <code><![CDATA[
use [<<<DATABASENAME>>>];

DECLARE @sessionID AS INTEGER;
SET @sessionID = 0;

SELECT TOP 1 @sessionID = session_id
 FROM sys.dm_exec_requests  
 CROSS APPLY sys.dm_exec_sql_text(sql_handle)
 WHERE command LIKE '%DBCC%'
   AND (text LIKE N'DBCC CheckDB(%_<<<DATABASENAME>>>_)%' OR text LIKE N'DECLARE @BlobEater %');

IF @sessionID > 0
BEGIN
 declare @tsql as NVARCHAR(1000);
 set @tsql = 'KILL ' + cast(@sessionID as varchar(100));
 exec sp_executesql @tsql ;
END
 ]]></code>
			Dim sql = tsql.Value
			' The bracketed form becomes a quoted identifier with each "]" doubled, e.g. a]b
			' becomes [a]]b].
			sql = sql.Replace("[<<<DATABASENAME>>>]", "[" & Replace(databaseName, "]", "]]") & "]")
			' The bare form sits inside N'...' LIKE literals, so "]" is doubled and single quotes
			' are doubled too, e.g. O'Neil becomes O''Neil.
			sql = sql.Replace("<<<DATABASENAME>>>", Replace(Replace(databaseName, "]", "]]"), "'", "''"))
			db.ExecuteNonQuery(sql, 30)
		End If
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

	Private Sub DBCC_CheckDB_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		Dim db = New Database(connectString, "master")
		Me.dbNameLabel.Text = databaseName
		Me.Text = "DBCC CheckDB " & databaseName & " on " & db.getServerNameFromConnectString()
	End Sub

	Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
		' A non-Nothing statusWorker means a status worker from an earlier run is still alive, so
		' the click is ignored.
		If statusWorker Is Nothing Then
			CommandLabel.Text = ""
			CommandLabel.Visible = True
			ObjectCheckLabel.Text = "DBCC CheckDB is creating a database snapshot"
			ObjectCheckLabel.Visible = True
			RemainingTimeLabel.Text = ""
			PercentCompleteLabel.Text = ""
			ElapsedTimeLabel.Text = ""
			PercentCompleteLabel.Visible = True
			RemainingTimeLabel.Visible = True
			nowRunningLabel.Visible = True
			ElapsedTimeLabel.Visible = True
			ErrorsTextBox.Visible = False
			nowRunningLabel.Text = "Now running DBCC CheckDB against database [" + databaseName + "]"

			Button1.Visible = False
			DbccBackgroundWorker.RunWorkerAsync()
			' The status worker starts right after the check, so it can find the check's request
			' on the server.
			StartStatusBackgroundThread()
		End If
	End Sub

	Private Sub DbccBackgroundWorker_DoWork(
  ByVal worker As System.ComponentModel.BackgroundWorker,
  ByVal e As System.ComponentModel.DoWorkEventArgs) _
  Handles DbccBackgroundWorker.DoWork

		Try
			Dim withOptions As String = "WITH NO_INFOMSGS"

			' The two options exclude each other through the checkbox handlers, and if both were
			' somehow set, DATA_PURITY wins, e.g. "DBCC CheckDB([Sales]) WITH NO_INFOMSGS,
			' DATA_PURITY ".
			If DataPurityCheckbox.Checked Then
				withOptions += ", DATA_PURITY "
			ElseIf PhysicalOnlyCheckBox.Checked Then
				withOptions += ", PHYSICAL_ONLY "
			End If

			Dim db As Database = New Database(connectString, "master")
			Dim sql = "DBCC CheckDB([" + Replace(databaseName, "]", "]]") + "])" + withOptions
			db.ExecuteNonQueryNoTryCatch(sql, 0)

			' 100 is the success code read by ProgressChanged; reaching this line means the call
			' threw nothing.
			worker.ReportProgress(100, "")
		Catch ex As Exception
			' A kill caused by Cancel surfaces as an exception here, and it is not shown as a
			' CheckDB error.
			If (worker.CancellationPending = False) Then
				worker.ReportProgress(99, ex.Message)
			End If
		End Try

	End Sub

	Private Sub DbccBackgroundWorker_ProgressChanged(
	  ByVal sender As Object,
	  ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
	  Handles DbccBackgroundWorker.ProgressChanged

		Dim percentComplete = e.ProgressPercentage

		' Only codes 100 and 99 are acted on; the status codes go to a separate handler.
		Select Case percentComplete

			Case 100  ' completed successfully
				nowRunningLabel.Text = "DBCC CheckDB complete for [" + databaseName + "] no errors detected."

			Case 99
				Me.BackColor = Color.IndianRed
				ErrorsTextBox.Visible = True
				ErrorsTextBox.Text = e.UserState.ToString
				' The form is resized to 80 percent of screen height, starting 10 percent down,
				' e.g. a 1080-pixel screen gives height 864 and top 108.
				Me.Height = Screen.PrimaryScreen.Bounds.Height * 0.8
				Me.Top = Screen.PrimaryScreen.Bounds.Height * 0.1
				nowRunningLabel.Text = "DBCC CheckDB complete for [" + databaseName + "] with errors."
		End Select
	End Sub

	Private Sub DbccBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles DbccBackgroundWorker.RunWorkerCompleted

		If statusWorker IsNot Nothing Then statusWorker.CancelAsync()
		ProgressBar1.Value = 100
		Application.DoEvents()
		Button1.Visible = True
		' The green success colour depends on the 99 report having already made ErrorsTextBox
		' visible when errors occurred.
		If ErrorsTextBox.Visible = False Then Me.BackColor = Color.LightGreen

		ElapsedTimeLabel.Visible = False
		CommandLabel.Visible = False
		Cancel_Button.Text = "Ok"
		RemainingTimeLabel.Visible = False
		PercentCompleteLabel.Visible = False
		ObjectCheckLabel.Visible = False
		Me.Activate()
	End Sub

	Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
		System.Diagnostics.Process.Start("http://checkdb-advisor.example/DBCC_CheckDB_Advisor")
	End Sub

	Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
		System.Diagnostics.Process.Start("http://checkdb-advisor.example/DBCC_CheckDB_Advisor")
	End Sub

	Private Sub StatusBackgroundWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
		Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, _
																	 System.ComponentModel.BackgroundWorker)
		' The argument carries its own copies of the connection string and database name, so
		' checkStatus never touches the form's controls off the UI thread.
		Dim argument As DbccCheckDB_Status_BackgroundWorker = e.Argument
		argument.checkStatus(worker, e)
	End Sub

	Private Sub StatusBackgroundWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
		' Reports that arrive after statusWorker has been cleared are dropped.
		If statusWorker IsNot Nothing Then
			Select Case e.ProgressPercentage
				Case 1		'  elapsed times, in seconds
					ElapsedTimeLabel.Text = "Elapsed Time: " + DatabaseHealthComponents.NumberFormatter.SecondsAsAbbreviatedString(e.UserState)
				Case 2		' percentComplete
					PercentCompleteLabel.Text = "Percent Complete: " + e.UserState.ToString + "%"
					ProgressBar1.Visible = True
					ProgressBar1.Value = e.UserState
				Case 3		' estimated Remaining in sec.
					' Estimates under 2 seconds read as finishing, so the label does not show a
					' near-zero countdown.
					If e.UserState < 2 Then
						RemainingTimeLabel.Text = "Estimated Remaining Time: just finishing up."
					Else
						RemainingTimeLabel.Text = "Estimated Remaining Time: about " + DatabaseHealthComponents.NumberFormatter.SecondsAsAbbreviatedString(e.UserState)
					End If
				Case 4		'  Object Name
					ObjectCheckLabel.Text = "Object: " + e.UserState.ToString()
				Case 5		' command
					CommandLabel.Text = "Command: " + e.UserState.ToString()
			End Select
		End If
	End Sub

	Private Sub StatusBackgroundWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
		' Clearing the field lets Button1 start a new run.
		statusWorker = Nothing
	End Sub

	''' <summary>
	''' The handlers are attached here rather than declared, because a new worker is created for
	''' each run.
	''' </summary>
	Public Sub StartStatusBackgroundThread()
		statusWorker = New System.ComponentModel.BackgroundWorker()
		With statusWorker
			.WorkerReportsProgress = True
			.WorkerSupportsCancellation = True
			AddHandler .DoWork, AddressOf StatusBackgroundWorker_DoWork
			AddHandler .ProgressChanged, AddressOf StatusBackgroundWorker_ProgressChanged
			AddHandler .RunWorkerCompleted, AddressOf StatusBackgroundWorker_RunWorkerCompleted
		End With

		Dim backgroundWorkerObject As New DbccCheckDB_Status_BackgroundWorker
		backgroundWorkerObject.connectString = Me.connectString
		backgroundWorkerObject.databaseName = Me.databaseName

		statusWorker.RunWorkerAsync(backgroundWorkerObject)
	End Sub

	''' <summary>
	''' This handler and the one below keep PHYSICAL_ONLY and DATA_PURITY from both being checked.
	''' </summary>
	Private Sub PhysicalOnlyCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles PhysicalOnlyCheckBox.CheckedChanged
		If PhysicalOnlyCheckBox.Checked Then
			DataPurityCheckbox.Checked = False
		End If
	End Sub

	Private Sub DataPurityCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles DataPurityCheckbox.CheckedChanged
		If DataPurityCheckbox.Checked Then
			PhysicalOnlyCheckBox.Checked = False
		End If
	End Sub

	Private Sub EnterpriseOptions_Enter(sender As Object, e As EventArgs) Handles EnterpriseOptions.Enter

	End Sub
End Class
