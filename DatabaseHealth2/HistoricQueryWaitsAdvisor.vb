Imports System.Data.SqlClient

''' <summary>
''' For one query of the historic waits report: its text, its database, and what it waited on over
''' the last 30 days in the history database, one row per wait type, longest first. Used through its
''' default instance, so every ShowDialog starts from an empty list.
''' </summary>
Public Class HistoricQueryWaitsAdvisor

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal mainForm As MainForm, ByVal query As String, ByVal serverName As String) As DialogResult
        Text = "Historic Query Waits for " & databaseName
        DatabaseLabel.Text = "Database: " & databaseName
        QueryTextBox.Text = query
        WaitsListView.Items.Clear()
        TotalLabel.Text = ""
        loadWaits(mainForm, databaseName, query, serverName)
        Return MyBase.ShowDialog()
    End Function

    Private Sub loadWaits(ByVal mainForm As MainForm, ByVal databaseName As String, ByVal query As String, ByVal serverName As String)
        Try
            Dim connection As SqlConnection = mainForm.connectSharedHistoryConnectionIfNotConnected()
            If connection Is Nothing Then
                TotalLabel.Text = "Historic reporting is not configured."
                Exit Sub
            End If
            ' The history database knows the instance by its monitoring name, as the report that
            ' opened this did.
            Dim instanceName As String = mainForm.FixupHistoricInstanceNameSelfMonitor(serverName)
            Dim command As New SqlCommand(My.Resources.tsqlHistoricQueryWaitsAdvisorFor30Days, connection)
            Dim q As New Query
            q.setQueryParamVarchar(command, "@instanceName", instanceName)
            q.setQueryParamVarchar(command, "@dbName", databaseName)
            command.Parameters.Add("@query", SqlDbType.NVarChar, -1).Value = query
            Dim reader As SqlDataReader = q.WrapExecuteReader(command, 90)
            Dim total As Long = 0
            While reader.Read
                Dim item As New ListViewItem(reader("WaitType").ToString())
                item.SubItems.Add(Format(reader("TotalWaitTime"), "#,##0"))
                item.SubItems.Add(reader("WaitCount").ToString())
                WaitsListView.Items.Add(item)
                total += CLng(reader("TotalWaitTime"))
            End While
            reader.Close()
            TotalLabel.Text = "Total wait time in the last 30 days: " & Format(total, "#,##0") & " ms"
        Catch ex As Exception
            TotalLabel.Text = ex.Message
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR)
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
