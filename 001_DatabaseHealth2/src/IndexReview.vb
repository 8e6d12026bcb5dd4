Public Class IndexReview
    Inherits Form

    Public Sub SetConnectString(ByVal connectString As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub SetDatabaseName(ByVal databaseName As String)
        Throw New NotImplementedException()
    End Sub
End Class
