''' <summary>
''' Shows how much of the plan cache each user database holds, as a list and a pie chart. The
''' constructor sets up the columns, runs one aggregate query, loads each row into both views and
''' then shows them. Clicking a database in either view passes its name to the main form's
''' NavigateToPlanCacheFor. Unlike the I/O reports, it starts no progress bar and shows the controls
''' even when no rows come back.
''' </summary>
Public Class PlanCache
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try
            SetInitialParams(mainFormIn, database, False)

            setupControls()

            ' run the query
            Dim code As New XElement("code", New XCData("
SELECT [t].[DatabaseName],
       [t].[dbid],
       SUM(isnull([t].[sqlbytes], 0)) [planCacheSize],
       COUNT(1) AS [numQueries],
       [TotalSize],
       CAST(SUM([t].[sqlbytes]) AS FLOAT) / [TotalSize] AS [percentage]
FROM( 
      SELECT DB_NAME([dbid]) AS [DatabaseName],
             [dbid],
             CAST(isnull([pagesused], 0) AS BIGINT) * 8192 as sqlbytes,
             SUM(CAST(isnull([pagesused], 0) AS BIGINT) * 8192) OVER() AS [TotalSize]
      FROM [syscacheobjects]
      WHERE [dbid] > 4
        AND DB_NAME([dbid]) IS NOT NULL ) AS [t]
GROUP BY [dbid],
         [DatabaseName],
         [TotalSize]
ORDER BY [planCacheSize] DESC; --DatabseHealth
"))

            ' The inner query turns each cached object's pages into bytes at 8192 bytes a page.
            ' With SUM OVER() it also puts the grand total on every row. dbid > 4 skips the four
            ' system databases. The outer query sums per database and divides by that total, so a
            ' database holding 40 MB of a 160 MB cache gets a percentage of 0.25.
            Dim query As String = code.Value
            If OpenQuery(query) Then
                LoadFromReader()
                CloseQuery()
                ShowControls()
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()

        Try
            ' create the listview
            listView.Name = "PlanCacheListView"
            listView.MakeColumnHeaders(
                              "Row", 45, HorizontalAlignment.Left,
                              "Database", 160, HorizontalAlignment.Left,
                              "Cache Used", 80, HorizontalAlignment.Center,
                              "Queries in Cache", 100, HorizontalAlignment.Center,
                              "% of Cache", 80, HorizontalAlignment.Center
                              )
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ShowControls()

        Try

            ' hide all panels
            mainForm.removeAllListViewsAndCharts()

            ' show the pie chart
            mainForm.ControlsAddGenericChart(pieChart)

            listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, -1, -1, -1, -1)

            AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked
            AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

            ' show the listView
            mainForm.hideAllPanelsShowOneListView(listView, "Plan Cache By Database")

        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub LoadFromReader()

        Try
            While (reader.Read)
                rowsRead += 1
                ' percentage is a fraction, so it is multiplied by 100 before formatting: 0.25 is
                ' shown as "25.00%". The cache size is shown as text through BytesAsString.
                listView.AddRow(5, rowsRead.ToString,
                                reader("DatabaseName"),
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(CLng(reader("planCacheSize"))),
                                reader("numQueries").ToString,
                                Format(reader("percentage") * 100, "0.00").ToString & "%",
                                "", "", "", "", "", "", "", "")

                ' The slice label carries the row number and the database name. The name alone is
                ' passed as the third value, which is what ChartClicked navigates with.
                pieChart.setChartPoint(CDbl(reader("planCacheSize")), "Row " + rowsRead.ToString + " " + reader("DatabaseName"), reader("DatabaseName"))
            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            Dim item As ListViewItem = listView.SelectedItems.Item(0)

            ' SubItems(1) is the Database column.
            mainForm.NavigateToPlanCacheFor(item.SubItems(1).Text)

            item = Nothing

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Try
            mainForm.NavigateToPlanCacheFor(name)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
