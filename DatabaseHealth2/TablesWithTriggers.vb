''' <summary>
''' Builds a report page for one database with Row, Schema, Table and Triggers columns, on top of
''' AutomaticHorizontalBarListview. The constructor sets the inherited parameters and defines the
''' columns. It then names the page and passes the query resource to the inherited display call.
''' </summary>
Public Class TablesWithTriggers
    Inherits AutomaticHorizontalBarListview


    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try

            SetInitialParams(mainFormIn, database, False)
            ' Defines the columns before the query is set and shown below.
            setupControls()

            setPageName("Tables With Triggers")
            setQuery(My.Resources.tsqlTablesWithTriggers)
            showStackedBarPanelWithParamsForDatabase(3, 2, 2, 3, "", "")

            ' When no rows come back, the widths set in setupControls are kept.
            If lv.Items.Count > 0 Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, -1, -1, -1)
            End If

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try

            mainForm.removeAllListViewsAndCharts()
            lv.MakeColumnHeaders({"Row",
                                    60, HorizontalAlignment.Center,
                                    "Schema",
                                    200, HorizontalAlignment.Center,
                                    "Table",
                                    250, HorizontalAlignment.Center,
                                    "Triggers",
                                    100, HorizontalAlignment.Center})

        Catch ex As Exception
            HandleException(ex, "")
        End Try

    End Sub

End Class
