' Counts, per database, the queries that may need parameters, and shows them in a list and a pie
' chart. The constructor opens the stored query, loads the rows, closes it and shows the controls,
' in that order. Clicking a slice or double-clicking a row stores that database name on the main
' form and opens its NeedsParameters view.
Imports DatabaseHealthComponents

Public Class NeedsParamsByDatabase
    Inherits NewPieReport

    Public Sub New(ByRef mainFormIn As DatabaseHealth2.MainForm, ByRef database As DatabaseHealth2.Database)

        Try
            Call SetInitialParams(mainFormIn, database, False)

            mainForm.startProgressBar()

            ' Setup Controls
            setupControls()

            ' The return value of OpenQuery is not checked, so LoadFromReader, CloseQuery and
            ' ShowControls run either way. The reader is read with column 0 as the count and
            ' column 1 as the database name.
            OpenQuery(My.Resources.tsqlNeedsParamsCountByDatabase)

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
            Me.listView.Name = "NeedsParamsByDatabase"
            Me.listView.MakeColumnHeaders(New Object() {"Row", 65, HorizontalAlignment.Left, "Database", 400, HorizontalAlignment.Left, "Queries", 200, HorizontalAlignment.Center})

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            Me.mainForm.removeAllListViewsAndCharts()

            If Me.rowsRead = 0 Then
                mainForm.showNoneFoundMessage("There are no queries needing parameters for this database.")
            Else
                Me.mainForm.ControlsAddGenericChart(Me.pieChart)

                'assign click handlers for charts and lists
                AddHandler Me.pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler Me.listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                Me.mainForm.hideAllPanelsShowOneListView(Me.listView, "Possible Queries Needing Params By Database")
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


    Private Sub LoadFromReader()
        Try
            While Me.reader.Read()

                ' The increment comes before AddRow, so rows are numbered from one past the
                ' starting value of rowsRead.
                Me.rowsRead += 1


                Me.listView.AddRow(3, Me.rowsRead.ToString(), reader(1), reader(0))

                ' The database name goes in as both text arguments. ChartClicked later uses its
                ' name argument as the database to open.
                Me.pieChart.setChartPoint(reader(0), CStr(reader(1)), CStr(reader(1)))

            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    'this is the function that actually does the click actions
    Private Sub doClickAction(ByVal clickParam As String)
        Try
            ' The database name must be set before the sub node is activated, so the detail report
            ' is built for the clicked database. Errors here are swallowed rather than reported.
            Me.mainForm.m_databaseName = clickParam
            Me.mainForm.activateDatabaseSubNode("NeedsParameters")
        Catch ex As Exception
            'ignoring errors for clicks here for now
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
