Public Class BlockingHeatMapHistoric
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database, instanceBeingMonitored As String)
        Throw New NotImplementedException()
    End Sub
End Class
