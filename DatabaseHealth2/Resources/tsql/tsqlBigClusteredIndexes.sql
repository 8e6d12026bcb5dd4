-- Clustered indexes of the current database whose key is wider than a bigint (every
-- nonclustered index carries that key in each of its rows), on tables with more rows than
-- @parameter1: key bytes per row, table, index, rows and key columns, widest first.
SELECT SUM(c.max_length) AS SizePerRow,
       '[' + s.name + '].[' + t.name + ']' AS TableName,
       i.name AS IndexName,
       MAX(p.[rows]) AS [Rows],
       STUFF((SELECT ', ' + c2.name
                FROM sys.index_columns AS ic2 WITH (NOLOCK)
               INNER JOIN sys.columns AS c2 WITH (NOLOCK) ON c2.object_id = ic2.object_id AND c2.column_id = ic2.column_id
               WHERE ic2.object_id = i.object_id AND ic2.index_id = i.index_id AND ic2.key_ordinal > 0
               ORDER BY ic2.key_ordinal
                 FOR XML PATH('')), 1, 2, '') AS [Columns]
  FROM sys.indexes AS i WITH (NOLOCK)
 INNER JOIN sys.tables AS t WITH (NOLOCK) ON t.object_id = i.object_id
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
 INNER JOIN sys.index_columns AS ic WITH (NOLOCK) ON ic.object_id = i.object_id AND ic.index_id = i.index_id AND ic.key_ordinal > 0
 INNER JOIN sys.columns AS c WITH (NOLOCK) ON c.object_id = ic.object_id AND c.column_id = ic.column_id
 CROSS APPLY (SELECT SUM(pt.[rows]) AS [rows]
                FROM sys.partitions AS pt WITH (NOLOCK)
               WHERE pt.object_id = i.object_id AND pt.index_id = i.index_id) AS p
 WHERE i.type = 1
   AND t.is_ms_shipped = 0
   AND p.[rows] > CAST(@parameter1 AS BIGINT)
 GROUP BY s.name, t.name, i.name, i.object_id, i.index_id
HAVING SUM(c.max_length) > 8
 ORDER BY SizePerRow DESC, [Rows] DESC; -- DatabaseHealth
