''' <summary>
''' Builds a long-running-queries report for one database as a pie chart and a list view. The
''' constructor first checks that the compatibility level is at least 90, then prefixes the query
''' resource with a USE statement for the selected database and runs it. LoadFromReader adds one
''' list row and one chart point per result row, in the same order, so a chart slice index is also a
''' list item index. Double-clicking a list row or clicking a slice opens the advisor dialog with
''' that row's query text, total, longest and average run times, and run count.
''' </summary>
Public Class LongRunning
    Inherits HalfPieReport


    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)

            ' Below level 90 the report exits before the progress bar starts, so FinishProgressBar
            ' is not needed on this path.
            If Me.database.getCompatibilityLevel < 90 Then
                mainForm.removeAllListViewsAndCharts()
                showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.")
                Exit Sub
            End If
            mainForm.startProgressBar()
            setupControls()


            Dim sqlQuery As String = My.Resources.tsqlLongRunning
            ' Doubling any "]" keeps the bracketed name valid, so a database named a]b becomes
            ' "use [a]]b];". This makes the query run in the selected database.
            sqlQuery = "use [" + Me.database.getDatabaseName.Replace("]", "]]") + "];" + vbCrLf + sqlQuery
            ' ShowControls runs only when the query opened, and the reader is closed before the
            ' controls are shown.
            If OpenQuery(sqlQuery, Me.database.getDatabaseName) Then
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
            configureChart("Query", "Size", True)
            listView.Name = "NeedsParamsListView"
            ' Column order matters: the click handlers read the subitems by position, where 1 to 4
            ' are the timings and run count and 5 is the query text.
            listView.MakeColumnHeaders( _
            "Row", 45, HorizontalAlignment.Center, _
            "Total Run Time (ms)", 85, HorizontalAlignment.Center, _
            "Longest Run (ms)", 80, HorizontalAlignment.Center, _
            "Average Run (ms)", 80, HorizontalAlignment.Center, _
            "Times Run", 70, HorizontalAlignment.Center, _
            "Query", 590, HorizontalAlignment.Left)

        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub ShowControls()
        Try
            ' Clearing first means the empty-result message replaces any earlier report rather
            ' than appearing beside it.
            mainForm.removeAllListViewsAndCharts()

            ' rowsRead is advanced once per row in LoadFromReader, so zero means the query
            ' returned nothing.
            If rowsRead = 0 Then
                showNoneFoundMessage("There are no long running queries for this database.")
                Exit Sub
            End If
            mainForm.ControlsAddGenericChart(pieChart)

            listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 5)

            AddHandler pieChart.ChartClicked, AddressOf ChartClicked
            AddHandler listView.DoubleClick, AddressOf ListView_DoubleClick

            mainForm.hideAllPanelsShowOneListView(listView, "Long Running Queries for " & database.getDatabaseName)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub LoadFromReader()
        Try
            Dim rowCount As Integer = 0
            Do While reader.Read

                rowCount += 1
                Dim item As New ListViewItem
                item.Text = rowCount.ToString
                ' Subitems 1 to 4 take reader columns 0, 4, 5 and 3, in that order. Subitem 5
                ' holds the query text, with line breaks turned into spaces.
                item.SubItems.Add(reader(0))
                item.SubItems.Add(reader(4))
                item.SubItems.Add(reader(5))
                item.SubItems.Add(reader(3))
                ' Each of the three passes roughly halves every run of spaces, so a run of up to 8
                ' spaces ends as one space.
                item.SubItems.Add(reader(2).ToString.Replace(vbCrLf, " ").Replace(vbLf, " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " "))
                listView.Items.Add(item)

                Dim legend As String = reader(2).ToString.Replace(vbCrLf, " ").Replace(vbLf, " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ")
                If legend.Length > 50 Then
                    ' 47 characters plus "..." caps the legend at 50 characters.
                    legend = legend.Substring(0, 47) + "..."
                End If
                ' The slice size is reader column 0, the same value shown in subitem 1.
                pieChart.AddPoint(CLng(reader(0)), legend, legend, ColorHelper.getPaletteForCharts(rowsRead - 1), ColorHelper.getForegroundPaletteForCharts(rowsRead - 1))

                rowsRead += 1
            Loop

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim row As ListViewItem = listView.SelectedItems(0)
            ' The advisor's numeric arguments come back from the list text with CInt, so they
            ' depend on the text written by LoadFromReader.
            LongRunningQueriesAdvisor.ShowDialog(database.getDataSource, database.getDatabaseName, listView.SelectedItems(0).SubItems(5).Text, CInt(listView.SelectedItems(0).SubItems(1).Text), CInt(listView.SelectedItems(0).SubItems(2).Text), CInt(listView.SelectedItems(0).SubItems(3).Text), CInt(listView.SelectedItems(0).SubItems(4).Text))
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ChartClicked(ByVal sender As Object, ByVal ea As DatabaseHealthComponents.ChartsAndGraphs.HalfPieEventArgs)
        Try
            Dim index As Integer = ea.indexClicked
            ' A negative index means no slice was hit. Otherwise it points at the list item added
            ' for the same reader row.
            If index > -1 Then

                Dim item As ListViewItem = listView.Items.Item(index)
                LongRunningQueriesAdvisor.ShowDialog(database.getDataSource, database.getDatabaseName, item.SubItems(5).Text, CInt(item.SubItems(1).Text), CInt(item.SubItems(2).Text), CInt(item.SubItems(3).Text), CInt(item.SubItems(4).Text))
                item = Nothing
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
