' Shows the largest clustered indexes of one database as a stacked-bar list. The constructor first
' records the main form and database and builds six column headers. It then reads an optional
' minimum-row setting, which changes both the page title and the value handed to the query. Last,
' it runs the query from resources through the base class and widens columns when rows came back.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Public Class BigClustered
    Inherits AutomaticHorizontalBarListview

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        MyBase.New()
        Try
            SetInitialParams(mainFormIn, database, False)

            setupControls()
            Dim s As String = "Big Clustered Indexes"

            Dim settings As New MyXmlSettingsFile
            ' An empty setting means no filter, so the title stays plain and "0" is passed
            ' instead; "1000" gives "Big Clustered Indexes (filtered greater than 1000 rows)" and
            ' passes "1000".
            Dim minRows As String = settings.GetValue("MinRowsClusteredIndexes", "")

            If Len(minRows) > 0 Then
                s += " (filtered greater than " & minRows & " rows)"
            Else
                minRows = "0"
            End If

            setPageName(s)
            setQuery(My.Resources.tsqlBigClusteredIndexes)
            showStackedBarPanelWithParamsForDatabase(5, 0, 1, 2, "No big clustered indexes in this database", minRows)

            ' Resizing is skipped when the query returned nothing.
            If (lv.Items.Count > 0) Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, 3, 5, -1, -1)
            End If

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            ' The main form's existing list views and charts are cleared before headers are built
            ' for this page.
            mainForm.removeAllListViewsAndCharts()
            lv.MakeColumnHeaders("Row", 60, HorizontalAlignment.Center, _
                                 "Size Per Row", 100, HorizontalAlignment.Center, _
                                 "Table", 200, HorizontalAlignment.Center, _
                                 "Index", 100, HorizontalAlignment.Left, _
                                 "Rows", 100, HorizontalAlignment.Center, _
                                 "Columns", 100, HorizontalAlignment.Left _
                                 )


        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

End Class
