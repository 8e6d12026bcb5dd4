''' <summary>
''' Dialog that lists one table's partitions. ShowDialog stores the database and table and sets the
''' heading before the form opens, and the Load handler then queries the catalog views for each
''' partition's row count, share of rows, boundary values and filegroup, filling ListView1 with one
''' row per partition. Callers must use this ShowDialog rather than the base one, because Load reads
''' the stored database and table name. The picture and the link open the same web page in the
''' default browser, and OK closes the dialog.
''' </summary>
Public Class PartitionedTableAdvisor
    Dim database As Database = Nothing
    Dim m_table As String
    ''' <summary>
    ''' Shadows the base method so callers must supply the database and table; partitionKeyValue
    ''' appears only in the heading.
    ''' </summary>
    Public Shadows Function ShowDialog(ByRef database As Database, ByVal table As String, ByVal partitionKeyValue As String) As DialogResult
        Me.database = database
        m_table = table
        Label1.Text = "Partition details for " & table & "                               Partition key: " & partitionKeyValue
        Return MyBase.ShowDialog()
    End Function
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("http://product.example/Partitioned-Table-Advisor")
    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://product.example/Partitioned-Table-Advisor")
    End Sub
    Private Sub PartitionedTableAdvisor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The array repeats header text, width and alignment for each of the six columns.
        ListView1.MakeColumnHeaders(New Object() {"Partition Number", 80, HorizontalAlignment.Center, "Row Count", 100, HorizontalAlignment.Center, "Percent", 70, HorizontalAlignment.Center, "Low Range", 150, HorizontalAlignment.Center, "High Range", 150, HorizontalAlignment.Center, "Filegroup", 150, HorizontalAlignment.Center})
        ListView1.Items.Clear()

        ' Pooling is turned off, so each dialog opens its own connection, which the Using block
        ' closes.
        Using conn As New SqlClient.SqlConnection(database.getFullDataSourceString + ";Pooling=false;")
        conn.Open()

        ' The first CTE takes the partition function and scheme of the heap or clustered index
        ' (index_id below 2). Each partition's high value is the boundary with its own number and
        ' its low value the boundary before it, so partition 1 has no low value and the last
        ' partition no high value. Percentage uses integer division, so 1 row out of 3 shows 33,
        ' and NULLIF gives NULL instead of dividing by zero when the table is empty.
        Dim x As XElement = <code><![CDATA[
;WITH partitionFunctionCTE as
(
	SELECT TOP 1 pf.name PartitionFunction, i.object_id, ps.data_space_id PartitionSchemeId
	  FROM sys.indexes i
	  JOIN sys.partition_schemes ps on ps.data_space_id = i.data_space_id
	  JOIN sys.partition_functions pf on pf.function_id = ps.function_id 
	 WHERE index_id < 2 
	   AND i.object_id = object_id(@tableName)
),
rangeValuesCTE as
(
	SELECT PF.[name], RV.boundary_id, RV.[value]
	  FROM sys.partition_range_values AS RV
	  JOIN sys.partition_functions AS PF
	    ON RV.function_id = PF.function_id
)
SELECT st.partition_number, st.row_count, st.row_count * 100 / NULLIF(sum(st.row_count) over (), 0) as Percentage, 
       cte.PartitionFunction, rangeCte2.[value] as MinValue, rangeCte.[value] as MaxValue,
       fg.name AS filegroup_name
  FROM sys.dm_db_partition_stats st
 INNER JOIN partitionFunctionCTE as cte on cte.object_id = st.object_id
 LEFT JOIN rangeValuesCTE as rangeCte on rangeCte.name = cte.PartitionFunction and rangeCte.boundary_id = st.partition_number
 LEFT JOIN rangeValuesCTE as rangeCte2 on rangeCte2.name = cte.PartitionFunction and rangeCte2.boundary_id + 1 = st.partition_number

 INNER JOIN sys.destination_data_spaces dds ON st.partition_number = dds.destination_id AND dds.partition_scheme_id = cte.PartitionSchemeId
 INNER JOIN sys.filegroups fg ON dds.data_space_id = fg.data_space_id
 WHERE index_id < 2 
   AND st.object_id = OBJECT_ID(@tableName)
 ORDER BY st.partition_number ASC; -- DatabaseHealth  
]]></code>

        Dim objquery As String = x.Value
        Dim query As New Query()
        Dim cmd As New SqlClient.SqlCommand(objquery, conn)

        'Store the table name in a parameter
        query.setQueryParamVarchar(cmd, "@tableName", m_table)

        ListView1.Items.Clear()
        Using dr As SqlClient.SqlDataReader = query.WrapExecuteReader(cmd, 90)

        Do While dr.Read
            ' Every row carries the same function name, so the label shows it once rows exist and
            ' keeps its designer text when there are none.
            Label2.Text = "Partition Function: " & dr(3).ToString
            ' Passes the result columns in display order, skipping the function name; a NULL
            ' percentage becomes "" and so shows as just "%".
            ListView1.AddRow(6, dr(0), dr(1), dr(2).ToString + "%", dr(4).ToString, dr(5).ToString, dr(6), "", "", "", "", "", "", "")
        Loop
        dr.Close()
        End Using
        conn.Close()
        End Using
        ' Best-fit sizing runs only when rows were added and covers the first five columns; the
        ' filegroup column keeps its width of 150.
        If ListView1.Items.Count > 0 Then
            ListView1.resizeColumnBestFit(0)
            ListView1.resizeColumnBestFit(1)
            ListView1.resizeColumnBestFit(2)
            ListView1.resizeColumnBestFit(3)
            ListView1.resizeColumnBestFit(4)
        End If
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
