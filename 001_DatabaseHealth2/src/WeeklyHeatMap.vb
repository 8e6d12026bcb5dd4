Public Class WeeklyHeatMap
    Inherits Control

    Public Event ChartClicked(ByRef sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal tooltip As String)

    Public Sub setHidePercentNumber(ByVal hide As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Sub setChartPoint(ByVal day As String, ByVal hour As String, ByVal value As Integer, ByVal tooltip As String, ByVal additionalInfo As String)
        Throw New NotImplementedException()
    End Sub

End Class
