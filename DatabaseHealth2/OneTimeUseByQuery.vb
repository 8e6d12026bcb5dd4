' Lists cached queries of the current database that were used once, sized by memory, in a list and
' a half-pie chart. The constructor checks the compatibility level, sets up controls, runs a
' stored query, then loads, closes and shows the results only if the query opened. List rows and
' chart points are added together, so a slice index maps to a list row. Both click paths send the
' query text from the third column to OneTimeUseAdvisor, along with the data source and database
' name.
Imports DatabaseHealthComponents

Public Class OneTimeUseByQuery
    Inherits HalfPieReport

    Public Sub New(ByRef mainFormIn As DatabaseHealth2.MainForm, ByRef database As DatabaseHealth2.Database)
        Try
            Call SetInitialParams(mainFormIn, database, False)

            ' Below level 90 the report stops here with a message, before the progress bar is
            ' started.
            If (Me.database.getCompatibilityLevel() < 90) Then
                Me.mainForm.removeAllListViewsAndCharts()
                showNoneFoundMessage("Set your database compatibility mode is set to 90 or higher to use this report.")
                Exit Sub
            End If

            mainForm.startProgressBar()

            'setup the controls to be use
            Call setupControls()


            ' Loading, closing and showing happen only when OpenQuery returns True. The progress
            ' bar is finished either way.
            If OpenQuery(My.Resources.tsqlOneTimeUseQueriesForDatabase) Then
                Call LoadFromReader()
                Call CloseQuery()
                Call ShowControls()
            End If

            Me.mainForm.FinishProgressBar()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub setupControls()
        Try
            Me.listView.Name = "oneTimeUseQueries"
            ' The Size column holds formatted byte text. The Query column holds the full trimmed
            ' query text used by the click handlers.
            Me.listView.MakeColumnHeaders(New Object() {"Row", 45, HorizontalAlignment.Left, "Size", 85, HorizontalAlignment.Center, "Query", 300, HorizontalAlignment.Left})

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            Me.mainForm.removeAllListViewsAndCharts()

            If Me.rowsRead = 0 Then
                mainForm.showNoneFoundMessage("There are no Queries with Reads for this database.")
            Else

                Me.mainForm.ControlsAddGenericChart(Me.pieChart, 0)

                'auto resize the columns
                Me.listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2)

                'assign click handlers for charts and lists
                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked

                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                Me.mainForm.hideAllPanelsShowOneListView(Me.listView, "One Time Use Queries for " & Me.database.getDatabaseName())
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            While Me.reader.Read()

                ' Rows whose column 1 is not above zero are skipped entirely. They add no list row
                ' and no chart point, so the list and chart indexes stay aligned and numbering has
                ' no gaps.
                If reader(1) > 0 Then
                    Me.rowsRead += 1

                    ' Column 2 is multiplied by 1024 before byte formatting, so a value of 24 is
                    ' passed as 24576.
                    Me.listView.AddRow(3, Me.rowsRead.ToString(), NumberFormatter.BytesAsString(CLng(reader(2) * 1024)), reader(3).ToString().Trim())

                    Dim trimmedText As String = reader(3).ToString().Trim().Replace(vbCrLf, " ").Replace(vbLf, " ")
                    ' Labels are capped at 50 characters: 47 characters plus "...".
                    If trimmedText.Length > 50 Then trimmedText = trimmedText.Substring(0, 47) & "..."

                    ' The chart uses the unscaled column 2 value, so slice sizes keep the same
                    ' proportions as the Size column.
                    Me.setChartPoint(reader(2), trimmedText, "Row" & vbCrLf & Me.rowsRead.ToString())
                End If

            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'this is the function that actually does the click actions
    Private Sub doClickAction(ByVal clickParam As String)
        Try

            ' The advisor gets the server data source and database name along with the clicked
            ' query text.
            OneTimeUseAdvisor.ShowDialog(database.getDataSource(), database.getDatabaseName(), clickParam)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'this is the onclick for the list view row should go to adv dmv and show that sql
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' SubItems(2) is the Query column, holding the full text rather than the shortened chart
        ' label.
        Call doClickAction(Me.listView.SelectedItems.Item(0).SubItems(2).Text)
    End Sub

    'this is what happens to the chart when it is clicked on
    Private Sub ChartClicked(ByVal sender As Object, ByVal ea As DatabaseHealthComponents.ChartsAndGraphs.HalfPieEventArgs)
        Try
            Dim index As Integer = ea.indexClicked

            'if index is -1 then someone has clicked the legend itself. we just dont do anything with that (for now).

            If index > -1 Then
                ' The slice index maps to the list row, because LoadFromReader adds both only for
                ' rows it keeps.
                Dim itm As ListViewItem = Me.listView.Items(index)
                Call doClickAction(itm.SubItems(2).Text)
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
