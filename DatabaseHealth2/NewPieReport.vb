Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Class to support reports that use both a pie chart and listview.
''' </summary>
Public Class NewPieReport
    Inherits ReportBaseClass

    ' listview linked to the chart
    Protected listView As EnhancedListView = New EnhancedListView()

    ' The main chart
    Protected pieChart As PieChart = New PieChart()

    ' Rows read from the database
    Protected rowsRead As Integer
    ' Confgigure the X and Y values of the chart and set 3d
    Protected Sub configureChart(xMember As String, yMember As String,
                        Optional b3dEnabled As Boolean = True)
    End Sub

End Class
