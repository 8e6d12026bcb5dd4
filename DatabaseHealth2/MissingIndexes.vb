' Builds a report of indexes that SQL Server's missing-index statistics suggest for the current
' database. The constructor runs a fixed query and fills a list view and a half-pie chart from the
' same reader rows. It then swaps them into the main form, or shows a none-found message when no
' rows came back. Double-clicking a list row or clicking a chart slice opens MissingIndexAdvisor
' for the table and column lists of that row. Query plumbing, error display and the shared
' mainForm, database, reader, listView and pieChart state come from the base report class.
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports DatabaseHealth2.EnhancedListView
Imports DatabaseHealthComponents.ChartsAndGraphs

Public Class MissingIndexes
    Inherits HalfPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            ' The query ranks suggestions by average query cost times average percent impact times
            ' total seeks plus scans. For example, cost 2.5, impact 40, 10 seeks and 2 scans give
            ' 2.5 * 40 * 12 = 1200. The query strips the leading "[db]." from the statement, so
            ' "[Sales].[dbo].[Orders]" becomes "[dbo].[Orders]". It turns null column lists into
            ' empty strings and keeps the 100 costliest rows. READ UNCOMMITTED keeps the query
            ' from taking shared locks while it reads the DMVs.
            Dim root As XElement = <code><![CDATA[
SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED
SELECT TOP 100
    ROUND(s.avg_total_user_cost *
	      s.avg_user_impact * 
	      (s.user_seeks + s.user_scans ),0) AS [Total Cost]
    ,replace(d.[statement], '[' + db_name(db_id()) + '].', '') AS [Table Name]
    ,isnull(equality_columns, '') as equality
    ,isnull(inequality_columns, '') as inequality
    ,isnull(included_columns, '') as included
FROM sys.dm_db_missing_index_groups g
INNER JOIN sys.dm_db_missing_index_group_stats s ON s.group_handle = g.index_group_handle
INNER JOIN sys.dm_db_missing_index_details d ON d.index_handle = g.index_handle
where d.database_id = db_id()
ORDER BY [Total Cost] DESC; -- DatabaseHealth
]]></code>

            ' The XML literal's Value returns the CDATA text, which keeps the multi-line T-SQL
            ' free of string concatenation.
            Dim tsql As String = root.Value
            ' SetInitialParams must run first because it assigns mainForm and database, which
            ' every later step uses.
            SetInitialParams(mainFormIn, database)
            mainForm.startProgressBar()
            setupControls()
            ' OpenQuery reports its own errors and returns False. In that case nothing is loaded
            ' or shown, but the progress bar is still finished.
            If OpenQuery(tsql) = True Then
                LoadFromReader()
                CloseQuery()
                ShowControls()
            End If
            mainForm.FinishProgressBar()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            listView.Name = "Missing Indexes"
            ' The six columns hold sub-items 0 to 5. The event handlers rely on this order: 2 is
            ' the table, 3 the equality columns, 4 the inequality columns and 5 the included
            ' columns.
            listView.MakeColumnHeaders("Row", 45, HorizontalAlignment.Center, _
                                            "Cost", 70, HorizontalAlignment.Center, _
            "Table Name", 180, HorizontalAlignment.Center, _
                                            "Equality Columns", 180, HorizontalAlignment.Center, _
            "Inequality Columns", 180, HorizontalAlignment.Center, _
                                            "Included Colmns", 450, HorizontalAlignment.Left)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            ' rowsRead is counted in LoadFromReader, so zero means the query returned no
            ' suggestions.
            If rowsRead = 0 Then
                mainForm.showNoneFoundMessage("There are no missing indexes for this database.")
            Else
                mainForm.ControlsAddGenericChart(pieChart)
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 5)
                ' The handlers are attached here, once per report instance, and only when there
                ' are rows to click.
                AddHandler pieChart.ChartClicked, AddressOf ChartClicked
                AddHandler listView.DoubleClick, AddressOf ListView_DoubleClick
                mainForm.hideAllPanelsShowOneListView(listView, "Missing Indexes for " & database.getDatabaseName())
                If listView.Items.Count > 0 Then
                    ' Column 0 (the row number) is skipped, and only the data columns are fitted
                    ' to their contents.
                    listView.resizeColumnBestFit(1)
                    listView.resizeColumnBestFit(2)
                    listView.resizeColumnBestFit(3)
                    listView.resizeColumnBestFit(4)
                    listView.resizeColumnBestFit(5)
                End If
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub LoadFromReader()
        Try
            ' Each reader row adds one list row and one chart point in the same order. Chart point
            ' i therefore describes list item i, which ChartClicked relies on.
            While reader.Read = True
                rowsRead += 1
                listView.AddRow(6, rowsRead.ToString, reader.Item(0), reader.Item(1), reader.Item(2), reader.Item(3), reader.Item(4), "", "", "", "", "", "", "")
                ' The slice is sized by the cost value, labelled with table and column lists, and
                ' coloured by its row number. The SQL's isnull calls keep the concatenated columns
                ' from being DBNull.
                pieChart.AddPoint(reader.Item(0), reader.Item(1) + " " + reader.Item(2) + " " + reader.Item(3), rowsRead.ToString,
                                                      ColorHelper.getPaletteForCharts(rowsRead), ColorHelper.getForegroundPaletteForCharts(rowsRead))
            End While
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            ' The advisor receives the data source and database name plus the table and three
            ' column lists of the first selected row.
            MissingIndexAdvisor.ShowDialog(database.getDataSource, database.getDatabaseName, _
                                        listView.SelectedItems(0).SubItems(2).Text, _
                                        listView.SelectedItems(0).SubItems(3).Text, _
                                        listView.SelectedItems(0).SubItems(4).Text, _
                                        listView.SelectedItems(0).SubItems(5).Text)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ChartClicked(sender As Object, ea As HalfPieEventArgs)
        Try
            Dim indexClicked As Integer = ea.indexClicked
            ' An index of -1 means the click did not land on a slice. Any other index is used
            ' directly as a list item position.
            If indexClicked > -1 Then
                MissingIndexAdvisor.ShowDialog(database.getDataSource, database.getDatabaseName, _
                                       listView.Items(indexClicked).SubItems(2).Text, _
                                       listView.Items(indexClicked).SubItems(3).Text, _
                                       listView.Items(indexClicked).SubItems(4).Text, _
                                       listView.Items(indexClicked).SubItems(5).Text)
            End If
        Catch ex As Exception

        End Try
    End Sub


End Class
