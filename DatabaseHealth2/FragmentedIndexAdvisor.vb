' Shows a dialog that advises how to treat one fragmented SQL Server index, and can either run the
' chosen ALTER INDEX statement or show it as a script. ShowDialog stores the connection details,
' table, index and parsed fragmentation in fields. The Load handler then reads the server edition
' from cached session settings and picks a recommendation from the edition and the fragmentation
' band. Each action button asks for confirmation and starts one of three background workers. Each
' worker rebuilds the statement from the same fields and runs it on its own unpooled connection,
' and its completion handler reports the outcome in Label15. The script buttons instead put the
' statement text into the advice box.
Imports DatabaseHealthComponents
Imports DatabaseHealthComponents.Database
Imports System.Data.SqlClient

Public Class FragmentedIndexAdvisor
    ''' <summary>
    ''' Base connection string; the workers and ExecuteQuery append App, database and Pooling keys
    ''' to it, and Load reads the server name from it.
    ''' </summary>
    Dim m_datasourceString As String = ""
    Dim m_databaseName As String = ""
    Dim m_table As String = ""
    Dim m_index As String = ""
    ''' <summary>
    ''' Parsed from the report text with the percent sign removed; it decides which advice branch
    ''' Load takes and is repeated in the label texts.
    ''' </summary>
    Dim m_fragmentation As Decimal
    ''' <summary>
    ''' Text shown in AdviceBox; the TextChanged handler forces the box back to this value, so new
    ''' text must be stored here before it is assigned to the box.
    ''' </summary>
    Dim m_advice As String = ""
    Dim m_size As String
    ''' <summary>
    ''' Timer1_Tick runs m_tsql only when this equals "RunQuery".
    ''' </summary>
    Dim m_timerMode As String = ""
    ''' <summary>
    ''' Last statement built by a click handler; the workers build their own copy before running it.
    ''' </summary>
    Dim m_tsql As String = ""
    ''' <summary>
    ''' Creates dialog which shows information about a database index for which report showed fragmentation
    ''' </summary>
    Overloads Function ShowDialog(datasourceString As String, database As String, table As String, index As String, fragmentation As String, size As String) As DialogResult
        Dim result As DialogResult
        ' All three workers are checked. When any is busy the dialog is not shown, and the
        ' unassigned result comes back as DialogResult.None.
        If BackgroundWorker1.IsBusy OrElse BackgroundWorker2.IsBusy OrElse BackgroundWorker3.IsBusy Then
            MsgBox("Previous defrag already running, please wait for it to complete before starting another")
            Close()
        Else
            m_datasourceString = datasourceString
            m_databaseName = database

            m_table = table
            m_index = index
            m_size = size
            ' CDec follows the current culture, so "12.5%" becomes 12.5 where the decimal
            ' separator is a period; non-numeric text throws before the dialog opens.
            m_fragmentation = CDec(fragmentation.Replace("%", ""))
            ' The fields must be set before this call because the Load handler, raised during it,
            ' reads them.
            result = MyBase.ShowDialog()
        End If
        Return result

    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub IndexExplorerDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IndexName.Text = m_index
        ' Shrinks the bold font for long names: 80 characters give 9 points, 60 give 10, and 50 or
        ' fewer keep the designer font.
        If IndexName.Text.Length > 70 Then
            IndexName.Font = New Font(IndexName.Font.Name, 9.0, FontStyle.Bold)
        ElseIf (IndexName.Text.Length > 50) Then
            IndexName.Font = New Font(IndexName.Font.Name, 10.0, FontStyle.Bold)
        End If
        tableName.Text = m_table
        fragPercent.Text = m_fragmentation.ToString + "%"
        indexSize.Text = m_size

        ' The base advice comes from the English string table and stays below any recommendation
        ' prepended later.
        Dim strings As New stringLanguages
        strings.setLanguage("English")

        m_advice = strings.Load("txtInsteadOfManualDefrag")

        Dim healthDatabase As New Database(m_datasourceString, "")
        Dim serverName As String = healthDatabase.getServerNameFromConnectString
        ' The edition is looked up by server name under the "Server." prefix, so it depends on a
        ' value cached earlier in the session.
        Dim edition As String = SessionCachedDataValue.getSetting("Edition", "Server." + serverName)


        ServerEditionLabel.Text = edition

        ' The progress box stays hidden until an action is confirmed.
        ActionGroupBox.Visible = False
        ' IndexOf is case-sensitive, so the online options appear only when the edition text
        ' contains "Enterprise" or "Developer" with exactly that casing.
        If edition.IndexOf("Enterprise") > -1 Or edition.IndexOf("Developer") > -1 Then 'Check for Enterprise edition of SQL Server.
            EnterpriseOptions.Visible = True
            StandardDefragmentationOptions.Visible = False

            ' The bands use strict greater-than: 42.5 advises an online rebuild, exactly 30 falls
            ' to reorganize, and exactly 5 falls to the do-nothing branch. Label11 and Label9 are
            ' green above 30, while Label6 and Label12 are green between 5 and 30.
            If m_fragmentation > 30 Then
                m_advice = "With fragmentation > 30 using " + edition + ".  It is recommended to REBUILD this index in ONLINE Mode." + ControlChars.NewLine + m_advice
                Label11.Text = "Recommended option for a high server load now.  Build the script and run it at a slow time."
                Label11.ForeColor = Color.Green
                Label9.Text = "Recommended option if your server load is low now."
                Label9.ForeColor = Color.Green

                Label6.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label6.ForeColor = Color.Red
                Label12.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label12.ForeColor = Color.Red
            ElseIf m_fragmentation > 5 Then
                m_advice = "With fragmentation > 5 and < 30 using " + edition + ".  It is recommended to REORGANIZE this index." + ControlChars.NewLine + m_advice
                Label11.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label11.ForeColor = Color.Red
                Label9.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label9.ForeColor = Color.Red

                Label6.Text = "Recommended option if your server load is low now."
                Label6.ForeColor = Color.Green
                Label12.Text = "Recommended option for a high server load now.  Build the script and run it at a slow time."
                Label12.ForeColor = Color.Green
            Else
                m_advice = "With fragmentation < 5 it is recommended to do nothing with this index at this time." + ControlChars.NewLine + m_advice
                Label11.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label11.ForeColor = Color.Blue
                Label9.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label9.ForeColor = Color.Blue

                Label6.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label6.ForeColor = Color.Blue
                Label12.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label12.ForeColor = Color.Blue
            End If
        Else
            ' Other editions get no online option, so any value above 5 advises reorganizing; 45
            ' reorganizes here, while on Enterprise it would rebuild.
            EnterpriseOptions.Visible = False
            StandardDefragmentationOptions.Visible = True

            If m_fragmentation > 5 Then
                m_advice = "With fragmentation > 5 " + edition + ".  It is recommended to REORGANIZE this index." + ControlChars.NewLine + m_advice
                Label10.Text = "Not recommended as it takes the index offline to rebuild."
                Label10.ForeColor = Color.Red
                Label13.Text = "Not recommended as it takes the index offline to rebuild."
                Label13.ForeColor = Color.Red

                Label8.Text = "Recommended option if your server load is low now."
                Label8.ForeColor = Color.Green
                Label14.Text = "Recommended option for a high server load now.  Build the script and run it at a slow time."
                Label14.ForeColor = Color.Green
            Else
                m_advice = "With fragmentation < 5 it is recommended to do nothing with this index at this time." + ControlChars.NewLine + m_advice
                Label10.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label10.ForeColor = Color.Blue
                Label13.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label13.ForeColor = Color.Blue

                Label8.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label8.ForeColor = Color.Blue
                Label14.Text = "Not recommended due to the current fragmentation percentage of " + m_fragmentation.ToString + "%"
                Label14.ForeColor = Color.Blue
            End If
        End If

        ' Both option panels take the advice box's horizontal extent, and the progress box is laid
        ' exactly over the enterprise panel so it covers that panel once shown.
        EnterpriseOptions.Left = AdviceBox.Left
        EnterpriseOptions.Width = AdviceBox.Width

        StandardDefragmentationOptions.Left = AdviceBox.Left
        StandardDefragmentationOptions.Width = AdviceBox.Width

        ActionGroupBox.Left = EnterpriseOptions.Left
        ActionGroupBox.Top = EnterpriseOptions.Top
        ActionGroupBox.Width = EnterpriseOptions.Width
        ActionGroupBox.Height = EnterpriseOptions.Height

        ' Set last so the prepended recommendation is included.
        AdviceBox.Text = m_advice
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Opens the help page in the default browser; the link label below opens the same page.
        System.Diagnostics.Process.Start("http://docs.example/Fragmented-Index-Advisor")
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://docs.example/Fragmented-Index-Advisor")
    End Sub

    ''' <summary>
    ''' Any edit is replaced by m_advice, so the box only ever shows what the code has stored there.
    ''' </summary>
    Private Sub AdviceBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdviceBox.TextChanged
        AdviceBox.Text = m_advice
    End Sub

    Private Sub Reorganize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Reorganize.Click
        ' Turns on the cross-thread check, so any access to a control from a worker's DoWork
        ' throws instead of going unnoticed.
        Control.CheckForIllegalCrossThreadCalls = True
        ' Closing brackets in the index name are doubled so the name stays one bracketed
        ' identifier: IX]a becomes [IX]]a]. The table name is inserted as given.
        m_tsql = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REORGANIZE" + " WITH ( LOB_COMPACTION = ON );"

        Dim strmsg As String = "You are about to run the following script: " + ControlChars.NewLine + ControlChars.NewLine +
            m_tsql + ControlChars.NewLine + ControlChars.NewLine + "Are you sure you want to run this now?" + ControlChars.NewLine + ControlChars.NewLine +
        "For large index defragmentation it may be better to copy the script and run it in SQL Server Management Studio."
        Dim strTitle As String = "Reorganize Index"
        ' DefaultButton2 makes Cancel the default, so pressing Enter does not run the statement.
        Dim intStyle As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2
        If MsgBox(strmsg, intStyle, strTitle) = MsgBoxResult.Ok Then
            ActionGroupBox.Visible = True
            ActionGroupBox.Text = "Reorganizing Index ... Stand by"
            Label15.Text = "Executing: " + ControlChars.NewLine + m_tsql
            ' The repaints and the short sleep let the progress box and the statement appear
            ' before the worker starts.
            Label15.Refresh()
            Refresh()
            Threading.Thread.Sleep(100)
            ' RunWorkerAsync throws if this worker is already busy; ShowDialog refuses to open
            ' while any of the three workers runs.
            BackgroundWorker1.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so it uses only fields and touches no controls. The statement
    ''' is rebuilt from m_index and m_table with its line breaks removed, so it runs as a single
    ''' line.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        m_tsql = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REORGANIZE" + " WITH ( LOB_COMPACTION = ON );"
        m_tsql = m_tsql.Replace(ControlChars.NewLine, "")
        ' Pooling=false gives each run its own physical connection, which is closed when the
        ' command ends; App tags the session with the program's name.
        Dim sqlconn As New SqlConnection(m_datasourceString + ";App=Database Health Monitor;database=" + m_databaseName + ";Pooling=false;")
        Dim sqlcmd As New SqlCommand(m_tsql)
        sqlcmd.Connection = sqlconn
        ' An exception from Open, like one from ExecuteNonQuery, ends DoWork and reaches
        ' RunWorkerCompleted as e.Error.
        sqlconn.Open()
        Try
            ' Zero removes the command timeout, so a long reorganize runs until the server
            ' finishes it.
            sqlcmd.CommandTimeout = 0
            sqlcmd.ExecuteNonQuery()
        Finally
            sqlcmd.Connection.Close()
            sqlconn.Close()
            sqlcmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Raised on the UI thread, so it can append the outcome under the statement already shown in
    ''' Label15.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            Label15.Text += ControlChars.NewLine + "Failed: " + e.Error.Message
        Else
            Label15.Text += ControlChars.NewLine + "Complete..."
        End If
    End Sub

    Private Sub ReorganizeStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReorganizeStandard.Click
        ' The standard-edition button shares the enterprise reorganize path, including the
        ' confirmation and BackgroundWorker1.
        Reorganize_Click(sender, e)
    End Sub

    Private Sub ReorganizeScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReorganizeScript.Click
        ' Only shows the statement, with its line breaks, in the advice box; nothing is run and
        ' m_tsql is left unchanged.
        Dim script As String = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REORGANIZE" + " WITH ( LOB_COMPACTION = ON );"
        m_advice = script
        AdviceBox.Text = m_advice
    End Sub


    Private Sub OnlineRebuildNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineRebuildNow.Click
        ' ONLINE = ON keeps the index usable during the rebuild; only the enterprise panel offers
        ' this option.
        m_tsql = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REBUILD" + " WITH (ONLINE = ON);"
        Dim strmsg As String = "You are about to run the following script: " + ControlChars.NewLine + m_tsql +
            ControlChars.NewLine + "Are you sure you want to run this now?"
        Dim strTitle As String = "Rebuild Index"
        Dim intStyle As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2
        If MsgBox(strmsg, intStyle, strTitle) = MsgBoxResult.Ok Then
            ActionGroupBox.Visible = True
            ActionGroupBox.Text = "Rebuilding Index ... Stand by"
            Label15.Text = "Executing: " + ControlChars.NewLine + m_tsql
            Refresh()
            Threading.Thread.Sleep(100)
            ' BackgroundWorker2 builds the same online statement itself rather than reading
            ' m_tsql.
            BackgroundWorker2.RunWorkerAsync()
        End If
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first, so each start of the timer gives at most one run.
        Timer1.Enabled = False
        If m_timerMode = "RunQuery" Then
            ExecuteQuery(m_tsql)
        End If
    End Sub
    ''' <summary>
    ''' Runs the given statement synchronously on the caller's thread with no timeout, so the caller
    ''' waits until the server finishes.
    ''' </summary>
    Sub ExecuteQuery(ByVal tsql As String)

        Dim sqlconn As New SqlConnection(m_datasourceString + ";App=Database Health Monitor;database=" + m_databaseName + ";Pooling=false;")
        Dim sqlcmd As New SqlCommand(tsql)
        sqlcmd.Connection = sqlconn
        sqlconn.Open()
        sqlcmd.CommandTimeout = 0
        sqlcmd.ExecuteNonQuery()
        sqlcmd.Connection.Close()
        sqlconn.Close()

    End Sub

    Private Sub RebuildOnlineScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RebuildOnlineScript.Click
        Dim script As String = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REBUILD" + " WITH (ONLINE = ON);"
        m_advice = script
        AdviceBox.Text = m_advice
    End Sub

    Private Sub OfflineRebuild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OfflineRebuild.Click
        ' A plain REBUILD with no options; the confirmation warns that the index cannot be used
        ' while it is rebuilt.
        m_tsql = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REBUILD" + ";"
        Dim strmsg As String = "You are about to run the following script: " + ControlChars.NewLine + ControlChars.NewLine + m_tsql +
            ControlChars.NewLine + ControlChars.NewLine + "This index will not be usable while it is being rebuilt." +
        ControlChars.NewLine + "Are you sure you want to run this now?" + ControlChars.NewLine + ControlChars.NewLine +
        "For large index defragmentation it may be better to copy the script and run it in SQL Server Management Studio."
        Dim strTitle As String = "Rebuild Index"
        Dim intStyle As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2
        If MsgBox(strmsg, intStyle, strTitle) = MsgBoxResult.Ok Then
            ActionGroupBox.Visible = True
            ActionGroupBox.Text = "Rebuilding Index ... Stand by"
            Label15.Text = "Executing: " + ControlChars.NewLine + m_tsql
            Refresh()
            Threading.Thread.Sleep(100)
            BackgroundWorker3.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Button5 is a second trigger for the reorganize script.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ReorganizeScript_Click(sender, e)
    End Sub

    Private Sub RebuildOfflineScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RebuildOfflineScript.Click
        Dim script As String = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REBUILD" + ";"
        m_advice = script
        AdviceBox.Text = m_advice
    End Sub

    ''' <summary>
    ''' Same pattern as BackgroundWorker1, but runs the online rebuild on its own unpooled
    ''' connection.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        m_tsql = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
         " REBUILD" + " WITH (ONLINE = ON);"
        m_tsql = m_tsql.Replace(ControlChars.NewLine, "")
        Dim sqlconn As New SqlConnection(m_datasourceString + ";App=Database Health Monitor;database=" + m_databaseName + ";Pooling=false;")
        Dim sqlcmd As New SqlCommand(m_tsql)
        sqlcmd.Connection = sqlconn
        sqlconn.Open()
        Try
            sqlcmd.CommandTimeout = 0
            sqlcmd.ExecuteNonQuery()
        Finally
            sqlcmd.Connection.Close()
            sqlconn.Close()
            sqlcmd.Dispose()
        End Try
    End Sub

    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            Label15.Text += ControlChars.NewLine + "Failed: " + e.Error.Message
        Else
            Label15.Text += ControlChars.NewLine + "Complete..."
        End If
    End Sub

    ''' <summary>
    ''' Runs the offline rebuild; once line breaks are removed, the statement matches the one
    ''' OfflineRebuild_Click showed for confirmation.
    ''' </summary>
    Private Sub BackgroundWorker3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        m_tsql = "ALTER INDEX [" + Replace(m_index, "]", "]]") + "] " + ControlChars.NewLine + " ON " + m_table + ControlChars.NewLine +
          " REBUILD;"
        m_tsql = m_tsql.Replace(ControlChars.NewLine, "")
        Dim sqlconn As New SqlConnection(m_datasourceString + ";App=Database Health Monitor;database=" + m_databaseName + ";Pooling=false;")
        Dim sqlcmd As New SqlCommand(m_tsql)
        sqlcmd.Connection = sqlconn
        sqlconn.Open()
        Try
            sqlcmd.CommandTimeout = 0
            sqlcmd.ExecuteNonQuery()
        Finally
            sqlcmd.Connection.Close()
            sqlconn.Close()
            sqlcmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reports the offline rebuild's outcome under the statement in Label15.
    ''' </summary>
    Private Sub BackgroundWorker3_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            Label15.Text += ControlChars.NewLine + "Failed: " + e.Error.Message
        Else
            Label15.Text += ControlChars.NewLine + "Complete..."
        End If
    End Sub
End Class
