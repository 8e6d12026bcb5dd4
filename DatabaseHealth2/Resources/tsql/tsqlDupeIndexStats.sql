-- The indexes of table @SchemaName.@TableName whose key columns are @KeyCols and included columns
-- @IncludeCols (names joined by ", ", as the duplicate indexes report lists them), with their
-- size and use since the server started. Primary keys, then unique, then clustered indexes come
-- first, then the most used, so the advisor keeps the first and drops the rest. By position:
-- 0 table, 1 index, 2 size KB, 3 seeks, 4 scans, 5 lookups, 6 type, 7 unique, 8 primary key,
-- 9 the bracketed table name for DROP INDEX.
WITH indexColumns
     AS ( SELECT i.[object_id],
                 i.index_id,
                 i.[name],
                 i.type_desc,
                 i.is_unique,
                 i.is_primary_key,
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
                                   FOR XML PATH('') ), 1, 2, ''), '') AS IncludeCols
            FROM sys.indexes AS i
                 INNER JOIN sys.tables AS t ON t.[object_id] = i.[object_id]
           WHERE t.[name] = @TableName
             AND SCHEMA_NAME(t.[schema_id]) = @SchemaName
             AND i.[name] IS NOT NULL )
SELECT @TableName AS TableName,
       QUOTENAME(ix.[name]) AS IndexName,
       ( SELECT 8 * SUM(ps.used_page_count)
           FROM sys.dm_db_partition_stats AS ps
          WHERE ps.[object_id] = ix.[object_id]
            AND ps.index_id = ix.index_id ) AS IndexSizeKB,
       ISNULL(us.user_seeks, 0) AS user_seeks,
       ISNULL(us.user_scans, 0) AS user_scans,
       ISNULL(us.user_lookups, 0) AS user_lookups,
       ix.type_desc,
       ix.is_unique,
       ix.is_primary_key,
       QUOTENAME(@SchemaName) + '.' + QUOTENAME(@TableName) AS QualifiedTableName
  FROM indexColumns AS ix
       LEFT OUTER JOIN sys.dm_db_index_usage_stats AS us ON us.database_id = DB_ID()
                                                        AND us.[object_id] = ix.[object_id]
                                                        AND us.index_id = ix.index_id
 WHERE ix.KeyCols = @KeyCols
   AND ix.IncludeCols = @IncludeCols
 ORDER BY ix.is_primary_key DESC,
          ix.is_unique DESC,
          CASE ix.type_desc WHEN 'CLUSTERED' THEN 0 ELSE 1 END,
          ISNULL(us.user_seeks, 0) + ISNULL(us.user_scans, 0) + ISNULL(us.user_lookups, 0) DESC;  -- DatabaseHealth
