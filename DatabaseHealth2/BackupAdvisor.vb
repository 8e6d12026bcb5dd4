Imports System.Data.SqlClient

''' <summary>
''' Advice for one backup of the Backups page: how to restore it, by its type, and a check that
''' the backup file can be read (RESTORE VERIFYONLY on the server). Used through its default
''' instance, so each ShowDialog starts from an empty result.
''' </summary>
Public Class BackupAdvisor

    Private m_database As Database = Nothing
    Private m_fileName As String = ""

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal fileName As String, ByVal backupType As String) As DialogResult
        m_database = New Database(dataSource, databaseName)
        m_fileName = fileName
        Text = "Backup Advisor - " & databaseName
        FileNameLabel.Text = fileName
        BackupTypeLabel.Text = backupType
        ResultLabel.Text = ""

        ' Names and file are quoted as T-SQL identifiers and strings: "a]b" gives "[a]]b]", "o'k"
        ' gives N'o''k'.
        Dim db As String = "[" & databaseName.Replace("]", "]]") & "]"
        Dim disk As String = "N'" & fileName.Replace("'", "''") & "'"
        Select Case backupType
            Case "Full"
                RecommendationTextBox.Text = "A full backup is where every restore of " & db & " starts. Restore it WITH NORECOVERY, then the latest differential backup taken after it and the log backups after that, and finish WITH RECOVERY." & vbCrLf & vbCrLf &
                    "RESTORE DATABASE " & db & " FROM DISK = " & disk & " WITH NORECOVERY;" & vbCrLf &
                    "RESTORE DATABASE " & db & " WITH RECOVERY;"
            Case "Differential"
                RecommendationTextBox.Text = "A differential backup holds the changes since the last full backup. Restore that full backup WITH NORECOVERY first, then this one, then the log backups taken after it." & vbCrLf & vbCrLf &
                    "RESTORE DATABASE " & db & " FROM DISK = " & disk & " WITH NORECOVERY;" & vbCrLf &
                    "RESTORE DATABASE " & db & " WITH RECOVERY;"
            Case "Log"
                RecommendationTextBox.Text = "A log backup is restored after the full (and differential) backup it follows and every log backup before it, each WITH NORECOVERY." & vbCrLf & vbCrLf &
                    "RESTORE LOG " & db & " FROM DISK = " & disk & " WITH NORECOVERY;" & vbCrLf &
                    "RESTORE DATABASE " & db & " WITH RECOVERY;"
            Case Else
                RecommendationTextBox.Text = "RESTORE DATABASE " & db & " FROM DISK = " & disk & " WITH NORECOVERY;"
        End Select
        Return MyBase.ShowDialog()
    End Function

    ''' <summary>
    ''' The server reads the whole backup file and checks it, without restoring it.
    ''' </summary>
    Private Sub VerifyButton_Click(sender As Object, e As EventArgs) Handles VerifyButton.Click
        ResultLabel.Text = "Verifying ..."
        ResultLabel.Refresh()
        Dim connection As New SqlConnection(m_database.getFullDataSourceString() & ";Pooling=false;")
        Try
            connection.Open()
            Dim command As New SqlCommand("RESTORE VERIFYONLY FROM DISK = @fileName; -- DatabaseHealth", connection)
            command.CommandTimeout = 0
            command.Parameters.Add("@fileName", SqlDbType.NVarChar, 260).Value = m_fileName
            command.ExecuteNonQuery()
            ResultLabel.Text = "The backup set is valid."
        Catch ex As SqlException
            ResultLabel.Text = ex.Errors(0).Message
        Catch ex As Exception
            ResultLabel.Text = ex.Message
        Finally
            connection.Close()
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
