''' <summary>
''' Lists the partitioned tables of the current database with their partition count and partitioning
''' column, and charts up to twenty of them in a pie. Picking a table from either view opens
''' PartitionedTableAdvisor for it. The constructor refuses to run below compatibility level 80;
''' otherwise it sets up the chart and columns, runs the query, loads rows and shows the controls.
''' Each pie point name holds a 1-based row number, which ChartClicked maps back to a list item.
''' </summary>
Public Class PartitionedTables
    Inherits DatabaseHealth2.NewPieReport

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            'Call the base class which handles most basic stuff.
            SetInitialParams(mainFormIn, database, False)

            ' Below level 80 the report shows a message and returns before the progress bar starts
            ' or any query runs.
            If (Me.database.getCompatibilityLevel() < 80) Then
                mainForm.removeAllListViewsAndCharts()
                showNoneFoundMessage("Set your database compatibility mode is set to 80 or higher to use this report.", "")
                Exit Sub
            End If

            mainForm.startProgressBar()

            setupControls() 'Set column headers. Adjust their sizes, etc
            ' Only the heap or clustered index (index_id < 2) and its partitioning column
            ' (partition_ordinal > 0) are counted. Partition 1 is filtered out, so tables with a
            ' single partition drop out entirely. COUNT(1) + 1 adds partition 1 back, so a table
            ' with 4 partitions yields 3 rows and reports 4.
            Dim query As String = <code><![CDATA[
SELECT  t.object_id,
        s.name as schemaName, 
		t.name as tableName,
        COUNT(1) + 1 as numPartitions,
        c.name as partionKeyValue
   FROM sys.partitions p
  INNER JOIN sys.tables t ON p.object_id = t.object_id
  INNER JOIN sys.schemas s on t.schema_id = s.schema_id
  INNER JOIN sys.indexes i ON (i.object_id = t.object_id AND i.index_id < 2)
  INNER JOIN sys.index_columns ic ON (ic.partition_ordinal > 0 AND ic.index_id = i.index_id AND ic.object_id = t.object_id)
  INNER JOIN sys.columns c ON (c.object_id = ic.object_id AND c.column_id = ic.column_id)
  WHERE p.partition_number <> 1
    AND p.index_id < 2
  GROUP BY t.object_id, s.name, t.name, c.name; -- DatabaseHealth  
]]></code>.Value

            OpenQuery(query, "", "")
            LoadFromReader()
            CloseQuery()
            ShowControls()
            mainForm.FinishProgressBar()

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            configureChart("Table", "Partitions", True)

            listView.Name = "PartionedTables"

            listView.MakeColumnHeaders(New Object() {"Row", 35, HorizontalAlignment.Center, _
                                                     "objectId", 45, HorizontalAlignment.Center, _
                                                     "Table", 65, HorizontalAlignment.Center, _
                                                     "NumPartitions", 65, HorizontalAlignment.Center, _
                                                     "Partition Key", 65, HorizontalAlignment.Center})
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            If rowsRead = 0 Then
                showNoneFoundMessage("There are no Partitioned Tables for this database.", "")

            Else
                mainForm.ControlsAddGenericChart(pieChart, 0)
                AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked

                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick
                mainForm.hideAllPanelsShowOneListView(listView, "Partitioned Tables for " + database.getDatabaseName())
            End If


        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub LoadFromReader()
        Try


            ' rowsRead is incremented at the end of the loop, so rowsRead + 1 is the 1-based row
            ' number used by both the list and the chart point name.
            Do While (reader.Read)
                listView.AddRow(5, CStr(rowsRead + 1), _
                                 reader("object_id").ToString, "[" + reader("schemaName") + "].[" + reader("tableName") + "]", _
                                 CStr(reader("numPartitions")), _
                                 CStr(reader("partionKeyValue")), _
                                 "", "", "", "", "", "", "", "")

                ' Rows 1 to 20 become pie slices sized by partition count. The last argument is
                ' the row number that ChartClicked turns back into a list index.
                If rowsRead < 20 Then
                    pieChart.setChartPoint(CDbl(reader("numPartitions")), "[" + reader("schemaName") + "].[" + reader("tableName") + "]", _
                               CStr(rowsRead + 1))

                End If


                rowsRead += 1
            Loop

            ' Columns 1 to 4 are fitted to their content only when rows exist.
            If listView.Items.Count > 0 Then
                listView.resizeColumnBestFit(1)
                listView.resizeColumnBestFit(2)
                listView.resizeColumnBestFit(3)
                listView.resizeColumnBestFit(4)
            End If

        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' SubItems(2) is the bracketed schema and table name, and SubItems(4) is the partition
            ' key column.
            Dim selectedItem As ListViewItem = listView.SelectedItems(0)
            PartitionedTableAdvisor.ShowDialog(database, selectedItem.SubItems(2).Text, selectedItem.SubItems(4).Text)
            selectedItem = Nothing
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Try
            ' name is the row number given to setChartPoint, and subtracting 1 gives the list
            ' index: slice 3 opens list item 2. This relies on the list and the chart being filled
            ' in the same order.
            Dim index As Integer = CInt(name)
            If index > 0 Then
                index -= 1
                Dim selectedItem As ListViewItem = listView.Items(index)
                PartitionedTableAdvisor.ShowDialog(database, selectedItem.SubItems(2).Text, selectedItem.SubItems(4).Text)
                selectedItem = Nothing
            End If
        Catch exception As Exception
            HandleException(exception, "")
        End Try
    End Sub
End Class
