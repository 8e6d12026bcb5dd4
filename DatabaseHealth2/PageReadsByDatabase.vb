' Shows reads per database in a list and a pie chart, built from a stored query. The constructor
' runs setup, query, load, close and show in sequence. Clicking a slice or double-clicking a row
' stores that database name on the main form and opens its PageReads view.
Imports DatabaseHealthComponents

Public Class PageReadsByDatabase
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As DatabaseHealth2.MainForm, ByRef database As DatabaseHealth2.Database)

        Try

            Me.SetInitialParams(mainFormIn, database, False)

            mainForm.startProgressBar()

            ' Setup Controls
            setupControls()

            ' The return value of OpenQuery is ignored. The rows are read with column 1 as the
            ' database name and column 2 as the read count.
            OpenQuery(My.Resources.tsqlLogicalReadsByDatabase)

            LoadFromReader()

            CloseQuery()

            'Show controls unconditionally/always
            ShowControls()


            Me.mainForm.FinishProgressBar()

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            Me.listView.Name = "PageReadsByDatabase"
            Me.listView.MakeColumnHeaders(New Object() {"Row", 65, HorizontalAlignment.Left, "Database", 200, HorizontalAlignment.Left, "Reads", 100, HorizontalAlignment.Center})

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            Me.mainForm.removeAllListViewsAndCharts()

            If Me.rowsRead = 0 Then
                ' rowsRead stays zero when no row had reads above zero, not only when the query
                ' returned nothing.
                mainForm.showNoneFoundMessage("Nothing Found.")
            Else
                mainForm.ControlsAddGenericChart(Me.pieChart)

                'auto resize the columns
                Me.listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2)

                'assign click handlers for charts and lists
                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                Me.mainForm.hideAllPanelsShowOneListView(Me.listView, "Page Reads By Database")
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            While Me.reader.Read()

                ' Databases with zero reads are left out of both the list and the chart.
                If reader(2) > 0 Then
                    Me.rowsRead += 1

                    Me.listView.AddRow(3, Me.rowsRead.ToString(), CStr(reader(1)), reader(2).ToString())

                    ' The label is "Row n", while the name argument carries the database name used
                    ' by ChartClicked.
                    Me.pieChart.setChartPoint(reader(2), "Row " & Me.rowsRead.ToString(), CStr(reader(1)))
                End If
            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'this is the function that actually does the click actions
    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' Setting the name first makes the PageReads sub node open for the clicked database.
            Me.mainForm.m_databaseName = clickParam
            Me.mainForm.activateDatabaseSubNode("PageReads")
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' SubItems(1) is the Database column.
        Call doClickAction(Me.listView.SelectedItems.Item(0).SubItems(1).Text)
    End Sub


    'this is what happens to the chart when it is clicked on
    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Call doClickAction(name)
    End Sub

End Class
