Namespace Global.DatabaseHealthComponents.ChartsAndGraphs

    Public Class HalfPieEventArgs
        Inherits EventArgs
        Public indexClicked As Integer
        Public name As String
    End Class

    Public Class HalfPie
        Inherits Control

        Public Event ChartClicked(ByVal sender As Object, ByVal ea As HalfPieEventArgs)

        Public Sub AddPoint(ByVal value As Long, ByVal label As String, ByVal tooltip As String, ByVal backColor As Color, ByVal foreColor As Color)
            Throw New NotImplementedException()
        End Sub

        Public Function getPointCount() As Integer
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
