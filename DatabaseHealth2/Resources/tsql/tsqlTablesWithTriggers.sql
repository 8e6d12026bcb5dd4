-- The user tables of the current database that have triggers: schema, table, number of
-- triggers and the [schema].[table] name, most triggers first.
SELECT s.name AS SchemaName,
       t.name AS TableName,
       COUNT(tr.object_id) AS NumTriggers,
       '[' + s.name + '].[' + t.name + ']' AS FullName
  FROM sys.tables AS t WITH (NOLOCK)
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
 INNER JOIN sys.triggers AS tr WITH (NOLOCK) ON tr.parent_id = t.object_id
 WHERE t.is_ms_shipped = 0
 GROUP BY s.name, t.name
 ORDER BY NumTriggers DESC, s.name, t.name; -- DatabaseHealth
