''' <summary>
''' Builds the identity column usage page on a base class that runs a query and fills the list view
''' lv. The constructor sets the headers and the page name, sets the query from a resource, then has
''' the base run it and show either the results or the none-found message. Column widths are fitted
''' only after that call, once rows exist.
''' </summary>
Public Class IdentityColumnUsage
    Inherits AutomaticHorizontalBarListview

    Sub New(ByRef mainFormIn As MainForm,
            ByRef database As Database)

        Try
            SetInitialParams(mainFormIn, database, False)
            setupControls()

            setPageName("Identity Column Usage")

            setQuery(My.Resources.tsqlIdentityColumnUsage)

            showStackedBarPanelWithParamsForDatabase(5, 0, 0, 5, "There are no identity columns in the database.")

            'Size columns to contents
            If lv.Items.Count > 0 Then
                lv.resizeColumnBestFit(1)
                lv.resizeColumnBestFit(2)
                lv.resizeColumnBestFit(3)
                lv.resizeColumnBestFit(4)
                lv.resizeColumnBestFit(5)

            End If

        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub setupControls()
        Try
            ' Clears earlier report controls from the main form before the new headers are made.
            mainForm.removeAllListViewsAndCharts()

            lv.MakeColumnHeaders(
                {
                    "Row", 60, HorizontalAlignment.Center,
                    "Percent", 60, HorizontalAlignment.Center,
                    "Schema", 200, HorizontalAlignment.Center,
                    "Table", 250, HorizontalAlignment.Center,
                    "Column", 100, HorizontalAlignment.Center,
                    "Last ID", 100, HorizontalAlignment.Center
                    })

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
