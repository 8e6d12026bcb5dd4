Imports System.Data.SqlClient
Imports DatabaseHealthComponents

''' <summary>
''' The Enterprise Index Review Report of the indexing overview: every index of the database on one
''' page, with its columns, size and use since the server started, so they can be reviewed
''' together.
''' </summary>
Public Class IndexReview

    ''' <summary>
    ''' Both fields are filled through the setters below before the form is shown. The Load handler
    ''' reads them.
    ''' </summary>
    Private m_connectString As String = ""
    Private m_databaseName As String = ""

    Public Sub SetConnectString(ByVal connectString As String)
        m_connectString = connectString
    End Sub

    Public Sub SetDatabaseName(ByVal databaseName As String)
        m_databaseName = databaseName
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' One row per index of the user tables (heaps left out), by table then index id. Reads count
    ''' seeks, scans and lookups; an index the server has not used since it started shows 0.
    ''' </summary>
    Private Sub IndexReview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TitleLabel.Text = "Index Review: " & m_databaseName
        ' Eight columns. AddRow below passes 8 values in this same order.
        IndexListView.MakeColumnHeaders("Table", 180, HorizontalAlignment.Left,
                                        "Index", 200, HorizontalAlignment.Left,
                                        "Type", 80, HorizontalAlignment.Center,
                                        "Key Columns", 180, HorizontalAlignment.Left,
                                        "Included Columns", 150, HorizontalAlignment.Left,
                                        "Size", 70, HorizontalAlignment.Center,
                                        "Reads", 70, HorizontalAlignment.Center,
                                        "Writes", 70, HorizontalAlignment.Center)

        ' Each STUFF removes the leading ", " from the FOR XML PATH concatenation, so ", Id, Name"
        ' becomes "Id, Name", and ISNULL turns an index with no such columns into an empty string.
        ' Key columns follow key_ordinal and included ones follow index_column_id. UsedBytes is
        ' used pages times 8192, so 10 pages gives 81920. The usage stats are a LEFT JOIN, so an
        ' index with no usage row is still listed. DB_ID() with no argument is the connected
        ' database, which matches the usage rows to it.
        Dim xml = <code><![CDATA[
SELECT QUOTENAME(s.[name]) + '.' + QUOTENAME(t.[name]) AS TableName,
       i.[name] AS IndexName,
       i.type_desc,
       ISNULL(STUFF(( SELECT ', ' + c.[name]
                        FROM sys.index_columns AS ic
                             INNER JOIN sys.columns AS c ON c.[object_id] = ic.[object_id]
                                                        AND c.column_id = ic.column_id
                       WHERE ic.[object_id] = i.[object_id]
                         AND ic.index_id = i.index_id
                         AND ic.is_included_column = 0
                       ORDER BY ic.key_ordinal
                         FOR XML PATH('') ), 1, 2, ''), '') AS KeyCols,
       ISNULL(STUFF(( SELECT ', ' + c.[name]
                        FROM sys.index_columns AS ic
                             INNER JOIN sys.columns AS c ON c.[object_id] = ic.[object_id]
                                                        AND c.column_id = ic.column_id
                       WHERE ic.[object_id] = i.[object_id]
                         AND ic.index_id = i.index_id
                         AND ic.is_included_column = 1
                       ORDER BY ic.index_column_id
                         FOR XML PATH('') ), 1, 2, ''), '') AS IncludeCols,
       ISNULL(( SELECT SUM(ps.used_page_count) * 8192
                  FROM sys.dm_db_partition_stats AS ps
                 WHERE ps.[object_id] = i.[object_id]
                   AND ps.index_id = i.index_id ), 0) AS UsedBytes,
       ISNULL(us.user_seeks + us.user_scans + us.user_lookups, 0) AS Reads,
       ISNULL(us.user_updates, 0) AS Writes
  FROM sys.indexes AS i
       INNER JOIN sys.tables AS t ON t.[object_id] = i.[object_id]
       INNER JOIN sys.schemas AS s ON s.[schema_id] = t.[schema_id]
       LEFT OUTER JOIN sys.dm_db_index_usage_stats AS us ON us.database_id = DB_ID()
                                                        AND us.[object_id] = i.[object_id]
                                                        AND us.index_id = i.index_id
 WHERE i.index_id > 0
   AND t.is_ms_shipped = 0
 ORDER BY TableName, i.index_id;  -- DatabaseHealth
]]></code>

        Try
            ' The Database is built from the connect string and the chosen database name, so the
            ' connection, and DB_ID() in the query, refer to that database.
            Dim database As New Database(m_connectString, m_databaseName)
            Using conn As New SqlConnection(database.getFullDataSourceString + ";Pooling=false;")
                conn.Open()
                Dim command As New SqlCommand(xml.Value, conn)
                Dim q As New Query
                Dim reader As SqlDataReader = q.WrapExecuteReader(command, 90)
                While reader.Read()
                    ' Every value converted with CStr or CLng comes from ISNULL or from a catalog
                    ' column that is not NULL for index_id > 0, so no DBNull reaches the
                    ' conversions.
                    IndexListView.AddRow(8, CStr(reader("TableName")), CStr(reader("IndexName")),
                                         New StringHelper().ProperCaseClusteredNonClustered(CStr(reader("type_desc"))),
                                         CStr(reader("KeyCols")), CStr(reader("IncludeCols")),
                                         NumberFormatter.BytesAsString(CLng(reader("UsedBytes"))),
                                         CStr(reader("Reads")), CStr(reader("Writes")))
                End While
                reader.Close()
            End Using
        Catch ex As Exception
            ' Errors are only logged, so the list keeps any rows added before the failure and
            ' otherwise stays empty.
            DebugMessages.Send(ex.Message, DebugMessages.MessageTypes.MSG_ERROR, "", Nothing)
        End Try
    End Sub

End Class
