Public Class LoginsForInstance
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, ByVal filter As String)
        Throw New NotImplementedException()
    End Sub
End Class
