Public Class OrphanUsersReport
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Throw New NotImplementedException()
    End Sub
End Class
