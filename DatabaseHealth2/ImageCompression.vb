' Lists the largest user tables whose varbinary or image columns appear to hold PNG, JPG, BMP or
' PDF files, in a list view and in a tree map sized by table space. The constructor sets up the
' controls and runs one SQL batch that samples each candidate column and classifies rows by their
' first two bytes. It then loads the results and shows them, so OpenQuery must come before
' LoadFromReader, and LoadFromReader before ShowControls. Double-clicking a row or a tree map tile
' opens the table size advisor, and right-clicking offers the image compressor for the selected
' row.
Imports DatabaseHealthComponents
Imports DatabaseHealthComponents.ChartsAndGraphs

Public Class ImageCompression
    Inherits TreeViewReport
#Region "Definitions"
#End Region

#Region "Constructor"
    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)
            setupControls()
            Dim code As String = ""
            ' The batch first collects one row per table and varbinary or image column, with its
            ' row count and its size in 8 KB pages divided by 1024, so 12800 pages give 100.00 MB.
            ' Rows with no such column or no data are dropped, as is anything under a twentieth of
            ' the largest table: with a 2000 MB largest table, everything below 100 MB goes.
            ' Tables are then sampled largest first for up to 15 seconds. Tables left unsampled
            ' keep NULL percentages and so fail the final filter, which also requires more than
            ' 100 MB.
            Dim xElement = <code><![CDATA[
CREATE TABLE #tableSizes
(
	TableName VARCHAR(1000),
	EstimatedRowCount BIGINT,
	TotalSpaceMB DECIMAL(10,2),
	ColumnName VARCHAR(2000),
	PercentPNG DECIMAL(5,1),
	PercentPDF DECIMAL(5,1),
	PercentJPG DECIMAL(5,1),
	PercentBMP DECIMAL(5,1)
);
 
DECLARE @tsql NVARCHAR(MAX) = ' 
INSERT INTO #tableSizes
SELECT QUOTENAME(s.Name) + ''.'' + QUOTENAME(t.NAME) AS TableName,
	   p.rows AS EstimatedRowCounts,
	   CAST(ROUND(((SUM(a.total_pages) * 8) / 1024.00), 2) AS NUMERIC(36, 2)) AS TotalSpaceMB,
	   c.COLUMN_NAME,
	   NULL, NULL, NULL, NULL
FROM sys.tables t
INNER JOIN sys.indexes i ON t.OBJECT_ID = i.object_id
INNER JOIN sys.partitions p ON i.object_id = p.OBJECT_ID AND i.index_id = p.index_id
INNER JOIN sys.allocation_units a ON p.partition_id = a.container_id
LEFT OUTER JOIN sys.schemas s ON t.schema_id = s.schema_id
LEFT JOIN INFORMATION_SCHEMA.columns c ON c.TABLE_NAME = t.NAME AND c.TABLE_SCHEMA = s.Name AND c.DATA_TYPE IN (''VARBINARY'', ''IMAGE'')
WHERE t.NAME NOT LIKE ''dt%''
AND t.is_ms_shipped = 0
AND i.OBJECT_ID > 255
GROUP BY t.Name, s.Name, p.Rows, c.COLUMN_NAME
ORDER BY
t.Name
';
EXEC sp_executesql @tsql; 

DELETE FROM #tableSizes WHERE ColumnName IS NULL OR EstimatedRowCount = 0;
DELETE FROM #tableSizes WHERE TotalSpaceMB < (SELECT MAX(TotalSpaceMB) FROM #tableSizes ) / 20; 
print 'After Delete';
DECLARE @startTime DATETIME2 = GETDATE();

WHILE DATEDIFF(second, @startTime, getdate()) < 15 AND EXISTS(SELECT * FROM #tableSizes WHERE PercentBMP is NULL )
BEGIN 
	DECLARE @tableName VARCHAR(2000);
	DECLARE @ColumnName VARCHAR(2000);


	SELECT TOP 1 @tableName = TableName, @ColumnName = ColumnName 
	  FROM #tableSizes
	 WHERE PercentBMP IS NULL
	 ORDER BY TotalSpaceMB DESC
	 IF @ColumnName IS NOT NULL and @tableName IS NOT NULL
	 BEGIN
		 SET @tsql = CONCAT('
		 ;WITH typeCTE as
		 (
			 SELECT TOP 10000 CASE CAST(', QUOTENAME(@columnName), ' AS BINARY(2)) 
						   WHEN 0x8950 THEN ''PNG'' 
						   WHEN 0xFFD8 THEN ''JPG''
						   WHEN 0x2550 THEN ''PDF''
							WHEN 0x424D THEN ''BMP''
						ELSE ''Unknown''
						END as [FileType],
						COUNT(*) OVER() as TotalRows
			FROM ', @tableName, ' WITH (NOLOCK)
		)
		SELECT FileType, COUNT(*) as Rows, cast(COUNT(*) * 100.0 / CASE WHEN TotalRows > 10000 THEN 10000 ELSE TotalRows END as DECIMAL(10,1)) as Pct
		INTO #temp1
		FROM typeCTE
		GROUP BY FileType, TotalRows;

		UPDATE #tablesizes SET PercentPNG = ISNULL((SELECT Pct FROM #temp1 WHERE FileType = ''PNG''), 0) WHERE TableName = ''', REPLACE(@tableName, '''', ''''''), ''';
		UPDATE #tablesizes SET PercentJPG = ISNULL((SELECT Pct FROM #temp1 WHERE FileType = ''JPG''), 0) WHERE TableName = ''', REPLACE(@tableName, '''', ''''''), ''';
		UPDATE #tablesizes SET PercentPDF = ISNULL((SELECT Pct FROM #temp1 WHERE FileType = ''PDF''), 0) WHERE TableName = ''', REPLACE(@tableName, '''', ''''''), ''';
		UPDATE #tablesizes SET PercentBMP = ISNULL((SELECT Pct FROM #temp1 WHERE FileType = ''BMP''), 0) WHERE TableName = ''', REPLACE(@tableName, '''', ''''''), ''';
		DROP TABLE #temp1;
		');

		EXEC sp_executesql @tsql;
	END
END
SELECT * 
  FROM #tableSizes
 WHERE TotalSpaceMB > 100
   AND PercentPNG + PercentBMP + PercentPDF + PercentJPG > 0
 ORDER BY TotalSpaceMB DESC

DROP TABLE #tableSizes;
 --DatabaseHealth
]]></code>
            ' Value returns the CDATA text as is, so the SQL quotes and operators need no XML
            ' escaping. Each sample reads at most 10000 rows and divides by the smaller of 10000
            ' and the table's row count: 2500 PNG rows in a 25000-row table give 25.0, and 1000
            ' JPG rows in a 4000-row table also give 25.0.
            code = xElement.Value

            ' LoadFromReader must run between OpenQuery and CloseQuery, because it reads the
            ' reader that these calls open and close.
            OpenQuery(code, "", "")
            LoadFromReader()
            CloseQuery()
            AddHandler listView.MouseClick, AddressOf Me.showAdditionalPopupMenu
            ShowControls()
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
#End Region

#Region "Other Functions"
    ''' <summary>
    ''' Numbers the rows from 1 through rowsRead, which ShowControls later checks for zero.
    ''' </summary>
    Private Sub LoadFromReader()
        Try
            rowsRead = 0

            Dim topTables(50, 3) As String

            While reader.Read
                rowsRead += 1
                Dim tableName As String = reader.Item("TableName")
                ' Values follow the header order from setupControls, so Table is sub-item 1, which
                ' the double-click and compressor handlers read back. TotalSpaceMB is multiplied
                ' by 1024 twice to turn megabytes into bytes for BytesAsString.
                listView.AddRow(8, rowsRead.ToString, tableName,
                                reader.Item("EstimatedRowCount"),
                                NumberFormatter.BytesAsString(reader.Item("TotalSpaceMB") * 1024 * 1024),
                                reader.Item("PercentPNG").ToString + "%",
                                reader.Item("PercentJPG").ToString + "%",
                                reader.Item("PercentBMP").ToString + "%",
                                reader.Item("PercentPDF").ToString + "%",
                                "", "",
                                "", "", "")

                ' Only rows 1 to 49 reach the tree map, and since the query sorts by size
                ' descending, these are the largest tables.
                If rowsRead < 50 Then treeMap.AddPoint(reader.Item("TotalSpaceMB"), tableName, NumberFormatter.BytesAsString(reader.Item("TotalSpaceMB") * 1024 * 1024))
            End While
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' With no rows it shows the none-found message and neither wires the click handlers nor adds
    ''' the chart and list view to the form.
    ''' </summary>
    Private Sub ShowControls()
        Try
            If rowsRead = 0 Then
                showNoneFoundMessage("Nothing found.", "")
            Else
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, -1, -1, -1, -1)

                AddHandler treeMap.ChartClicked, AddressOf ChartClicked
                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick
                mainForm.ControlsAddGenericChart(treeMap, 0)
                mainForm.hideAllPanelsShowOneListView(listView, "Possible Image Compression Columns for " + database.getDatabaseName())
            End If
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

    Private Sub setupControls()
        Try
            configureChart("xxxxx", "yyyyy", True)

            ' Each header is a name, width and alignment triple, so reordering the headers also
            ' means reordering the AddRow arguments and the SubItems(1) lookups.
            listView.MakeColumnHeaders({
                                        "Row", 60, HorizontalAlignment.Center,
                                        "Table", 200, HorizontalAlignment.Center,
                                        "Rows", 85, HorizontalAlignment.Center,
                                        "Total Size", 85, HorizontalAlignment.Center,
                                        "PNG", 85, HorizontalAlignment.Center,
                                        "JPG", 85, HorizontalAlignment.Center,
                                        "BMP", 85, HorizontalAlignment.Center,
                                        "PDF", 85, HorizontalAlignment.Center})
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub

#End Region

#Region "Show table properties"
    Private Sub ListView_DoubleClick(sender As Object, e As EventArgs)
        Try
            ' SelectedItems(0) throws when nothing is selected, and HandleException receives that
            ' error.
            Dim lvItem As ListViewItem = listView.SelectedItems(0)
            TableSizeAdvisor.ShowDialog(database, lvItem.SubItems(1).Text)
            lvItem = Nothing
        Catch ex As Exception
            HandleException(ex, "")
        End Try
    End Sub
#End Region

#Region "Right click to run image compressor"
    ''' <summary>
    ''' On a right click only, a separator and an Image Compressor item are added to the list view's
    ''' popup menu, which is then shown at the click point.
    ''' </summary>
    Private Sub showAdditionalPopupMenu(sender As EnhancedListView, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim ctxMenu As ContextMenuStrip
            ctxMenu = sender.getPopupContextMenuStrip()

            ' Add a separator before adding additional items.
            ctxMenu.Items.Add("-")
            Dim addButton As ToolStripItem = ctxMenu.Items.Add("Image Compressor")
            addButton.Tag = -1
            AddHandler addButton.Click, AddressOf Me.runImageCompressor
            ' Now show the popup menu to the user.
            ctxMenu.Show(sender, e.Location)
        End If

    End Sub

    Private Sub runImageCompressor(sender As Object, e As EventArgs)
        Dim x As New ImageCompressor()

        ' Reads the Table column of the first selected row, the same schema-qualified name that
        ' the list displays.
        x.table = listView.SelectedItems.Item(0).SubItems(1).Text
        x.database = database
        x.ShowDialog()
    End Sub
#End Region

#Region "Events from graph"
    Private Sub ChartClicked(sender As Object, e As EventArgs)
        ' The implicit cast from EventArgs to TremapEventArgs exposes textClicked, which is passed
        ' on as the table name.
        Dim t As TremapEventArgs = e
        TableSizeAdvisor.ShowDialog(database, t.textClicked)
    End Sub
#End Region
End Class
