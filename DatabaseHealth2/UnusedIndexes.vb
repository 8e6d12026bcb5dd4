''' <summary>
''' Runs the unused-indexes query directly and fills a list view and a horizontal bar chart row by
''' row from one reader. It then either shows a none-found message or displays both controls. The
''' calls must run in the order open, load, close, show, because ShowControls relies on the rowsRead
''' count left by LoadFromReader. Double-clicking a list row or clicking a bar opens
''' UnusedIndexesAdvisor for that row. Bar labels begin with "Row N - " so that a click can be
''' mapped back to list item N.
''' </summary>
Public Class UnusedIndexes
    Inherits HorizontalBarsReport


    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try

            SetInitialParams(mainFormIn, database, False)
            setupControls()

            ' Loading, closing and showing happen only when OpenQuery returns True; otherwise
            ' nothing is displayed.
            If OpenQuery(My.Resources.tsqlUnusedIndexes, "", "") Then
                LoadFromReader()
                CloseQuery()
                ShowControls()
            End If

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            configureChart("xxxxx", "yyyyy", True)
            listView.MakeColumnHeaders({"Row",
                                        60, HorizontalAlignment.Center,
                                        "Table",
                                        200, HorizontalAlignment.Center,
                                        "Index Name",
                                        250, HorizontalAlignment.Center,
                                        "Size",
                                        100, HorizontalAlignment.Center,
                                        "Type",
                                        150, HorizontalAlignment.Center})
            mainForm.removeAllListViewsAndCharts()

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
    Private Sub ShowControls()

        Try
            If rowsRead = 0 Then
                showNoneFoundMessage("There are no unused indexes for this database.", "")
            Else
                ' Click handlers are attached only when there is data to click.
                AddHandler horizontalBars.ChartClicked, AddressOf ChartClicked
                AddHandler listView.DoubleClick, AddressOf ListView_DoubleClick

                mainForm.ControlsAddGenericChart(horizontalBars, 0)
                mainForm.hideAllPanelsShowOneListView(listView, "Unused Indexes for " & database.getDatabaseName())
            End If

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub LoadFromReader()
        Try

            Dim rowsSelected(16, 3) As String
            While reader.Read()
                rowsRead += 1
                ' Column 7 is treated as megabytes, so a value of 2 becomes 2 * 1024 * 1024 =
                ' 2,097,152 bytes before it is formatted for the Size column.
                listView.AddRow(5, rowsRead.ToString,
                                reader(0),
                                reader(1),
                                DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(7) * 1024 * 1024),
                                reader(6),
                                "", "", "", "", "", "", "",
                                "")

                ' The bar length uses the same value in kilobytes (2 becomes 2048). Its label
                ' carries the row number that ChartClicked parses.
                horizontalBars.setChartPoint(reader(7) * 1024,
                                             DatabaseHealthComponents.NumberFormatter.BytesAsString(reader(7) * 1024 * 1024),
                                             ("Row " & rowsRead.ToString & " - ") + reader(1))
            End While
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            ' If no item is selected, the indexing throws and the exception goes to
            ' HandleException.
            Dim lvi As ListViewItem = listView.SelectedItems(0)

            UnusedIndexesAdvisor.ShowDialog(database, lvi.SubItems(2).Text, lvi.SubItems(1).Text, lvi.SubItems(3).Text, lvi.SubItems(4).Text)
            lvi = Nothing

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
    Private Sub ChartClicked(ByRef sender As Object, X As Integer, tooltip As String, name As String)
        Try
            ' A label such as "Row 3 - IX_a" splits on spaces to give "3", which converts to 3 and
            ' becomes list index 2. A number below 1 fails the check and opens nothing.
            Dim nameParts() As String = Split(name, " ")
            Dim rowNumber As Integer = nameParts(1)

            rowNumber -= 1

            If rowNumber > -1 Then
                Dim lvi As ListViewItem = listView.Items(rowNumber)

                UnusedIndexesAdvisor.ShowDialog(database, lvi.SubItems(2).Text, lvi.SubItems(1).Text, lvi.SubItems(3).Text, lvi.SubItems(4).Text)
                lvi = Nothing
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
End Class
