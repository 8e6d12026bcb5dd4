' Estimates how much storage each column of one table uses and shows each column's share of the
' total in a modal dialog. ShowDialog records the database and table, and the Load handler opens a
' non-pooled connection and starts a BackgroundWorker that hands that connection and the table
' name to a TableSizeAdvisorBackground. Progress reports arrive on the UI thread: "Init" adds one
' row per column, and "ProcessRow" fills in a row's byte count and adds it to a running total. On
' completion each row's percentage is computed from that total. Reopening the dialog for the same
' database and table skips the reload and keeps the earlier results.
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.ComponentModel
Imports DatabaseHealthComponents
Imports DatabaseOverview

Public Class TableSizeAdvisor
    Private m_database As Database
    ''' <summary>
    ''' Together with m_tableName, this identifies what the list currently shows; ShowDialog
    ''' compares against both to decide whether Load must rebuild it.
    ''' </summary>
    Private m_cacheDatabaseName As String = ""
    Private m_tableName As String = ""

    Private m_timerMode As String = ""
    Private m_timerCount As Integer = 0
    ''' <summary>
    ''' Counts the rows added by "Init" reports and bounds the percentage loop on completion.
    ''' m_totalBytes sums every "ProcessRow" value.
    ''' </summary>
    Private m_numColumns As Long = 0
    Private m_totalBytes As Long = 0
    Private m_skipLoad As Boolean = False
    Private m_last_elapsed_time As TimeSpan

    Private m_connection As SqlConnection = New SqlConnection()

    Public Overloads Function ShowDialog(ByRef database As Database, ByVal tableName As String) As DialogResult
        ' For example, a second call with the same database and the same table sets m_skipLoad, so
        ' Load leaves the list and the connection as they were.
        If m_cacheDatabaseName = database.getDatabaseName() And m_tableName = tableName Then
            m_skipLoad = True
        Else
            m_skipLoad = False
            bePatientLabel.Visible = True
            m_database = database
            m_cacheDatabaseName = database.getDatabaseName()
            m_tableName = tableName
            ' Counters are reset so totals from the previous table cannot mix into the new
            ' percentages.
            m_timerCount = 0
            m_numColumns = 0
            m_totalBytes = 0
        End If

        Return MyBase.ShowDialog

    End Function


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Closes the connection here only when no worker is running; otherwise the worker's own
        ' completion handler closes the connection it was given.
        If m_worker Is Nothing AndAlso m_connection IsNot Nothing Then m_connection.Close()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TableSizeAdvisor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not m_skipLoad Then
            Label1.Text = "Table: " & m_tableName
            ListView1.MakeColumnHeaders("Ordinal", 50, HorizontalAlignment.Left, "Column", 150, HorizontalAlignment.Left, "Type", 120, HorizontalAlignment.Left, "Est. Size", 90, HorizontalAlignment.Center, "", 0, HorizontalAlignment.Center, "Percent", 90, HorizontalAlignment.Center)
            ListView1.Items.Clear()

            ' With Pooling=false, Close releases the physical connection instead of returning it
            ' to a pool.
            m_connection = New SqlConnection(m_database.getFullDataSourceString() + ";Pooling=false;")
            m_connection.Open()

            StartThread()
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://www.dbtools.example/Table-Size-Advisor")
    End Sub

    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox1.Click
        Process.Start("http://www.dbtools.example/Table-Size-Advisor")
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            MessageBox.Show("Error: " & e.Error.Message)

        Else
            Try

                ' Rows whose raw byte cell is still empty were never processed and are skipped. A
                ' column of 250 bytes out of a total of 1000 shows 25.00.
                For intIndex As Integer = 0 To m_numColumns - 1
                    If ListView1.Items(intIndex).SubItems(4).Text.Length > 0 Then
                        Dim lValue As Long = CLng(ListView1.Items(intIndex).SubItems(4).Text)
                        ' The guard avoids dividing by zero when every reported size is zero.
                        If m_totalBytes > 0 Then ListView1.Items(intIndex).SubItems(5).Text = Format((lValue / m_totalBytes) * 100, "0.00")
                    End If
                Next
            Catch ex As Exception
                DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
            End Try

        End If

        ' Clears m_worker only when this completion belongs to the current worker, so a finishing
        ' earlier worker cannot drop the reference to a newer one.
        If sender Is m_worker Then m_worker = Nothing
        bePatientLabel.Visible = False

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Dim state As TableSizeAdvisorBackground.CurrentState = e.UserState
        ' Row layout: ordinal, name and type, then sub-items 3 (formatted size), 4 (raw bytes,
        ' under the zero-width column), 5 (percent) and 6.
        If state.stateType = "Init" Then ' setup listview1 columns
            Dim listItem As New ListViewItem
            m_numColumns += 1
            listItem.Text = state.strValue0
            listItem.SubItems.Add(state.strValue1)
            listItem.SubItems.Add(state.strValue2)
            listItem.SubItems.Add("") ' estimated bytes
            listItem.SubItems.Add("") ' number of bytes
            listItem.SubItems.Add("") ' Percent of total
            listItem.SubItems.Add("")
            ListView1.Items.Add(listItem)
        ElseIf state.stateType = "ProcessRow" Then
            ' intValue is the row index, so it relies on the rows having been added by "Init"
            ' reports in the same order.
            ListView1.Items(state.intValue).SubItems(3).Text = NumberFormatter.BytesAsString(state.lValue) ' estimated bytes
            ' The raw number goes in the hidden column so RunWorkerCompleted can parse it back
            ' with CLng; the formatted text in sub-item 3 could not be parsed that way.
            ListView1.Items(state.intValue).SubItems(4).Text = state.lValue ' number of bytes
            m_totalBytes += state.lValue
        ElseIf state.stateType = "Complete" Then
            bePatientLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Runs off the UI thread; the background object reports back through the worker, whose
    ''' progress and completion events run on the UI thread.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Get the BackgroundWorker that raised this event.

        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        ' Assign the result of the computation
        ' to the Result property of the DoWorkEventArgs
        ' object. This is will be available to the 
        ' RunWorkerCompleted eventhandler.
        CType(e.Argument, TableSizeAdvisorBackground).LoadTableSizeData(worker, e)


    End Sub

    ''' <summary>
    ''' Non-Nothing while a load is running; the OK button and RunWorkerCompleted both test it.
    ''' </summary>
    Dim m_worker As ComponentModel.BackgroundWorker = Nothing

    Sub StartThread()
        ' CancelAsync only requests cancellation; the earlier worker stops only once its own code
        ' checks for it.
        If m_worker IsNot Nothing Then m_worker.CancelAsync()
        m_worker = New BackgroundWorker()
        With m_worker
            ' Tell the background worker to raise 
            ' ProgressChanged and RunWorkerCompleted
            ' events. 
            .WorkerReportsProgress = True
            .WorkerSupportsCancellation = True

            ' Assign event handlers for the background operation, 
            ' progress report, and completed events.
            AddHandler .DoWork, AddressOf BackgroundWorker1_DoWork
            AddHandler .ProgressChanged, AddressOf BackgroundWorker1_ProgressChanged
            AddHandler .RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted
            ' The connection handed to this worker is closed once the worker has finished with it.
            Dim workerConnection As SqlConnection = m_connection
            AddHandler .RunWorkerCompleted, Sub(s As Object, ev As RunWorkerCompletedEventArgs) workerConnection.Close()

            ' Specify the parameters passed to the 
            ' DoWork event handler. 
            m_numColumns = 0
            Dim background As New TableSizeAdvisorBackground
            background.m_sharedConnection = m_connection
            background.m_tableName = m_tableName
            .RunWorkerAsync(background)

        End With
    End Sub

End Class
