' Lists, for the connected database, every index column that sits in an INCLUDE clause and is
' varchar(max), nvarchar(max) or varbinary(max), limited to tables whose partitions hold more than
' 10000 rows in total. The constructor sets the base report parameters, lays out the list view
' columns, then runs the query; rows are loaded and the query closed only when OpenQuery succeeds.
' LoadFromReader walks the shared reader, numbers each row, and either shows a none-found message
' or sizes the columns and hands the list view to the main form.
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient

Public Class LOBColumnIndexes
    Inherits ReportBaseClass

    ''' <summary>
    ''' Created with the report and filled by LoadFromReader; it is passed to the main form only
    ''' when at least one row was read.
    ''' </summary>
    Private listView As New EnhancedListView()

    Public Sub New(ByRef mainFormIn As MainForm, ByRef database As Database)
        Try
            ' Runs before setupControls, which calls through mainForm to clear the existing list
            ' views and charts.
            SetInitialParams(mainFormIn, database)
            setupControls()

            ' The T-SQL for this report is kept in an XML literal so it can span several lines
            Dim codeElement As XElement = <code><![CDATA[
;WITH rowsCTE as
(
    SELECT SP.object_id, SUM(SP.rows) AS [total_rows]
    FROM sys.partitions SP
    GROUP BY SP.object_id
)
SELECT DB_NAME() as [Database],
'[' + SCHEMA_NAME(o.schema_id) + ']' + '.' + '[' + OBJECT_NAME(i.object_id) + ']' AS TableName,
       i.name AS IndexName,
       ic.index_column_id,
       col.name AS ColumnName,
       t.name AS DataType,
       col.max_length,
       col.is_nullable,
       r.total_rows
FROM sys.indexes i
INNER JOIN sys.index_columns ic ON i.object_id = ic.object_id AND i.index_id = ic.index_id
INNER JOIN sys.columns col ON ic.object_id = col.object_id AND ic.column_id = col.column_id
INNER JOIN sys.types t ON col.user_type_id = t.user_type_id
INNER JOIN rowsCTE r on i.object_id = r.object_id
INNER JOIN sys.objects o on o.object_id = i.object_id
WHERE i.is_hypothetical = 0 -- Exclude hypothetical indexes
    AND ic.is_included_column = 1 -- Only include columns in INCLUDE clause
    AND t.name IN ('varchar', 'nvarchar', 'varbinary') -- Check for the unbounded data types
    AND col.max_length = -1 -- Indicates an unbounded column (varchar(max), nvarchar(max), varbinary(max))
    AND r.total_rows > 10000 -- filter out small tables
ORDER BY r.total_rows DESC, TableName, IndexName, ic.index_column_id;
]]></code>

            ' Value returns only the CDATA text, so OpenQuery gets the bare SQL without the
            ' surrounding code element.
            Dim sqlCode As String = codeElement.Value

            If OpenQuery(sqlCode) Then
                LoadFromReader()
                CloseQuery()
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub setupControls()
        Try
            mainForm.removeAllListViewsAndCharts()

            ' Nine headers, in the same order as the nine values LoadFromReader passes to AddRow,
            ' with the running Row number first.
            listView.MakeColumnHeaders("Row", 60, HorizontalAlignment.Center,
                                      "Table", 200, HorizontalAlignment.Center,
                                      "Index Name", 250, HorizontalAlignment.Center,
                                      "Index Column ID", 110, HorizontalAlignment.Center,
                                      "Column Name", 100, HorizontalAlignment.Center,
                                      "Data Type", 150, HorizontalAlignment.Center,
                                      "Max Length", 150, HorizontalAlignment.Center,
                                      "Is Nullable", 150, HorizontalAlignment.Center,
                                      "Total Rows", 150, HorizontalAlignment.Center)

        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Public Sub LoadFromReader()
        Try
            Dim rowsAdded As Integer = 0
            While reader.Read()
                rowsAdded += 1
                ' The database name is bracketed and put in front of the already bracketed schema
                ' and table, for example [db1].[dbo].[T1]; rowsAdded is incremented before the
                ' call, so the Row column reads 1, 2, 3 in the query's descending total_rows
                ' order.
                listView.AddRow(9, rowsAdded.ToString(), "[" + reader("Database") + "]." + reader("TableName"), reader("IndexName"),
                                reader("index_column_id").ToString(),
                                reader("ColumnName"),
                                reader("DataType"),
                                reader("max_length"),
                                reader("is_nullable"),
                                reader("total_rows"))
            End While

            ' An empty result shows the message instead of the list view.
            If rowsAdded = 0 Then
                showNoneFoundMessage("There are no indexes with LOB columns for this database.")
            Else
                ' The Row column (index 0) is sized from the final row count, with 1000 passed
                ' alongside it.
                resizeNumericListviewColumn(rowsAdded, 1000, listView, 0)

                ' Table and Index Name fit their content; Index Column ID through Total Rows fit
                ' their header text.
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent, 1, 2)
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 3, 4, 5)
                listView.ResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize, 6, 7, 8)

                mainForm.hideAllPanelsShowOneListView(listView, "Indexes with LOB Columns for " + database.getDatabaseName)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

End Class
