-- Indexes of the user tables of the current database that have been updated but never read
-- (no seek, scan or lookup) since the server started; heaps left out. Largest first. By
-- position: 0 table, 1 index, 2 seeks, 3 scans, 4 lookups, 5 updates, 6 type, 7 size in MB.
SELECT QUOTENAME(s.[name]) + '.' + QUOTENAME(t.[name]) AS TableName,
       i.[name] AS IndexName,
       us.user_seeks,
       us.user_scans,
       us.user_lookups,
       us.user_updates,
       i.type_desc,
       CAST(( SELECT SUM(ps.used_page_count)
                FROM sys.dm_db_partition_stats AS ps
               WHERE ps.[object_id] = i.[object_id]
                 AND ps.index_id = i.index_id ) * 8 / 1024.0 AS DECIMAL(18, 2)) AS IndexSizeMB
  FROM sys.dm_db_index_usage_stats AS us
       INNER JOIN sys.indexes AS i ON i.[object_id] = us.[object_id]
                                  AND i.index_id = us.index_id
       INNER JOIN sys.tables AS t ON t.[object_id] = i.[object_id]
       INNER JOIN sys.schemas AS s ON s.[schema_id] = t.[schema_id]
 WHERE us.database_id = DB_ID()
   AND i.type_desc <> 'HEAP'
   AND t.is_ms_shipped = 0
   AND us.user_seeks + us.user_scans + us.user_lookups = 0
 ORDER BY IndexSizeMB DESC;  -- DatabaseHealth
