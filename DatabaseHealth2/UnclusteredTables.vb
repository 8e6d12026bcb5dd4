''' <summary>
''' Builds a report page for one database with Row, Schema, Table and Num Rows columns, following
''' the same sequence as the other AutomaticHorizontalBarListview pages. It sets the inherited
''' parameters, defines the columns, names the page, supplies the query resource and calls the
''' inherited display routine.
''' </summary>
Public Class UnclusteredTables
    Inherits AutomaticHorizontalBarListview


    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try

            SetInitialParams(mainFormIn, database, False)
            setupControls()

            setPageName("Unclustered Tables")
            setQuery(My.Resources.tsqlMissingClusteredIndexesForDB)
            showStackedBarPanelWithParamsForDatabase(4, 2, 2, 3, "", "")

            ' Best-fit sizing applies only to the first three columns and only when rows came
            ' back, so Num Rows keeps its 100-pixel width.
            If lv.Items.Count > 0 Then
                lv.resizeColumnBestFit(0)
                lv.resizeColumnBestFit(1)
                lv.resizeColumnBestFit(2)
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
                                    "Num Rows",
                                    100, HorizontalAlignment.Center})

        Catch ex As Exception
            HandleException(ex, "")
        End Try

    End Sub

End Class
