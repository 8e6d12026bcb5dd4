''' <summary>
''' Half-pie report of CPU use per database. A click expands that database in the main form.
''' </summary>
Public Class CPUByDatabase
    Inherits DatabaseHealth2.HalfPieReport

    ''' <summary>
    ''' Runs the whole report in order: SetInitialParams first so the shared fields are ready, then
    ''' the query is read into the list view and pie chart, and only then are the controls shown.
    ''' </summary>
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try

            ' Called on mainFormIn because it runs before SetInitialParams.
            mainFormIn.hideAllPanelsShowTitle("CPU Used By Database for " + database.getServerNameFromConnectString())
            SetInitialParams(mainFormIn, database, False)

            mainForm.startProgressBar()
            setupControls() 'Set column headers. Adjust their sizes, etc
            ' Read as column 0 CPU, column 1 database name, column 2 percentage.
            OpenQuery(My.Resources.tsqlCPUByDatabase, "", "")
            ' Must run between OpenQuery and CloseQuery because it reads the open reader row by
            ' row.
            LoadFromReader()
            CloseQuery()
            ' Depends on rowsRead, which LoadFromReader has just counted, to choose between the
            ' chart and list or a message.
            ShowControls()
            mainForm.FinishProgressBar()

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            listView.Name = "CPUByDatabse"

            ' Flat array read in triples of header text, width and alignment, giving four columns;
            ' the Row column shows a one-based counter.
            listView.MakeColumnHeaders(New Object() {"Row", 65, HorizontalAlignment.Left, _
                                                     "Database", 200, HorizontalAlignment.Left, _
                                                     "CPU", 100, HorizontalAlignment.Center, _
                                                     "CPU %", 100, HorizontalAlignment.Center})

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            ' With no rows, only the message is shown and no click handlers are attached.
            If rowsRead = 0 Then
                mainForm.showNoneFoundMessage("Nothing found.", "")

            Else
                mainForm.ControlsAddGenericChart(pieChart, 0)

                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, -1, -1, -1, -1)

                ' The handlers are attached here only, so clicks reach doClickAction only when at
                ' least one row was read.
                AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked

                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                mainForm.hideAllPanelsShowOneListView(listView, "CPU Used By Database for " + database.getServerNameFromConnectString())
            End If
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub LoadFromReader()

        Try
            Do While (reader.Read)
                ' rowsRead starts from 1 on the first row; it is both the displayed row number
                ' and, minus one, the palette index.
                rowsRead += 1
                ' The database name lands in SubItems(1), which the double-click handler reads
                ' back.
                listView.AddRow(4, rowsRead.ToString, CStr(reader(1)), reader(0).ToString, reader(2).ToString + "%", "", "", "", "", "", "", "", "", "")

                ' The percentage is scaled by 10 so one decimal survives the Long: 12.34% gives
                ' 123. Colors follow the zero-based row index.
                pieChart.AddPoint(CLng(reader(2) * 10), CStr(reader(1)), CStr(reader(1)), ColorHelper.getPaletteForCharts(rowsRead - 1), ColorHelper.getForegroundPaletteForCharts(rowsRead - 1))
            Loop

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' The selected name is stored on the main form before that database is expanded.
            mainForm.m_databaseName = clickParam
            mainForm.expandDatabase(clickParam)
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Uses the database name from the first selected row, the same value the chart passes on a
        ' slice click.
        doClickAction(listView.SelectedItems(0).SubItems(1).Text)
    End Sub

    Private Sub ChartClicked(ByVal sender As Object, ByVal ea As DatabaseHealthComponents.ChartsAndGraphs.HalfPieEventArgs)
        Try
            ' And does not short-circuit, so ea.name is read even when indexClicked is -1.
            If ea.indexClicked > -1 And ea.name.Length > 0 Then
                doClickAction(ea.name)
            End If
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub
End Class
