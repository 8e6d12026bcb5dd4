' Builds a report of the current database's indexes whose combined seeks, scans and lookups total
' under 1000, most-updated first. The constructor sets the base parameters, then prepares the form
' and column headers, then runs the embedded T-SQL and, only if the query opens, fills the list
' view from the reader and closes it. While loading, the largest value in each count column is
' tracked so those columns can be sized afterwards. An empty result shows a message instead of the
' list view, and every step routes errors to HandleException.
Imports DatabaseHealthComponents

Public Class InefficientIndexes 	'EDITION_SUPPORT: ENTERPRISE_ONLY
    Inherits ReportBaseClass

    Dim listView As EnhancedListView = New EnhancedListView

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            SetInitialParams(mainFormIn, database, False)
            ' Must run before LoadFromReader, because it clears the main form's existing list
            ' views and creates the column headers that the rows are added under.
            setupControls()
            ' Type greater than zero leaves heaps out, and requiring a non-null database_id drops
            ' indexes that have no usage-stats row. Size is used pages times 8 KB divided by 1024,
            ' so 256 pages gives 2 MB.
            Dim code As XElement = <code><![CDATA[
SELECT SCHEMA_NAME(t.schema_id) AS 'SchemaName',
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
   AND s.user_seeks + s.user_scans + s.user_lookups < 1000
 GROUP BY i.object_id,
          i.type_desc,
		  i.name,
		  s.user_seeks, 
		  s.user_scans, 
		  s.user_lookups, 
		  s.user_updates,
		  t.schema_id
 ORDER BY s.user_updates desc; -- DatabaseHealth
]]></code> 'Do not change this first comment line, it is used for xquery
            ' The CDATA content is read back as plain text, so the query keeps its line breaks and
            ' quotes unescaped.
            Dim query As String = code.Value
            If OpenQuery(query) Then
                LoadFromReader()
                CloseQuery()
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub
    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts() 'Get ready for a new listview

            listView.MakeColumnHeaders("Row", 60, HorizontalAlignment.Center,
                                       "Table", 200, HorizontalAlignment.Center,
                                       "Index Name", 250, HorizontalAlignment.Center,
                                       "Type", 100, HorizontalAlignment.Center,
                                       "Size", 150, HorizontalAlignment.Center,
                                       "Seeks", 150, HorizontalAlignment.Center,
                                       "Scans", 150, HorizontalAlignment.Center,
                                       "Lookups", 150, HorizontalAlignment.Center,
                                       "Updates", 150, HorizontalAlignment.Center)
        Catch ex As Exception
            HandleException(ex)
            Return
        End Try
    End Sub

    Public Sub LoadFromReader()
        Try
            Dim rowcount As Integer = 0
            Dim actualSeeksMax As Integer = 0
            Dim actualScansMax As Integer = 0
            Dim actualLookupsMax As Integer = 0
            Dim actualUpdatesMax As Integer = 0
            Do While reader.Read
                rowcount += 1

                ' The type text is rewritten in two steps whose order matters: NONCLUSTERED first
                ' becomes NONClustered, which the second replace turns into NonClust. The size is
                ' converted from MB back to bytes for BytesAsString, so 2 MB is passed as 2097152.
                listView.AddRow(9, rowcount.ToString,
                                "[" + reader.Item("SchemaName") + "].[" + reader.Item("TableName") + "]",
                                reader.Item("IndexName"),
                                reader.Item("type_desc").ToString.Replace("CLUSTERED", "Clustered").Replace("NONClustered", "NonClust"),
                                NumberFormatter.BytesAsString(reader.Item("Indexsize(MB)") * 1024 * 1024),
                                reader.Item("user_seeks"),
                                reader.Item("user_scans"),
                                reader.Item("user_lookups"),
                                reader.Item("user_updates"),
                                "",
                                "",
                                "",
                                "")
                ' These running maxima feed the width calls for columns 5 to 8 after the loop.
                actualSeeksMax = Math.Max(reader("user_seeks"), actualSeeksMax)
                actualScansMax = Math.Max(reader("user_scans"), actualScansMax)
                actualLookupsMax = Math.Max(reader("user_lookups"), actualLookupsMax)
                actualUpdatesMax = Math.Max(reader("user_updates"), actualUpdatesMax)
            Loop
            ' With no rows the method leaves before any resizing and before the list view is
            ' shown, so only the message appears.
            If rowcount = 0 Then
                showNoneFoundMessage("There are no Inefficient indexes for this database.")
                Exit Sub
            End If
            ' Column 0 is sized from the row count and columns 1 to 4 from their content, while
            ' the count columns use the maxima gathered in the loop.
            resizeNumericListviewColumn(rowcount, 1000, listView, 0)
            listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2, 3, 4)
            resizeNumericListviewColumn(actualSeeksMax, 10000, listView, 5)
            resizeNumericListviewColumn(actualScansMax, 10000, listView, 6)
            resizeNumericListviewColumn(actualLookupsMax, 100000, listView, 7)
            resizeNumericListviewColumn(actualUpdatesMax, 100000, listView, 8)
            mainForm.hideAllPanelsShowOneListView(listView, "Inefficient Indexes for " + database.getDatabaseName)
        Catch ex As Exception
            HandleException(ex)
            Exit Sub
        End Try
    End Sub
End Class
