-- The user tables of the current database without a clustered index (heaps): schema, table,
-- rows and the [schema].[table] name, largest first.
SELECT s.name AS SchemaName,
       t.name AS TableName,
       SUM(p.[rows]) AS NumRows,
       '[' + s.name + '].[' + t.name + ']' AS FullName
  FROM sys.tables AS t WITH (NOLOCK)
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
 INNER JOIN sys.partitions AS p WITH (NOLOCK) ON p.object_id = t.object_id AND p.index_id = 0
 WHERE t.is_ms_shipped = 0
 GROUP BY s.name, t.name
 ORDER BY NumRows DESC, s.name, t.name; -- DatabaseHealth
