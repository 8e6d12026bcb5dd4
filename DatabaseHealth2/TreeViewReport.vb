' Base for tree-map reports: it holds a list view, a tree-map chart and a row counter for derived
' classes. configureChart has an empty body, so calling it changes nothing.
Imports DatabaseHealthComponents
Imports DatabaseHealthComponents.ChartsAndGraphs

Imports System.Windows.Forms

Public Class TreeViewReport
    Inherits ReportBaseClass

    Protected listView As New EnhancedListView
    Protected treeMap As New DatabaseHealthComponents.ChartsAndGraphs.TreeMapChart
    Protected rowsRead As Integer

    Protected Sub configureChart(ByVal xMember As String _
                                 , ByVal yMember As String _
                                 , Optional ByVal b3dEnabled As Boolean = True)

    End Sub
End Class
