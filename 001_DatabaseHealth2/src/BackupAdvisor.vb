Public Class BackupAdvisor
    Inherits Form

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal fileName As String, ByVal backupType As String) As DialogResult
        Throw New NotImplementedException()
    End Function
End Class
