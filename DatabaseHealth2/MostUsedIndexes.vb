' Lists the indexes of the current database whose combined seeks, scans and lookups are above the
' average for all of its indexes. The constructor clears the main form, builds the column headers,
' then runs the embedded query. LoadFromReader fills the list, tracks the largest value in each
' numeric column to size those columns, and only then shows the list. If no rows come back, a
' message is shown instead.
Imports DatabaseHealthComponents

''' <summary>
''' The list view is created with the report and filled only by LoadFromReader.
''' </summary>
Public Class MostUsedIndexes
    Inherits ReportBaseClass

    Private listView As New EnhancedListView

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)
            setupControls()

#Region "SQL Query"
            Dim xmlDoc As New XElement("code")
            ' Wrapping the multi-line literal in a CDATA element and reading its Value back yields
            ' the raw SQL text. Size in MB is used pages times 8 KB divided by 1024, so 256 pages
            ' gives 2 MB. The WHERE on s.database_id makes the LEFT JOIN drop indexes with no
            ' usage statistics. The final filter compares each index with the CTE average of
            ' totalUsage.
            xmlDoc.Add(New XCData("
;WITH indexCTE as
(
	SELECT s.user_seeks + s.user_scans + s.user_lookups as totalUsage,
		   SCHEMA_NAME(t.schema_id) AS 'SchemaName',
		   OBJECT_NAME(i.object_id) AS TableName,
		   i.name AS IndexName,
		   i.type_desc,
		   (8.0 * SUM(a.used_pages))/1024.0 AS 'Indexsize(MB)',
		   s.user_seeks,
		   s.user_scans, 
		   s.user_lookups, 
		   s.user_updates
	  FROM sys.indexes AS i WITH (NOLOCK)
	  LEFT OUTER JOIN sys.dm_db_index_usage_stats s WITH (NOLOCK) ON i.object_id=s.object_id AND i.index_id=s.index_id AND s.database_id = DB_ID()
	 INNER JOIN sys.partitions AS p WITH (NOLOCK) ON p.object_id = i.object_id AND p.index_id = i.index_id
	 INNER JOIN sys.allocation_units AS a WITH (NOLOCK) ON a.container_id = p.partition_id
	 INNER JOIN sys.[tables] AS t WITH (NOLOCK) ON t.[object_id] = i.[object_id] 
	 WHERE OBJECT_NAME(i.object_id) not in('SessionSettings','AccessLog','AuthorizationLog','Tracking_ReIndex_job','')
	   AND i.type > 0
	   AND s.database_id is not null
	 GROUP BY i.object_id,
			  i.type_desc,
			  i.name,
			  s.user_seeks, 
			  s.user_scans, 
			  s.user_lookups, 
			  s.user_updates,
			  t.schema_id
) 
SELECT * 
FROM indexCTE
WHERE totalUsage > (SELECT AVG(totalUsage) FROM indexCTE)
 ORDER BY user_seeks + user_scans + user_lookups desc; -- DatabaseHealth
"))
            Dim sqlQuery As String = xmlDoc.Value
#End Region

            ' When the query fails to open, nothing is loaded and the list is never shown.
            If OpenQuery(sqlQuery) Then

                LoadFromReader()
                CloseQuery()
            End If

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            ' Clearing happens before the query runs, so earlier report controls are gone even if
            ' this report finds nothing.
            mainForm.removeAllListViewsAndCharts()

            listView.MakeColumnHeaders( _
            "Row", 60, HorizontalAlignment.Center, _
            "Total Usage", 200, HorizontalAlignment.Center, _
            "Table", 200, HorizontalAlignment.Center, _
            "Index Name", 250, HorizontalAlignment.Center, _
            "Type", 100, HorizontalAlignment.Center, _
            "Size", 150, HorizontalAlignment.Center, _
            "Seeks", 150, HorizontalAlignment.Center, _
            "Scans", 150, HorizontalAlignment.Center, _
            "Lookups", 150, HorizontalAlignment.Center, _
            "Updates", 150, HorizontalAlignment.Center)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub LoadFromReader()
        Try
            Dim rowCount As Integer = 0
            Dim totalUsage As Long = 0
            Dim userSeeks As Long = 0
            Dim userScans As Long = 0
            Dim userLookups As Long = 0
            Dim userUpdates As Long = 0
            Do While reader.Read
                rowCount += 1
                Dim indexName As String = CStr(reader("IndexName"))
                ' The type text is shortened in two steps: NONCLUSTERED first becomes
                ' NONClustered, then NonClust. Size is turned from MB back into bytes for
                ' BytesAsString.
                listView.AddRow(10, rowCount.ToString, CStr(reader("totalUsage")), CStr("[" + reader("SchemaName") + "].[" + reader("TableName") + "]"), indexName, _
                          reader("type_desc").ToString.Replace("CLUSTERED", "Clustered").Replace("NONClustered", "NonClust"), _
                          NumberFormatter.BytesAsString(reader("Indexsize(MB)") * 1024 * 1024), CStr(reader("user_seeks")), CStr(reader("user_scans")), CStr(reader("user_lookups")), CStr(reader("user_updates")), "", "", "")
                ' These running maximums only size the columns below. They hold the largest value
                ' seen in each column, not totals.
                totalUsage = Math.Max(reader("totalUsage"), totalUsage)
                userSeeks = Math.Max(reader("user_seeks"), userSeeks)
                userScans = Math.Max(reader("user_scans"), userScans)
                userLookups = Math.Max(reader("user_lookups"), userLookups)
                userUpdates = Math.Max(reader("user_updates"), userUpdates)
            Loop

            ' The rows are counted while reading, so an empty result shows the message and skips
            ' showing the list.
            If rowCount = 0 Then
                showNoneFoundMessage("There are no indexes being used for this database.")
                Exit Sub
            End If


            ' The numeric columns are sized from their largest value. Columns 2 to 5 hold text and
            ' are sized to their content instead.
            resizeNumericListviewColumn(rowCount, 1000, listView, 0)
            resizeNumericListviewColumn(totalUsage, 1000000, listView, 1)

            listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 2, 3, 4, 5)
            resizeNumericListviewColumn(userSeeks, 1000000, listView, 6)
            resizeNumericListviewColumn(userScans, 1000000, listView, 7)
            resizeNumericListviewColumn(userLookups, 10000000, listView, 8)
            resizeNumericListviewColumn(userUpdates, 10000000, listView, 9)

            ' The list is shown only after every row is added and all columns are sized.
            mainForm.hideAllPanelsShowOneListView(listView, "Most Used Indexes for " & database.getDatabaseName)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub


End Class
