-- Every index of the user tables of the current database (heaps left out), largest used size
-- first. By position: 0 schema, 1 table, 2 index, 3 type (CLUSTERED / NONCLUSTERED ...),
-- 4 reserved bytes, 5 used bytes, 6 table object_id, 7 index_id, 8 primary key, 9 unique.
SELECT s.[name] AS SchemaName,
       t.[name] AS TableName,
       i.[name] AS IndexName,
       i.type_desc AS IndexType,
       SUM(ps.reserved_page_count) * 8192 AS ReservedBytes,
       SUM(ps.used_page_count) * 8192 AS UsedBytes,
       i.[object_id] AS TableId,
       i.index_id AS IndexId,
       i.is_primary_key AS IsPrimaryKey,
       i.is_unique AS IsUnique
  FROM sys.indexes AS i
       INNER JOIN sys.tables AS t ON t.[object_id] = i.[object_id]
       INNER JOIN sys.schemas AS s ON s.[schema_id] = t.[schema_id]
       INNER JOIN sys.dm_db_partition_stats AS ps ON ps.[object_id] = i.[object_id]
                                                AND ps.index_id = i.index_id
 WHERE i.index_id > 0
   AND t.is_ms_shipped = 0
 GROUP BY s.[name], t.[name], i.[name], i.type_desc, i.[object_id], i.index_id, i.is_primary_key, i.is_unique
 ORDER BY UsedBytes DESC;  -- DatabaseHealth
