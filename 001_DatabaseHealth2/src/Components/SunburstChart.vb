Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    Public Class SunburstChart
        Inherits Control

        Public Sub AddPoint(ByVal value As Integer, ByVal path As String, ByVal tooltip As String, ByVal backColor As Color, ByVal foreColor As Color)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetDisableDrawing(ByVal disable As Boolean)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
