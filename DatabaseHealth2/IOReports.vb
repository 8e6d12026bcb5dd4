''' <summary>
''' Three pie-chart reports on I/O: statement logical reads and logical writes for the current
''' database, and logical writes per database. Each constructor calls SetInitialParams, builds the
''' list columns, runs a query, fills the list view and pie chart from the open reader, closes the
''' query and then lays out the controls, with the main form's progress bar started before and
''' finished after. rowsRead, listView, pieChart and reader come from the inherited NewPieReport
''' members. Click handlers are attached only when rows were loaded. Clicking a query opens its text
''' in a dialog; clicking a database activates that database's sub-node.
''' </summary>
Public Class PageReadsByQuery
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try

            SetInitialParams(mainFormIn, database, False)

            ' The query relies on CROSS APPLY and OUTER APPLY, which need compatibility level 90
            ' or higher. Lower levels stop here: the view is cleared to show only the message, and
            ' no progress bar is started.
            If (Me.database.getCompatibilityLevel() < 90) Then
                mainForm.removeAllListViewsAndCharts()
                showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.")
            Else

                mainForm.startProgressBar()

                ' setup the controls
                setupControls()

                ' run the query
                Dim code As New XElement("code", New XCData("
SELECT top 200 SUBSTRING(qt.TEXT, (qs.statement_start_offset/2)+1,
		((CASE qs.statement_end_offset
			WHEN -1 THEN DATALENGTH(qt.TEXT)
			ELSE qs.statement_end_offset
			END - qs.statement_start_offset)/2)+1) theQuery,
		qs.total_logical_reads 
	FROM sys.dm_exec_query_stats qs
CROSS APPLY sys.dm_exec_sql_text(qs.sql_handle) qt
OUTER APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS epa
WHERE qt.TEXT NOT LIKE 'FETCH API_CURSOR%'  AND qt.TEXT not like '%-- DatabaseHealth'
	AND total_logical_reads > 0
	AND epa.attribute = 'dbid'
	AND epa.value = db_id()
    AND qt.TEXT NOT LIKE '%-- DatabaseHealth%'
order by total_logical_reads desc; -- DatabaseHealth
"))

                ' Value returns the multi-line SQL from the XCData literal as plain text.
                ' Statement offsets in dm_exec_query_stats are byte positions in Unicode text, so
                ' they are halved and moved one place for the 1-based SUBSTRING, and an end offset
                ' of -1 means the end of the batch. For example, start 20 and end 60 give
                ' SUBSTRING(text, 11, 21). Plans are kept only when their dbid attribute equals
                ' db_id(). Text containing '-- DatabaseHealth' is dropped, and this query ends
                ' with that marker itself.
                Dim query As String = code.Value

                ' Loading and showing depend on OpenQuery's result. If it returns False nothing is
                ' listed, but the progress bar below is still finished.
                If OpenQuery(query) Then
                    LoadFromReader()
                    CloseQuery()
                    ShowControls()
                End If

                mainForm.FinishProgressBar()

            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()

        Try
            ' create the listview
            listView.Name = "pageReadsPanel"
            ' The column order Row, Total Reads, Query sets the sub-item indexes used later:
            ' LoadFromReader fills them in this order and ListView_DoubleClick reads index 2.
            listView.MakeColumnHeaders(
                              "Row", 45, HorizontalAlignment.Left,
                              "Total Reads", 100, HorizontalAlignment.Center,
                              "Query", 500, HorizontalAlignment.Left
                              )
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()

        Try

            ' hide all panels
            mainForm.removeAllListViewsAndCharts()

            ' rowsRead counts only the rows LoadFromReader accepted, so zero means no statement
            ' had reads, and then the click handlers below are never attached.
            If (rowsRead = 0) Then
                mainForm.showNoneFoundMessage("There are no Queries with Reads for this database.")
            Else

                ' show the pie chart
                mainForm.ControlsAddGenericChart(pieChart)

                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)

                ' Both click paths end in doClickAction with the statement text.
                AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                ' show the listView
                mainForm.hideAllPanelsShowOneListView(listView, "Page Reads By Query")
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub LoadFromReader()

        Try

            While (reader.Read)
                ' Column 1 is total_logical_reads and column 0 the statement text. Rows with zero
                ' reads are skipped and do not use up a row number.
                If reader.Item(1) > 0 Then
                    rowsRead += 1
                    ' The leading 3 matches the three columns made in setupControls. The trailing
                    ' empty strings fill the remaining parameters.
                    listView.AddRow(3, rowsRead.ToString, reader(1).ToString, reader(0).ToString.Trim, "", "", "", "", "", "", "", "", "", "")

                    ' The reads count sizes the slice. The trimmed statement and the count are
                    ' passed as the point's other two values.
                    pieChart.setChartPoint(CDbl(reader.Item(1)), reader(0).ToString.Trim, reader(1))
                End If
            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' Opens the statement in the shared genericShowQuery dialog, against this report's
            ' data source and database, under the title Query Advisor.
            genericShowQuery.ShowDialog(database.getDataSource, database.getDatabaseName, clickParam, _
                "Query Advisor", False)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        ' SubItems(2) is the Query column, so the full statement text is passed on, not the row
        ' number or the count.
        doClickAction(listView.SelectedItems.Item(0).SubItems(2).Text)
    End Sub
    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        ' The chart's tooltip string is used as the text to open.
        doClickAction(tooltip)
    End Sub

End Class

Public Class PageWritesByDatabase
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try

            ' This report has no compatibility check. Its SQL comes from the
            ' tsqlLogicalWritesByDatabase resource, and the load, close and show steps run in
            ' order whatever OpenQuery returns.
            SetInitialParams(mainFormIn, database, False)
            mainForm.startProgressBar()

            ' setup the controls
            setupControls()

            ' run the query
            OpenQuery(My.Resources.tsqlLogicalWritesByDatabase)
            LoadFromReader()
            CloseQuery()
            ShowControls()
            mainForm.FinishProgressBar()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()

        Try
            ' create the listview
            listView.Name = "PageWritesByDatabase"
            ' Row, Database, Writes follows the reader layout used in LoadFromReader: column 1 is
            ' the database name and column 2 the write count.
            listView.MakeColumnHeaders(
                              "Row", 65, HorizontalAlignment.Left,
                              "Database", 200, HorizontalAlignment.Left,
                              "Writes", 100, HorizontalAlignment.Center
                              )
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()

        Try

            ' hide all panels
            mainForm.removeAllListViewsAndCharts()

            If (rowsRead = 0) Then
                mainForm.showNoneFoundMessage("Nothing Found.")
            Else

                ' show the pie chart
                mainForm.ControlsAddGenericChart(pieChart)

                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)

                AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                ' show the listView
                mainForm.hideAllPanelsShowOneListView(listView, "Page Writes By Database")
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub LoadFromReader()

        Try

            While (reader.Read)
                ' Only databases with more than zero writes are listed. The slice label is just
                ' "Row n", and the database name is passed as the point's third value.
                If reader.Item(2) > 0 Then
                    rowsRead += 1
                    listView.AddRow(3, rowsRead.ToString, reader(1), reader(2).ToString, "", "", "", "", "", "", "", "", "", "")
                    pieChart.setChartPoint(CDbl(reader.Item(2)), "Row " & rowsRead.ToString, reader(1))
                End If

            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' The chosen name is stored on the main form first, and then the PageWrites sub-node
            ' is activated.
            mainForm.m_databaseName = clickParam
            mainForm.activateDatabaseSubNode("PageWrites")

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        ' SubItems(1) is the Database column.
        doClickAction(listView.SelectedItems.Item(0).SubItems(1).Text)
    End Sub
    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        doClickAction(name)
    End Sub

End Class
Public Class PageWritesByQuery
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try
            SetInitialParams(mainFormIn, database, False)

            ' This is the same level-90 gate as in the reads report, because this query also uses
            ' APPLY.
            If (Me.database.getCompatibilityLevel() < 90) Then
                mainForm.removeAllListViewsAndCharts()
                showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.")
            Else

                mainForm.startProgressBar()
                ' setup the controls
                setupControls()

                ' run the query
                Dim code As New XElement("code", New XCData("
SELECT top 200 SUBSTRING(qt.TEXT, (qs.statement_start_offset/2)+1,
		((CASE qs.statement_end_offset
			WHEN -1 THEN DATALENGTH(qt.TEXT)
			ELSE qs.statement_end_offset
			END - qs.statement_start_offset)/2)+1) theQuery,
		qs.total_logical_writes
	FROM sys.dm_exec_query_stats qs
CROSS APPLY sys.dm_exec_sql_text(qs.sql_handle) qt
OUTER APPLY sys.dm_exec_plan_attributes(qs.plan_handle) AS epa
WHERE qt.TEXT NOT LIKE 'FETCH API_CURSOR%'  AND qt.TEXT not like '%-- DatabaseHealth'
	AND total_logical_writes > 0
	AND epa.attribute = 'dbid'
	and epa.value = db_id()
    AND qt.TEXT NOT LIKE '%-- DatabaseHealth%'
order by total_logical_writes desc; -- DatabaseHealth
"))

                ' The text is the same as the reads query with total_logical_writes in place of
                ' total_logical_reads, so reader column 1 holds the write total and column 0 the
                ' statement.
                Dim query As String = code.Value

                ' The SQL filter keeps statements with writes. Statements with zero
                ' writes are also dropped by the check in LoadFromReader.
                If OpenQuery(query) Then
                    LoadFromReader()
                    CloseQuery()
                    ShowControls()
                End If
                mainForm.FinishProgressBar()

            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()

        Try
            ' create the listview
            listView.Name = "pageWritesPanel"
            ' Column 2 holds the statement text that ListView_DoubleClick passes to the dialog.
            listView.MakeColumnHeaders(
                              "Row", 45, HorizontalAlignment.Left,
                              "Total Writes", 100, HorizontalAlignment.Center,
                              "Query", 500, HorizontalAlignment.Left
                              )
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()

        Try

            ' hide all panels
            mainForm.removeAllListViewsAndCharts()

            ' Zero here means every row from the reader was dropped, or none came back; the
            ' handlers are then left unattached.
            If (rowsRead = 0) Then
                mainForm.showNoneFoundMessage("There are no Queries with Writes for this database.")
            Else

                ' show the pie chart
                mainForm.ControlsAddGenericChart(pieChart)

                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)

                AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                ' show the listView
                mainForm.hideAllPanelsShowOneListView(listView, "Page Writes By Query")
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub LoadFromReader()

        Try

            While (reader.Read)
                ' Column 1 is total_logical_writes. This check also removes statements that
                ' never wrote.
                If reader.Item(1) > 0 Then
                    rowsRead += 1
                    ' The write count goes to sub-item 1 and the trimmed statement to sub-item 2,
                    ' matching the headers.
                    listView.AddRow(3, rowsRead.ToString, reader(1).ToString, reader(0).ToString.Trim, "", "", "", "", "", "", "", "", "", "")

                    pieChart.setChartPoint(CDbl(reader.Item(1)), reader(0).ToString.Trim, reader(1))
                End If

            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub doClickAction(ByVal clickParam As String)
        Try
            genericShowQuery.ShowDialog(database.getDataSource, database.getDatabaseName, clickParam, _
                "Query Advisor", False)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        ' SubItems(2) is the Query column.
        doClickAction(listView.SelectedItems.Item(0).SubItems(2).Text)
    End Sub
    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        doClickAction(tooltip)
    End Sub
End Class
