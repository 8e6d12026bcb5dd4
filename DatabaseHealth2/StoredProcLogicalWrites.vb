''' <summary>
''' Lists the top stored procedures in the current database by total logical writes, using the
''' inherited horizontal-bar list view. The constructor clears the main form and builds the columns.
''' It then hands the page name and query text to the base class and calls
''' showStackedBarPanelWithParamsForDatabase. Column widths are fitted to the headers only when rows
''' came back.
''' </summary>
Public Class StoredProcLogicalWrites
    Inherits AutomaticHorizontalBarListview

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)

            setupControls()

            ' run the query
            Dim code As New XElement("code", New XCData("
SELECT TOP 100  p.name AS [SP Name], 
       qs.total_logical_writes AS [TotalLogicalWrites], 
       cast(qs.total_logical_writes * 1.0 / qs.execution_count as decimal(10,2)) AS [AvgLogicalWrites], 
       qs.execution_count,
       cast(ISNULL(qs.execution_count * 1.0 / NULLIF(DATEDIFF(Second, qs.cached_time, GETDATE()), 0), 0) as decimal(10,2)) AS [Calls/Second],
       cast(qs.total_elapsed_time * 1.0 / 1000000.0 as DECIMAL( 10, 2)) as [total_elapsed_Seconds], 
       cast(qs.total_elapsed_time * 1.0 / 1000000.0  / qs.execution_count as DECIMAL( 10, 2))AS [avg_elapsed_time]
  FROM sys.procedures AS p
 INNER JOIN sys.dm_exec_procedure_stats AS qs ON p.[object_id] = qs.[object_id]
 WHERE qs.database_id = DB_ID()
 ORDER BY qs.total_logical_writes DESC ;  -- DatabaseHealth
"))

            ' Average writes and elapsed times divide by execution_count. Elapsed time is in
            ' microseconds, so it is divided by 1,000,000 to give seconds. Calls per second
            ' divides executions by the seconds since the plan was cached, and NULLIF turns a
            ' zero-second span into 0 rather than an error: 500 executions over 250 seconds give
            ' 2.00.
            Dim query As String = code.Value
            setPageName("Stored Procs by Logical Writes")

            setQuery(query)

            ' The first argument, 7, equals the number of columns the query returns.
            showStackedBarPanelWithParamsForDatabase(7, 1, 1, 0, "")
            If (lv.Items.Count > 0) Then
                lv.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 2, 3, -1, -1, -1)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub setupControls()

        Try
            mainForm.removeAllListViewsAndCharts()

            ' A Row column comes first, followed by seven headers in the same order as the query's
            ' columns.
            lv.MakeColumnHeaders(
                              "Row", 50, HorizontalAlignment.Left,
                              "SP Name", 220, HorizontalAlignment.Left,
                              "Total Logical Writes", 100, HorizontalAlignment.Left,
                              "Avg Logical Writes", 100, HorizontalAlignment.Center,
                              "Num Execs", 100, HorizontalAlignment.Center,
                              "Calls / Second", 120, HorizontalAlignment.Center,
                              "Total Seconds", 120, HorizontalAlignment.Center,
                              "Avg Time", 120, HorizontalAlignment.Center)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
