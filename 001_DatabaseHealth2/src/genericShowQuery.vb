Public Class genericShowQuery
    Inherits Form

    Public Overloads Function ShowDialog(ByVal database As Database, ByVal query As String, ByVal title As String, ByVal runQuery As Boolean) As DialogResult
        Throw New NotImplementedException()
    End Function

    Public Overloads Function ShowDialog(ByVal dataSource As String, ByVal databaseName As String, ByVal query As String, ByVal title As String, ByVal runQuery As Boolean) As DialogResult
        Throw New NotImplementedException()
    End Function

    Public Overloads Function ShowDialog(ByVal query As String, ByVal title As String) As DialogResult
        Throw New NotImplementedException()
    End Function
End Class
