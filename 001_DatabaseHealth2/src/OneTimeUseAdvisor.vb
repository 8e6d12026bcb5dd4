Public Class OneTimeUseAdvisor
    Inherits Form

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal query As String) As DialogResult
        Throw New NotImplementedException()
    End Function
End Class
