Public Class ConfigureHistoricDatabase
    Inherits Form

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal mainForm As MainForm, ByVal serverName As String) As DialogResult
        Throw New NotImplementedException()
    End Function
End Class
