''' <summary>
''' Counts the current connections per database across the whole server and shows them in a list and
''' a half-pie chart. The constructor builds the columns, runs the query, loads the rows into both
''' views and shows them under a title that names the server. Double-clicking a row or clicking a
''' slice stores that database name on the main form and then activates its Connections sub-node.
''' </summary>
Public Class ServerConnectionsByDatabase
    Inherits HalfPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)

        Try
            SetInitialParams(mainFormIn, database, False)

            setupControls()

            ' run the query
            Dim code As New XElement("code", New XCData("
SELECT name, COUNT(1) NumDbConnections,
	   CONVERT(VARCHAR, GETDATE(), 108) as CounterTime
  FROM master.dbo.sysprocesses 
 INNER JOIN master.dbo.sysdatabases ON master.dbo.sysdatabases.dbid = master.dbo.sysprocesses.dbid
 GROUP BY name
 ORDER BY NumDbConnections DESC
OPTION (RECOMPILE);  -- DatabaseHealth
"))

            ' sysprocesses is joined to sysdatabases to turn each dbid into a name, and rows are
            ' counted per name, largest first. OPTION (RECOMPILE) makes the server build a fresh
            ' plan on each run. The trailing marker is the same one the query-stat reports filter
            ' out.
            Dim query As String = code.Value
            OpenQuery(query)
            LoadFromReader()
            CloseQuery()
            ShowControls()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()

        Try
            ' create the listview
            listView.Name = "ConnectionsByDatabse"
            listView.MakeColumnHeaders(
                              "Row", 65, HorizontalAlignment.Left,
                              "Database", 200, HorizontalAlignment.Left,
                              "Connections", 100, HorizontalAlignment.Center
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
            mainForm.hideAllPanelsShowOneListView(listView, "Connections By Database for " & database.getServerName)
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    Private Sub LoadFromReader()

        Try
            While (reader.Read)
                rowsRead += 1
                listView.AddRow(3, rowsRead.ToString, reader(0), reader(1).ToString, "", "", "", "", "", "", "", "", "", "")
                ' rowsRead has already been incremented, so rowsRead - 1 gives zero-based palette
                ' indexes, and the first database gets colour 0. The connection count is converted
                ' to Long, and the name is used for both of the point's text values.
                pieChart.AddPoint(CLng(reader(1)), reader(0), reader(0), ColorHelper.getPaletteForCharts(rowsRead - 1), ColorHelper.getForegroundPaletteForCharts(rowsRead - 1))
            End While

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            Dim item As ListViewItem = listView.SelectedItems.Item(0)

            ' SubItems(1) is the Database column. The name is stored before the sub-node is
            ' activated.
            mainForm.m_databaseName = item.SubItems(1).Text
            mainForm.activateDatabaseSubNode("Connections")

            item = Nothing

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub ChartClicked(sender As Object, ea As DatabaseHealthComponents.ChartsAndGraphs.HalfPieEventArgs)
        Try
            ' Only a click on a slice (index 0 or more) with a non-empty name changes the selected
            ' database.
            If (ea.indexClicked > -1 And ea.name.Length > 0) Then
                mainForm.m_databaseName = ea.name
                mainForm.activateDatabaseSubNode("Connections")
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
End Class
