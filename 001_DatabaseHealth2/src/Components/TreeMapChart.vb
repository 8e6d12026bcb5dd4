Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    Public Class TremapEventArgs
        Inherits EventArgs
        Public textClicked As String
    End Class

    Public Class TreeMapChart
        Inherits Control

        Public Event ChartClicked(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub AddPoint(ByVal value As Integer, ByVal label As String, ByVal tooltip As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetColorMode(ByVal value As Integer, ByVal colorMode As Integer)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
