' Reports space used per table, and per partition, in a list view and a tree map. The constructor
' sets up headers and the chart first. It then runs a fixed query through OpenQuery,
' LoadFromReader and CloseQuery, in that order. Last, it hooks a right-click menu and calls
' ShowControls, which reads the rowsRead count that LoadFromReader leaves behind. Double-clicking
' a row or clicking a tree map tile opens TableSizeAdvisor for that table name. The right-click
' menu adds an Image Compressor entry for the selected table.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports DatabaseHealthComponents
Public Class DiskSpace
    Inherits TreeViewReport

    Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        MyBase.New()

        Try
            SetInitialParams(mainFormIn, database, False)

            setupControls()

            Dim query As String = ""

            ' Subquery r counts rows only from the heap or clustered index (index_id 0 or 1) and
            ' only for IN_ROW_DATA, so each row is counted once. Subquery s sums pages over every
            ' index and allocation unit, and pages times 8 gives KB. Both are grouped by table and
            ' partition and joined on the bracketed name plus partition number. The result is
            ' sorted by total space descending, so the first rows are the largest tables.
            Dim tsql As XElement = <code><![CDATA[
SELECT r.TableName, r.RowCounts, s.TotalSpaceKB, s.UsedSpaceKB, s.UnusedSpaceKB, s.CIndexSizeKB, s.NCIndexSizeKB, s.partition_number
FROM (
    SELECT '[' + schema_name(t.schema_id) + '].[' + t.NAME + ']' AS TableName,
           SUM(p.rows) AS RowCounts,
           p.partition_number
      FROM sys.tables t WITH (NOLOCK) 
     INNER JOIN sys.indexes i WITH (NOLOCK) ON t.OBJECT_ID = i.object_id
     INNER JOIN sys.partitions p WITH (NOLOCK) ON i.object_id = p.OBJECT_ID AND i.index_id = p.index_id
     INNER JOIN  sys.allocation_units a WITH (NOLOCK) ON p.partition_id = a.container_id
     WHERE t.NAME NOT LIKE 'dt%' 
       AND ( t.is_ms_shipped = 0 OR DB_ID() IN (1,3,4) )
       AND i.OBJECT_ID > 255 
               AND a.type_desc = 'IN_ROW_DATA'
               AND p.index_id in (0, 1)
     GROUP BY t.schema_id, t.Name, p.partition_number
) as r
INNER JOIN  (
    SELECT '[' + schema_name(t.schema_id) + '].[' + t.NAME + ']' AS TableName,
           SUM(a.total_pages) * 8 AS TotalSpaceKB, 
           SUM(a.used_pages) * 8 AS UsedSpaceKB, 
           (SUM(a.total_pages) - SUM(a.used_pages)) * 8 AS UnusedSpaceKB,
           SUM(IIF(i.type_desc='CLUSTERED', a.total_pages, 0)) * 8   AS CIndexSizeKB,
           SUM(IIF(i.type_desc='NONCLUSTERED', a.total_pages, 0)) * 8   AS NCIndexSizeKB,
           p.partition_number
      FROM sys.tables t WITH (NOLOCK) 
     INNER JOIN sys.indexes i WITH (NOLOCK) ON t.OBJECT_ID = i.object_id
     INNER JOIN sys.partitions p WITH (NOLOCK) ON i.object_id = p.OBJECT_ID AND i.index_id = p.index_id
     INNER JOIN  sys.allocation_units a WITH (NOLOCK) ON p.partition_id = a.container_id
     WHERE t.NAME NOT LIKE 'dt%' 
       AND ( t.is_ms_shipped = 0 OR DB_ID() IN (1,3,4) )
       AND i.OBJECT_ID > 255 
     GROUP BY t.schema_id, t.Name, p.partition_number
) as s on r.TableName = s.TableName and r.partition_number = s.partition_number
ORDER BY TotalSpaceKB desc; -- DatabaseHealth
]]></code>
            ' Value yields the CDATA text without the surrounding element.
            query = tsql.Value

            OpenQuery(query, "", "")
            LoadFromReader()
            CloseQuery()

            AddHandler listView.MouseClick, AddressOf Me.showAdditionalPopupMenu
            ShowControls()

        Catch ex As Exception
            HandleException(ex, "")
        End Try

    End Sub

    Private Sub LoadFromReader()

        Try

            ' Reset here because ShowControls treats zero as an empty database.
            rowsRead = 0
            Dim oldData(50, 3) As String
            Dim partitionNumber As String
            Dim tableName As String

            While (reader.Read())
                rowsRead += 1

                partitionNumber = reader("partition_number")
                tableName = reader("TableName")

                ' The partition number is read as a string and converted for the comparison.
                ' Partition 1 keeps the plain name, while partition 3 becomes "[dbo].[T]
                ' (partition 3)". The resulting name is what the list, the tree map and both click
                ' handlers see.
                If (partitionNumber > 1) Then
                    tableName &= " (partition " & partitionNumber.ToString() & ")"
                End If

                ' Columns 2 to 6 arrive in KB and are multiplied by 1024 before formatting as
                ' bytes. For example, 2048 KB becomes 2,097,152 bytes.
                listView.AddRow( _
                    8, _
                    rowsRead.ToString(), _
                    tableName, _
                    reader(1), _
                    NumberFormatter.BytesAsString(reader(2) * 1024), _
                    NumberFormatter.BytesAsString(reader(3) * 1024), _
                    NumberFormatter.BytesAsString(reader(4) * 1024), _
                    NumberFormatter.BytesAsString(reader(5) * 1024), _
                    NumberFormatter.BytesAsString(reader(6) * 1024), _
                    "", "", "", "", _
                    "" _
                )

                ' rowsRead is already incremented, so rows 1 to 49 reach the tree map. Because of
                ' the sort order these are the largest entries. Each tile is sized by the raw KB
                ' total.
                If (rowsRead < 50) Then
                    treeMap.AddPoint(reader(2), tableName, NumberFormatter.BytesAsString(reader(2) * 1024))
                End If

            End While

        Catch ex As Exception
            HandleException(ex, "")
        End Try

    End Sub

    Private Sub showAdditionalPopupMenu(sender As EnhancedListView, e As MouseEventArgs)

        ' Only the right button adds the separator and Image Compressor item to the list view's
        ' menu before it is shown.
        If (e.Button = MouseButtons.Right) Then
            Dim menu As ContextMenuStrip = sender.getPopupContextMenuStrip()

            menu.Items.Add("-")
            Dim mi As ToolStripItem = menu.Items.Add("Image Compressor")
            mi.Tag = -1
            AddHandler mi.Click, AddressOf Me.runImageCompressor

            menu.Show(sender, e.Location)
        End If

    End Sub

    Private Sub runImageCompressor(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Takes the first selected row. SubItems(1) is the Table column, since column 0 holds the
        ' row number.
        Dim x As ListViewItem = listView.SelectedItems(0)
        Dim f As ImageCompressor = New ImageCompressor
        f.table = x.SubItems(1).Text
        f.database = Me.database
        f.ShowDialog()
    End Sub

    Private Sub ShowControls()
        Try
            ' Handlers and the chart are attached only when rows exist; otherwise only the message
            ' is shown.
            If (rowsRead = 0) Then
                showNoneFoundMessage("There are no tables in this database.")
            Else
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, -1)
                AddHandler treeMap.ChartClicked, AddressOf Me.ChartClicked
                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick

                Me.mainForm.ControlsAddGenericChart(treeMap, 0)

                Me.mainForm.hideAllPanelsShowOneListView(listView, "Table Sizes for " & database.getDatabaseName())
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()

        Try
            configureChart("xxxxx", "yyyyy", True)

            listView.MakeColumnHeaders( _
                "Row", 60, HorizontalAlignment.Center, _
                "Table", 200, HorizontalAlignment.Center, _
                "Rows", 85, HorizontalAlignment.Center, _
                "Total", 85, HorizontalAlignment.Center, _
                "Used", 85, HorizontalAlignment.Center, _
                "Unused", 85, HorizontalAlignment.Center, _
                "Clust. Index ", 85, HorizontalAlignment.Center, _
                "Non Clust. Index", 105, HorizontalAlignment.Center _
            )

        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim item As ListViewItem = listView.SelectedItems.Item(0)
            ' SubItems(1) holds the table name, including any partition suffix.
            TableSizeAdvisor.ShowDialog(database, item.SubItems(1).Text)
            item = Nothing
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub ChartClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' DirectCast throws if the event carries other arguments; textClicked is the label given
        ' to AddPoint.
        Dim args As DatabaseHealthComponents.ChartsAndGraphs.TremapEventArgs = DirectCast(e, DatabaseHealthComponents.ChartsAndGraphs.TremapEventArgs)
        TableSizeAdvisor.ShowDialog(database, args.textClicked)
    End Sub

End Class
