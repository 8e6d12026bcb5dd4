' Finds groups of indexes on the same table whose key and included column lists are identical, and
' shows them as a pie chart of wasted space beside a list view. The constructor runs a fixed
' sequence: set up the headers, pick the SQL text by server version, open the query, read every
' row, close the query, then show the controls. LoadFromReader names each pie point with the row's
' list-view index, and ChartClicked parses that name back to find the item. Both click handlers
' open the same advisor dialog with the same sub-item values. The longest column list seen while
' reading decides whether the columns are resized to their content.
Imports System.Windows.Forms.DataVisualization.Charting
Imports DatabaseHealthComponents

Public Class DuplicateIndexes
    Inherits NewPieReport

    ''' <summary>
    ''' Length of the longest key-plus-included column text read so far; ShowControls resizes the
    ''' columns to content only when this exceeds 50 characters.
    ''' </summary>
    Private maxLength As Integer = 0

    Sub New(ByRef mainFormIn As MainForm,
            ByRef database As Database)

        MyBase.New()

        ' get the info and populate the form

        Try
            ' An exception thrown anywhere in this sequence skips the remaining steps and goes to
            ' HandleException.
            SetInitialParams(mainFormIn, database, False)
            setupControls()

            ' The reader is opened, drained and closed before any control is shown, so rowsRead
            ' and maxLength are final when ShowControls runs.
            Dim queryTxt As String = getSqlForDupliateIndexes(database)
            OpenQuery(queryTxt)
            LoadFromReader()
            CloseQuery()
            ShowControls()
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns one of two fixed queries. Both give one row per group of duplicates with these
    ''' columns: schema, table, key columns, included columns ('' when none), a constant 0, the
    ''' group size, and the estimated waste in KB, sorted by waste descending. Column names are
    ''' joined with ', ' through FOR XML PATH and cut with SUBSTRING from position 2, which drops
    ''' the leading comma but keeps a leading space.
    ''' </summary>
    Private Function getSqlForDupliateIndexes(ByRef targetDatabase As Database) As String
        Dim sql As String = ""
        ' The two queries differ only in the has_filter = 0 condition in the CTE. In the newer
        ' one, that condition drops filtered indexes from the CTE and, through the inner join,
        ' from every group.
        If targetDatabase.IsSqlServer2005orOlder() Then
            ' The CTE sizes each index as 8 KB times its used pages. Clustered indexes count as 0
            ' KB, and any 0 KB size is then replaced by its group's average, so a clustered index
            ' grouped with a 600 KB index becomes 300 and 600. Waste is the group sum divided by
            ' the count, times one less than the count: 900 / 2 * 1 = 450 KB, or 1000 / 2 * 1 =
            ' 500 for indexes of 400 and 600 KB. These are integer divisions, so fractions are
            ' dropped.
            Dim xml = <code><![CDATA[
WITH dupeIndexCTE
         AS ( SELECT OBJECT_NAME([i].object_id) AS [TableName],
                     [i].[name] AS [IndexName],
                     [i].[index_id] AS [IndexID],
                     8 * SUM([a].[used_pages]) AS 'IndexSizeKB',
                     [i].object_id AS object_id
              FROM [sys].[indexes] AS [i]
                   JOIN [sys].[partitions] AS [p] ON [p].object_id = [i].object_id
                                                 AND [p].[index_id] = [i].[index_id]
                   JOIN [sys].[allocation_units] AS [a] ON [a].[container_id] = [p].[partition_id]
              GROUP BY [i].object_id,
                       [i].[index_id],
                       [i].[name]
            )
     SELECT DISTINCT [SchemaName],
			         [TableName],
                     [KeyCols],
                     ISNULL([IncludeCols], '') AS [IncludeCols],
                     0 AS [IndexSizeKB],
                     [dupes],
                     SUM([IndexSizeKB]) OVER(PARTITION BY [TableName],
                                                          [KeyCols],
                                                          [IncludeCols],
											              [SchemaName]) / [dupes] * ([dupes] - 1) AS [Waste]
     FROM( 
           SELECT [SchemaName],
			      [TableName],
                  [IndexName],
                  [KeyCols],
                  [IncludeCols],
                  CASE
                      WHEN [IndexSizeKB] = 0
                      THEN AVG([IndexSizeKB]) OVER(PARTITION BY [TableName],
                                                                [KeyCols],
                                                                [IncludeCols],
											                    [SchemaName])
                      ELSE [IndexSizeKB]
                  END AS [IndexSizeKB],
                  COUNT(1) OVER(PARTITION BY [TableName],
                                             [KeyCols],
                                             [IncludeCols],
											 [SchemaName]) AS [dupes]
           FROM(
                    SELECT SCHEMA_NAME([Tab].[schema_id]) as [SchemaName],
					       [Tab].[name] AS [TableName],
                           [Ind].[name] AS [IndexName],
                           SUBSTRING((
                             SELECT ', ' + [AC].[name]
                             FROM [sys].[tables] AS [T]
                                  INNER JOIN [sys].[indexes] AS [I] ON [T].object_id = [I].object_id
                                  INNER JOIN [sys].[index_columns] AS [IC] ON [I].object_id = [IC].object_id
                                                                          AND [I].[index_id] = [IC].[index_id]
                                  INNER JOIN [sys].[all_columns] AS [AC] ON [T].object_id = [AC].object_id
                                                                        AND [IC].[column_id] = [AC].[column_id]
                             WHERE [Ind].object_id = [I].object_id
                               AND [Ind].[index_id] = [I].[index_id]
                               AND [IC].[is_included_column] = 0
                             ORDER BY [IC].[key_ordinal]
                             FOR XML PATH( ''
                                         )
                                     ), 2, 8000) AS [KeyCols],
                             SUBSTRING((
                             SELECT ', ' + [AC].[name]
                             FROM [sys].[tables] AS [T]
                                  INNER JOIN [sys].[indexes] AS [I] ON [T].object_id = [I].object_id
                                  INNER JOIN [sys].[index_columns] AS [IC] ON [I].object_id = [IC].object_id
                                                                          AND [I].[index_id] = [IC].[index_id]
                                  INNER JOIN [sys].[all_columns] AS [AC] ON [T].object_id = [AC].object_id
                                                                        AND [IC].[column_id] = [AC].[column_id]
                             WHERE [Ind].object_id = [I].object_id
                               AND [Ind].[index_id] = [I].[index_id]
                               AND [IC].[is_included_column] = 1
                             ORDER BY [IC].[key_ordinal]
                             FOR XML PATH( ''
                                         )
                                       ), 2, 8000) AS [IncludeCols],
                             CASE
                                 WHEN [Ind].[type_desc] = 'CLUSTERED'
                                 THEN 0
                                 ELSE [cte].[IndexSizeKB]
                             END AS [IndexSizeKB]
                    FROM [sys].[indexes] AS [Ind]
                         INNER JOIN [sys].[tables] AS [Tab] ON [Tab].object_id = [Ind].object_id
                         INNER JOIN [dupeIndexCTE] AS [cte] ON [cte].[IndexID] = [Ind].[index_id]
                                                           AND [cte].object_id = [Ind].object_id
                    WHERE [Ind].[name] IS NOT NULL
               ) AS [t]
         ) AS [t2]
     WHERE [dupes] > 1
     ORDER BY [Waste] DESC;  -- DatabaseHealth
]]></code>
            ' Value returns the CDATA text unchanged, so quotes and brackets in the SQL need no VB
            ' escaping.
            sql = xml.Value
        Else
            ' SQL Server 2008 or newer
            Dim xml = <code><![CDATA[
WITH dupeIndexCTE
         AS ( SELECT OBJECT_NAME([i].object_id) AS [TableName],
                     [i].[name] AS [IndexName],
                     [i].[index_id] AS [IndexID],
                     8 * SUM([a].[used_pages]) AS 'IndexSizeKB',
                     [i].object_id AS object_id
              FROM [sys].[indexes] AS [i]
                   JOIN [sys].[partitions] AS [p] ON [p].object_id = [i].object_id
                                                 AND [p].[index_id] = [i].[index_id]
                   JOIN [sys].[allocation_units] AS [a] ON [a].[container_id] = [p].[partition_id]
              WHERE [i].[has_filter] = 0
              GROUP BY [i].object_id,
                       [i].[index_id],
                       [i].[name]
            )
     SELECT DISTINCT [SchemaName],
					 [TableName],
                     [KeyCols],
                     ISNULL([IncludeCols], '') AS [IncludeCols],
                     0 AS [IndexSizeKB],
                     [dupes],
                     SUM([IndexSizeKB]) OVER(PARTITION BY [TableName],
                                                          [KeyCols],
                                                          [IncludeCols],
											              [SchemaName]) / [dupes] * ([dupes] - 1) AS [Waste]
     FROM( 
           SELECT [SchemaName],
		          [TableName],
                  [IndexName],
                  [KeyCols],
                  [IncludeCols],
                  CASE
                      WHEN [IndexSizeKB] = 0
                      THEN AVG([IndexSizeKB]) OVER(PARTITION BY [TableName],
                                                                [KeyCols],
                                                                [IncludeCols],
											                    [SchemaName])
                      ELSE [IndexSizeKB]
                  END AS [IndexSizeKB],
                  COUNT(1) OVER(PARTITION BY [TableName],
                                             [KeyCols],
                                             [IncludeCols],
											 [SchemaName]) AS [dupes]
           FROM(
                    SELECT SCHEMA_NAME([Tab].[schema_id]) as [SchemaName],
						   [Tab].[name] AS [TableName],
                           [Ind].[name] AS [IndexName],
                           SUBSTRING((
                             SELECT ', ' + [AC].[name]
                             FROM [sys].[tables] AS [T]
                                  INNER JOIN [sys].[indexes] AS [I] ON [T].object_id = [I].object_id
                                  INNER JOIN [sys].[index_columns] AS [IC] ON [I].object_id = [IC].object_id
                                                                          AND [I].[index_id] = [IC].[index_id]
                                  INNER JOIN [sys].[all_columns] AS [AC] ON [T].object_id = [AC].object_id
                                                                        AND [IC].[column_id] = [AC].[column_id]
                             WHERE [Ind].object_id = [I].object_id
                               AND [Ind].[index_id] = [I].[index_id]
                               AND [IC].[is_included_column] = 0
                             ORDER BY [IC].[key_ordinal]
                             FOR XML PATH( ''
                                         )
                                     ), 2, 8000) AS [KeyCols],
                             SUBSTRING((
                             SELECT ', ' + [AC].[name]
                             FROM [sys].[tables] AS [T]
                                  INNER JOIN [sys].[indexes] AS [I] ON [T].object_id = [I].object_id
                                  INNER JOIN [sys].[index_columns] AS [IC] ON [I].object_id = [IC].object_id
                                                                          AND [I].[index_id] = [IC].[index_id]
                                  INNER JOIN [sys].[all_columns] AS [AC] ON [T].object_id = [AC].object_id
                                                                        AND [IC].[column_id] = [AC].[column_id]
                             WHERE [Ind].object_id = [I].object_id
                               AND [Ind].[index_id] = [I].[index_id]
                               AND [IC].[is_included_column] = 1
                             ORDER BY [IC].[key_ordinal]
                             FOR XML PATH( ''
                                         )
                                       ), 2, 8000) AS [IncludeCols],
                             CASE
                                 WHEN [Ind].[type_desc] = 'CLUSTERED'
                                 THEN 0
                                 ELSE [cte].[IndexSizeKB]
                             END AS [IndexSizeKB]
                    FROM [sys].[indexes] AS [Ind]
                         INNER JOIN [sys].[tables] AS [Tab] ON [Tab].object_id = [Ind].object_id
                         INNER JOIN [dupeIndexCTE] AS [cte] ON [cte].[IndexID] = [Ind].[index_id]
                                                           AND [cte].object_id = [Ind].object_id
                    WHERE [Ind].[name] IS NOT NULL
               ) AS [t]
         ) AS [t2]
     WHERE [dupes] > 1
     ORDER BY [Waste] DESC;  -- DatabaseHealth
]]></code>
            sql = xml.Value
        End If
        Return sql
    End Function

    ''' <summary>
    ''' Declares six columns. LoadFromReader must add values in this order, and both click handlers
    ''' read sub-items 1 to 5 by these positions.
    ''' </summary>
    Private Sub setupControls()
        Try
            listView.Name = "Duplicate Indexes"
            listView.MakeColumnHeaders(
                    {"Row", 50, HorizontalAlignment.Center,
                     "Schema", 150, HorizontalAlignment.Center,
                     "Table Name", 150, HorizontalAlignment.Center,
                     "Waste", 100, HorizontalAlignment.Center,
                     "# Dupes", 80, HorizontalAlignment.Center,
                      "Columns + (Included Colmns)", 300, HorizontalAlignment.Left})
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ShowControls()
        Try
            ' Existing report controls are cleared before either branch runs, whether rows were
            ' found or not.
            mainForm.removeAllListViewsAndCharts()

            ' Prevent showing empty chart and listview
            If rowsRead = 0 Then
                showNoneFoundMessage("There are no duplicate Indexes for this database.", "")
            Else
                'Size columns to contents not headers
                If maxLength > 50 Then
                    ' Done only when some column list is longer than 50 characters; shorter lists
                    ' keep the header widths from setupControls.
                    Me.listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, -1, -1, -1, -1)
                End If

                mainForm.ControlsAddGenericChart(pieChart, 0)
                ' Handlers are attached only when rows exist, so an empty report never wires up
                ' chart or double-click actions.
                AddHandler pieChart.ChartClicked, AddressOf Me.ChartClicked
                AddHandler listView.DoubleClick, AddressOf Me.ListView_DoubleClick
                mainForm.hideAllPanelsShowOneListView(listView, "Duplicate Indexes for " & database.getDatabaseName())
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads result columns by position: 0 schema, 1 table, 2 key columns, 3 included columns, 5
    ''' duplicate count and 6 waste in KB. Column 4, the constant 0, is not read.
    ''' </summary>
    Private Sub LoadFromReader()
        Try
            Dim resultsStrings(1000, 4) As String
            While reader.Read()

                ' Keys ' a, b' with includes ' c' become ' a, b ( c)'. An empty include string
                ' adds nothing.
                Dim columnList As String = reader(2)
                If reader(3).ToString.Length > 0 Then
                    columnList += " (" + reader(3) + ")"
                End If
                If columnList.Length > maxLength Then
                    maxLength = columnList.Length
                End If

                ' Waste arrives in KB and is multiplied by 1024 so that BytesAsString formats
                ' bytes. Row numbers start at 0 because rowsRead is incremented after the row is
                ' added.
                listView.AddRow(6, rowsRead.ToString, reader(0), reader(1), NumberFormatter.BytesAsString(reader(6) * 1024),
                                                       reader(5).ToString, columnList)

                ' The point's name is the current row index, which equals the list-view item index
                ' when the list starts empty. ChartClicked relies on this to find the item.
                pieChart.setChartPoint(reader(6), columnList, rowsRead.ToString)
                rowsRead += 1
            End While
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ' Handle double clicks on a duplicate index
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Uses the first selected item and passes schema, table, formatted waste, duplicate count
        ' and column text, the same sub-items that ChartClicked passes.
        Dim selectedItem As ListViewItem = listView.SelectedItems(0)
        DuplicateIndexesAdvisor.ShowDialog(database, selectedItem.SubItems(1).Text, selectedItem.SubItems(2).Text, selectedItem.SubItems(3).Text, selectedItem.SubItems(4).Text, selectedItem.SubItems(5).Text)
        selectedItem = Nothing
    End Sub

    Private Sub ChartClicked(ByRef sender As Object, ByVal offset As Integer, ByVal tooltip As String, ByVal name As String)
        Try
            ' The name was set from rowsRead in LoadFromReader, so it parses to a list-view index.
            ' A negative value skips the dialog, and a non-numeric name makes CInt throw, which
            ' goes to HandleException.
            Dim index As Integer = CInt(name)
            If index > -1 Then
                Dim selectedItem As ListViewItem = listView.Items(index)
                DuplicateIndexesAdvisor.ShowDialog(database, selectedItem.SubItems(1).Text, selectedItem.SubItems(2).Text, selectedItem.SubItems(3).Text, selectedItem.SubItems(4).Text, selectedItem.SubItems(5).Text)
                selectedItem = Nothing
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
