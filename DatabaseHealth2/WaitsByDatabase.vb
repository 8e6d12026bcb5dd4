''' <summary>
''' Builds a wait-statistics report. The constructor starts the progress bar, adds columns, runs the
''' waits query resource and fills a four-column list view and a pie chart from the same rows. It
''' then swaps both controls into the main form and finishes the progress bar. The order matters:
''' columns must exist before rows are added, and ShowControls relies on rowsRead, which only
''' LoadFromReader counts. Double-clicking a row or clicking a slice opens the waits advisor.
''' </summary>
Public Class WaitsByDatabase
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)

            mainForm.startProgressBar()
            setupControls()

            OpenQuery(My.Resources.tsqlWaits, "", "")
            LoadFromReader()
            CloseQuery()

            ShowControls()
            mainForm.FinishProgressBar()
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            listView.Name = "WaitsByDatabse"

            listView.MakeColumnHeaders("Row", 55, HorizontalAlignment.Left, _
                                        "Type", 300, HorizontalAlignment.Left, _
                                        "Wait Seconds", 100, HorizontalAlignment.Center, _
                                        "Percent", 100, HorizontalAlignment.Center)
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()
            
            ' With no rows, only the message is shown; no chart is added and no click handlers are
            ' attached.
            If rowsRead = 0 Then
                mainForm.showNoneFoundMessage("There are no waits for the time selected.", "")
                Exit Sub
            End If

            mainForm.ControlsAddGenericChart(pieChart, 0)

            listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)

            ' Handlers are attached only here, after data is loaded, so clicks cannot reach the
            ' advisor before the view is shown.
            AddHandler pieChart.ChartClicked, AddressOf ChartClicked
            AddHandler listView.DoubleClick, AddressOf ListView_DoubleClick

            mainForm.hideAllPanelsShowOneListView(listView, "WaitsByDatabase")
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub LoadFromReader()
        Try
            While reader.Read
                rowsRead += 1
                ' Reader column 0 is the wait type, 1 the wait seconds and 3 the percent; column 2
                ' is not displayed. The percent is formatted to one decimal place, so 12.345 shows
                ' as "12.3".
                listView.AddRow(4, rowsRead.ToString, _
                                reader(0), _
                                reader(1).ToString, _
                                Format(reader(3), "0.0"), "", "", "", "", "", "", "", "", "")
                ' The slice size is the percent, and the wait type is used for both of the other
                ' arguments.
                pieChart.setChartPoint(reader(3), reader(0), reader(0))
            End While
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub doClickAction(ByVal clickParam As String, ByVal secondClickParam As String)
        Try
            WaitsAdvisor.ShowDialog(clickParam, secondClickParam)
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' SubItems(1) is the Type column and SubItems(3) the Percent the advisor shows (a wait type
    ''' there fails the advisor's numeric test); a chart click passes the slice's value, the percent.
    ''' </summary>
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        doClickAction(listView.SelectedItems(0).SubItems(1).Text, listView.SelectedItems(0).SubItems(3).Text)
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, offset As Integer, tooltip As String, name As String)
        doClickAction(tooltip, offset.ToString)
    End Sub
End Class
