' Base for half-pie reports: it holds a list view, a half-pie chart and a row counter for derived
' classes. setChartPoint adds slices whose colours follow the order they were added.
Imports DatabaseHealthComponents

Imports System.Windows.Forms

Public Class HalfPieReport
    Inherits ReportBaseClass

    Protected listView As New EnhancedListView
    Protected pieChart As New DatabaseHealthComponents.ChartsAndGraphs.HalfPie
    Protected rowsRead As Integer

    Public Sub setChartPoint(pointValue As Integer, labelPath As String, detail As String)
        ' The point count before adding is used as the palette index, so the first slice gets
        ' colour 0, the second colour 1, and so on.
        pieChart.AddPoint(pointValue, labelPath, detail, ColorHelper.getPaletteForCharts(pieChart.getPointCount), ColorHelper.getForegroundPaletteForCharts(pieChart.getPointCount))
    End Sub

    Protected Sub configureChart(ByVal xMember As String _
                                 , ByVal yMember As String _
                                 , Optional ByVal b3dEnabled As Boolean = True)

    End Sub
End Class
