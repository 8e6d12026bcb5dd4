' Runs the application's startup work on a background worker and applies its progress reports on
' the UI thread: license values, an expiry dialog and an update prompt, then shows the tree once
' the worker finishes. It also maps keyboard shortcuts to report and instance navigation, and
' steps the selected instance through the sorted saved data source names. It reloads whatever view
' m_prevTimerMode names, and sets window colors and help text. Nearly every routine reads or
' writes the shared fields m_prevTimerMode, m_prevXmlReport and m_datasourceString, so the same
' mode strings must match across the key, navigation, reload and help code.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing
Imports System.Threading
Imports System.ComponentModel
Imports DatabaseHealth2.XMLReportSQL
Imports System.Security.Permissions
Imports System.Deployment.Application
Imports System.IO
Imports System.Security

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the worker thread and does nothing unless the form has a direct child control keyed
    ''' "DatabaseOverview". e.Argument must be a DatabaseOverviewBackground, or the CType cast
    ''' throws.
    ''' </summary>
    Private Sub DatabaseOverviewBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker

        worker = CType(sender, System.ComponentModel.BackgroundWorker)
        If Me.Controls("DatabaseOverview") IsNot Nothing Then
            CType(e.Argument, DatabaseOverviewBackground).DisplayDatabaseOverview(worker, e)
        End If
    End Sub


    ''' <summary>
    ''' Runs on the UI thread whenever the startup worker ends, including after an error or
    ''' cancellation, because e.Error and e.Cancelled are not checked. The tree and title therefore
    ''' appear even if DoStartup failed.
    ''' </summary>
    Private Sub StartupBackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles StartupBackgroundWorker.RunWorkerCompleted
        LoadTree()
        GenericPageTitle.Visible = True
        PictureBox1.Visible = True
        Tree.Visible = True
    End Sub

    ''' <summary>
    ''' Attached with AddHandler in StartThreadForStartupBackgroundWorker, so it runs on the UI
    ''' thread for each ReportProgress call made by DoStartup. UserState must be a CurrentState, and
    ''' its action string picks the branch; any action not listed is ignored.
    ''' </summary>
    Private Sub StartupBackgroundWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Dim state As AppStartupBackground.CurrentState
        state = CType(e.UserState, AppStartupBackground.CurrentState)
        Select Case state.action

            Case "LicenseLevelCheck"

                Try
                    InstanceLimit = state.InstanceLimit
                    LicenseExpires = state.LicenseExpires
                    LicenseLevel = state.LicenseLevel
                    ' Fills in a missing level from the instance limit. For example, level "?"
                    ' with limit 5 becomes "Standard" and keeps limit 5, while level "" with limit
                    ' 0 becomes "Trial" and its limit is raised to 1.
                    If LicenseLevel = "?" Or LicenseLevel = "" Then
                        If InstanceLimit > 0 Then
                            LicenseLevel = "Standard"
                        Else
                            LicenseLevel = "Trial"
                            InstanceLimit = 1
                        End If
                    End If
                    ' The cache is written after normalization, so it stores the derived level and
                    ' limit; the title is refreshed only after they are saved.
                    Dim settings As New MyXmlSettingsFile
                    settings.SaveCachedLicense(CStr(InstanceLimit), LicenseExpires, LicenseLevel)
                    setTitleText()
                Catch ex As Exception
                    DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                End Try

            Case "LicenseExpiringSoon"

                Try
                    ' ShowDialog blocks the UI thread until the dialog closes. Only then is the
                    ' "RunAppStartupBackground" mode handed to goTimer with an argument of 1000.
                    ExpiringSoon.ShowDialog()
                    goTimer("RunAppStartupBackground", 1000)
                Catch ex As Exception
                    DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
                End Try

            Case "NewVersionAvailable"
                Dim Message As String
                Dim Title As String
                Message = "There is a new version available that can be downloaded at https://www.monitor-downloads.example." _
                    + vbCrLf + vbCrLf + "Would you like to download it now?"
                Title = "Database Health Monitor Version Update Available"
                ' Only a Yes answer starts the download; No leaves the current version running and
                ' nothing else happens.
                If MsgBox(Message, MsgBoxStyle.YesNo, Title) = MsgBoxResult.Yes Then
                    DownloadAndInstallLatestVersionOfDatabaseHealth()
                End If

            Case Else


        End Select
    End Sub

    ''' <summary>
    ''' Delegates to a new Downloads instance each time; no state is kept on the form.
    ''' </summary>
    Private Sub DownloadAndInstallLatestVersionOfDatabaseHealth()
        Dim download As Downloads
        download = New Downloads
        download.DownloadAndInstallLatestVersionOfDatabaseHealth()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. DoStartup receives the worker so it can report progress, which
    ''' arrives in StartupBackgroundWorker_ProgressChanged, and can check for cancellation.
    ''' </summary>
    Private Sub StartupBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim worker As System.ComponentModel.BackgroundWorker

        worker = CType(sender, System.ComponentModel.BackgroundWorker)
        CType(e.Argument, AppStartupBackground).DoStartup(worker, e)

    End Sub

    ''' <summary>
    ''' CancelAsync only sets a cancellation flag, so a previous worker keeps running until its own
    ''' code checks that flag, and its handlers may still fire. All three handlers are attached
    ''' before RunWorkerAsync so no event is missed. m_lastThread then holds the new worker so the
    ''' next call can cancel it.
    ''' </summary>
    Sub StartThreadForStartupBackgroundWorker()

        ' Start the asynchronous operation.
        Try
            If m_lastThread IsNot Nothing Then
                If m_lastThread.IsBusy Then
                    m_lastThread.CancelAsync()
                End If
            End If
            m_lastThread = Nothing
            Dim BackgroundWorker As BackgroundWorker
            BackgroundWorker = New System.ComponentModel.BackgroundWorker
            BackgroundWorker.WorkerReportsProgress = True
            BackgroundWorker.WorkerSupportsCancellation = True

            AddHandler BackgroundWorker.DoWork, AddressOf Me.StartupBackgroundWorker_DoWork
            AddHandler BackgroundWorker.ProgressChanged, AddressOf Me.StartupBackgroundWorker_ProgressChanged
            AddHandler BackgroundWorker.RunWorkerCompleted, AddressOf Me.StartupBackgroundWorker_RunWorkerCompleted
            Dim startup As New AppStartupBackground
            m_lastThread = BackgroundWorker
            BackgroundWorker.RunWorkerAsync(startup)

        Catch ex As Exception
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Makes the debug box visible and prepends the entry with a long-time stamp, so the newest
    ''' message is always at the top.
    ''' </summary>
    Sub writeDebug(message As String)
        DebugTextBox.Visible = True
        Dim timeStamp As String
        timeStamp = Format(Now, "Long Time")
        DebugTextBox.Text = timeStamp & " : " & message & vbCrLf & DebugTextBox.Text

    End Sub

    Private Sub DebugButton_Click(sender As System.Object, e As System.EventArgs) Handles DebugButton.Click
        ' Toggles the box. Each time it is shown, another copy of the reporting notice is
        ' prepended, and the box is laid out to fill the client area right of x=180 and below
        ' y=30. For example, a 1000x700 client area gives an 820x670 box.
        DebugTextBox.Visible = Not DebugTextBox.Visible
        If DebugTextBox.Visible = True Then
            DebugTextBox.Text = "If you are seeing this message, then something went wrong. Please report the problem at https://www.monitor-downloads.example and click the Feature Request or Submit a Bug link and include the contents of this window" + vbCrLf + vbCrLf + vbCrLf + DebugTextBox.Text
            DebugButton.BackColor = Color.LightGray
            DebugTextBox.BringToFront()
            DebugTextBox.Visible = True
            DebugTextBox.Location = New Point(180, 30)
            DebugTextBox.Size = New Size(Me.ClientSize.Width - 180, Me.ClientSize.Height - 30)
        End If
    End Sub

    ''' <summary>
    ''' The form's KeyDown handler only sees keys pressed while a child control has focus if
    ''' KeyPreview is on. Ctrl+PageDown and Ctrl+Down both go to the next page, Ctrl+PageUp and
    ''' Ctrl+Up both go to the previous page, and Ctrl+D toggles the debug button. Backspace and F5
    ''' act without any modifier.
    ''' </summary>
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control = True And e.KeyCode = Keys.PageDown Then
            currentReportNextPage()
        ElseIf e.Control = True And e.KeyCode = Keys.Down Then
            currentReportNextPage()
        ElseIf e.Control = True And e.KeyCode = Keys.PageUp Then
            currentReportPrevPage()
        ElseIf e.Control = True And e.KeyCode = Keys.Up Then
            currentReportPrevPage()
        ElseIf e.Control = True And e.KeyCode = Keys.Left Then
            currentReportPrevReport()
        ElseIf e.Control = True And e.KeyCode = Keys.D Then
            DebugButton.Visible = Not DebugButton.Visible
        ElseIf e.Control = True And e.KeyCode = Keys.Right Then
            currentReportNextReport()
        ElseIf e.KeyCode = Keys.Back Then
            goBackInHistoryStack()
        ElseIf e.KeyCode = Keys.F5 Then
            reloadCurrentReport()
        End If
    End Sub

    ''' <summary>
    ''' Sorts the raw names ascending and walks them from the end. When the current data source
    ''' matches entry i, the previous entry i-1 is chosen, and index 0 wraps to the last entry. That
    ''' last entry was already passed through FixDatasourceString because the loop runs downward.
    ''' For example, "B|A|C" sorts to A,B,C, and a current value of A moves to C. If nothing
    ''' matches, m_datasourceString is left unchanged.
    ''' </summary>
    Private Sub jumpToPrevInstance()
        Dim newDatasourcestring As String
        newDatasourcestring = ""
        Dim db As New MyXmlSettingsFile()
        Dim parts() As String
        parts = Split(CStr(db.getDatabaseNames()), "|")

        Array.Sort(parts)

        For i = parts.Length - 1 To 0 Step -1
            parts(i) = FixDatasourceString(parts(i))

            If parts(i) <> "" Then
                If m_datasourceString = parts(i) Then

                    If i = 0 Then
                        newDatasourcestring = parts(parts.Length - 1)
                    Else
                        newDatasourcestring = FixDatasourceString(parts(i - 1))
                    End If
                End If
            End If
        Next
        If newDatasourcestring.Length > 0 Then
            m_datasourceString = newDatasourcestring
        End If
    End Sub

    ''' <summary>
    ''' Mirror of jumpToPrevInstance, walking upward. The next entry i+1 has not been normalized
    ''' yet, hence the explicit FixDatasourceString. The wrap to index 0 reuses an entry already
    ''' normalized. For example, with A,B,C sorted and a current value of C, the result is A.
    ''' </summary>
    Private Sub jumpToNextInstance()
        Dim newDatasourcestring As String
        newDatasourcestring = ""
        Dim db As New MyXmlSettingsFile()
        Dim parts() As String
        parts = Split(CStr(db.getDatabaseNames()), "|")

        Array.Sort(parts)

        For i = 0 To parts.Length - 1

            parts(i) = FixDatasourceString(parts(i))

            If parts(i) <> "" And m_datasourceString = parts(i) Then
                If i = (parts.Length - 1) Then
                    newDatasourcestring = parts(0)
                ElseIf m_datasourceString = parts(i) Then
                    newDatasourcestring = FixDatasourceString(parts(i + 1))
                End If
            End If

        Next
        If newDatasourcestring.Length > 0 Then
            m_datasourceString = newDatasourcestring
        End If
    End Sub

    ''' <summary>
    ''' Asks InstanceReportsOrder to advance using the current mode and report name, then re-runs
    ''' the mode through goTimer only when it is one of the listed reports. Unlike PrevReport,
    ''' "LongRunning" is not in this list.
    ''' </summary>
    Private Sub currentReportNextReport()
        Dim ftr As New InstanceReportsOrder
        ftr.NextReport(m_prevTimerMode, m_prevXmlReport)
        Select Case m_prevTimerMode
            Case "BlockingHeatMap", "CpuHeatMap", "ErrorLogReport", "showXmlReport", "CPUByDatabase", "DatabaseBySize", "LastDBCCKnownGood", "LinkedServersReport", "QuickScanReport", "SuspectPages", "LargeTables"
                goTimer(m_prevTimerMode, 10)
        End Select

    End Sub

    Private Sub currentReportPrevReport()
        Dim ftr As New InstanceReportsOrder
        ftr.PrevReport(m_prevTimerMode, m_prevXmlReport)
        Select Case m_prevTimerMode
            Case "BlockingHeatMap", "CpuHeatMap", "ErrorLogReport", "showXmlReport", "CPUByDatabase", "DatabaseBySize", "LastDBCCKnownGood", "LinkedServersReport", "QuickScanReport", "SuspectPages", "LongRunning", "LargeTables"
                goTimer(m_prevTimerMode, 10)
        End Select

    End Sub

    ''' <summary>
    ''' The Length check guards Substring, which throws when the string is shorter than 15
    ''' characters. Any server-panel mode is reset to "LoadServerPanel_1" before the instance
    ''' changes. Other modes that are listed switch instance and re-run unchanged, and modes that
    ''' are not listed ignore Ctrl+PageUp entirely.
    ''' </summary>
    Private Sub currentReportPrevPage()
        If m_prevTimerMode.Length >= 15 AndAlso m_prevTimerMode.Substring(0, 15) = "LoadServerPanel" Then
            m_prevTimerMode = "LoadServerPanel_1"
            jumpToPrevInstance()
            showLoading("showServerOverviewPanel", "Server Overview :")
        Else
            Select Case m_prevTimerMode
                Case "ConnectionsByDatabase", "BlockingHeatMap", "LoginsForInstance", "CpuHeatMap", "ErrorLogReport", "showXmlReport", "CPUByDatabase", "DatabaseBySize", "LastDBCCKnownGood", "LinkedServersReport", "QuickScanReport", "SuspectPages", "LargeTables"
                    jumpToPrevInstance()
                    goTimer(m_prevTimerMode, 10)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Same rules as currentReportPrevPage, but it moves forward through the sorted instances via
    ''' jumpToNextInstance.
    ''' </summary>
    Private Sub currentReportNextPage()
        If m_prevTimerMode.Length >= 15 AndAlso m_prevTimerMode.Substring(0, 15) = "LoadServerPanel" Then
            m_prevTimerMode = "LoadServerPanel_1"
            jumpToNextInstance()
            showLoading("showServerOverviewPanel", "Server Overview :")
        Else
            Select Case m_prevTimerMode
                Case "ConnectionsByDatabase", "BlockingHeatMap", "LoginsForInstance", "CpuHeatMap", "ErrorLogReport", "showXmlReport", "CPUByDatabase", "DatabaseBySize", "LastDBCCKnownGood", "LinkedServersReport", "QuickScanReport", "SuspectPages", "LargeTables"
                    jumpToNextInstance()
                    goTimer(m_prevTimerMode, 10)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads each color from ColorHelper by key; reloadCurrentReport calls it first, so F5 also
    ''' re-applies the current colors.
    ''' </summary>
    Public Sub setMainWindowColors()
        BackColor = ColorHelper.getColors("windowBackground")
        Tree.BackColor = ColorHelper.getColors("treeviewBackground")
        Tree.ForeColor = ColorHelper.getColors("treeviewforeground")
        SizerPanel.BackColor = ColorHelper.getColors("serverpanelbackground")

    End Sub

    ''' <summary>
    ''' Exact mode names are tested first, then prefixes, each with a length guard so Substring
    ''' cannot throw. For example, "LoadServerPanel_1" reaches showServerOverviewPanel, and
    ''' "setToolBarFilterListValues" is redirected to "ShowHistoricWaits30Days". An all-instances
    ''' report other than the three named ones does nothing, and every other mode is re-run through
    ''' goTimer.
    ''' </summary>
    Public Sub reloadCurrentReport()
        setMainWindowColors()
        If m_prevTimerMode = "showXmlReportAllInstances" Then
            If m_prevXmlReport = "File Utilization" Then
                showFileUtilizationAllInstances()
            End If
            If m_prevXmlReport = "DBCC CheckDB" Then
                showCheckDBStatusAllInstances()
            End If
            If m_prevXmlReport = "Backup Status" Then
                showBackupStatusAllInstances()
            End If
        ElseIf m_prevTimerMode = "showXmlReport" Then
            showXmlReportLoading(m_prevXmlReport)

        ElseIf m_prevTimerMode.Length >= 13 AndAlso m_prevTimerMode.Substring(0, 13) = "ShowMainPanel" Then
            showMainPanel()
        ElseIf m_prevTimerMode.Length >= 15 AndAlso m_prevTimerMode.Substring(0, 15) = "LoadServerPanel" Then
            showServerOverviewPanel()
        ElseIf m_prevTimerMode.Length >= 16 AndAlso m_prevTimerMode.Substring(0, 16) = "ShowBackupsPanel" Then
            showBackupPanel(m_lastBackupFilter)
        ElseIf m_prevTimerMode.Length >= 17 AndAlso m_prevTimerMode.Substring(0, 17) = "LoadDatabasePanel" Then
            showRealTimeDatabaseOverviewPanel()
        ElseIf m_prevTimerMode.Length >= 33 AndAlso m_prevTimerMode.Substring(0, 33) = "showHistoricDatabaseOverviewPanel" Then
            showHistoricDatabaseOverviewPanel()
        ElseIf m_prevTimerMode = "setToolBarFilterListValues" Then

            goTimer("ShowHistoricWaits30Days", 10)
        Else
            goTimer(m_prevTimerMode, 10)
        End If
    End Sub

    ''' <summary>
    ''' Explicit text takes priority. Otherwise the text is chosen from m_prevTimerMode, and an
    ''' unlisted mode clears the help box. The colors are reassigned only when the current BackColor
    ''' differs from the configured help background.
    ''' </summary>
    Public Sub setHelpWindowText(Optional strHelpText As String = "")
        If HelpText.BackColor <> ColorHelper.getColors("helpwindowbackground") Then
            HelpText.ForeColor = ColorHelper.getColors("helpwindowbackground")
            HelpText.BackColor = ColorHelper.getColors("helpwindowbackground")
        End If

        If strHelpText.Length > 0 Then
            HelpText.Text = strHelpText
        Else
            Select Case m_prevTimerMode
                Case "ShowIndexFragmentationPanel"
                    HelpText.Text = "The Index Fragmentation Report may take a while to run. The data needed to display this report takes a while to process."
                Case "ErrorLogReport", "showXmlReport", "CpuHeatMap", "CPUByDatabase", "DatabaseBySize", "LastDBCCKnownGood", "LinkedServersReport", "QuickScanReport", "SuspectPages"
                    HelpText.Text = "Instance Report Hotkeys:" + vbCrLf + "Ctrl+Page Up = Previous Instance" + vbCrLf + "Ctrl+Page Down = Next Instance" + vbCrLf + "Ctrl+Left Arrow = Previous Report" + vbCrLf + "Ctrl+Right Arrow = Next Report"
                Case "TempDBHeatMapHistoric"
                    HelpText.Text = vbCrLf + " Scale of 1-10 " + vbCrLf + " with 10 being the most use" + vbCrLf + " Hover over grid to see use."
                Case "LargeTables"
                    HelpText.Text = " Hover over graph to see lables." + vbCrLf + "Instance Report Hotkeys:" + vbCrLf + "Ctrl+Page Up = Previous Instance" + vbCrLf + "Ctrl+Page Down = Next Instance" + vbCrLf + "Ctrl+Left Arrow = Previous Report" + vbCrLf + "Ctrl+Right Arrow = Next Report"
                Case Else
                    HelpText.Text = ""
            End Select
        End If

    End Sub


    Private Sub HelpText_Click(sender As Object, e As EventArgs) Handles HelpText.Click

    End Sub

    Private Sub MainForm_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        ' AutoScrollPosition reads back as negative offsets but is set with positive ones, hence
        ' the negations. The wheel scrolls horizontally and keeps the vertical position. For
        ' example, scrolled 300 to the right with a Delta of -120, the new horizontal position is
        ' 420.
        Me.AutoScrollPosition = New Point(-Me.AutoScrollPosition.X - e.Delta, -Me.AutoScrollPosition.Y)
    End Sub

    Private Sub DatabaseHealthcomToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DatabaseHealthcomToolStripMenuItem.Click
        ' Opens the help address with the shell's default handler for that link.
        System.Diagnostics.Process.Start("https://www.monitor-downloads.example/HelpMenu")
    End Sub

    Private Sub ConnectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConnectToolStripMenuItem.Click
        connectToServer()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.ShowDialog()
    End Sub

End Class
