-- Every identity column of the current database with the percent of its type's range used by
-- the last value handed out: percent, schema, table, column, last value and a label.
SELECT CAST(CAST(ISNULL(ic.last_value, 0) AS DECIMAL(38, 0)) * 100 / m.maxValue AS DECIMAL(6, 2)) AS PercentUsed,
       s.name AS SchemaName,
       t.name AS TableName,
       ic.name AS ColumnName,
       CAST(ISNULL(ic.last_value, 0) AS DECIMAL(38, 0)) AS LastValue,
       '[' + s.name + '].[' + t.name + '].[' + ic.name + ']' AS FullName
  FROM sys.identity_columns AS ic WITH (NOLOCK)
 INNER JOIN sys.tables AS t WITH (NOLOCK) ON t.object_id = ic.object_id
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
 CROSS APPLY (SELECT CASE TYPE_NAME(ic.system_type_id)
                          WHEN 'tinyint' THEN CAST(255 AS DECIMAL(38, 0))
                          WHEN 'smallint' THEN CAST(32767 AS DECIMAL(38, 0))
                          WHEN 'int' THEN CAST(2147483647 AS DECIMAL(38, 0))
                          WHEN 'bigint' THEN CAST(9223372036854775807 AS DECIMAL(38, 0))
                          ELSE CAST(REPLICATE('9', ic.[precision]) AS DECIMAL(38, 0)) END AS maxValue) AS m
 WHERE t.is_ms_shipped = 0
 ORDER BY PercentUsed DESC; -- DatabaseHealth
