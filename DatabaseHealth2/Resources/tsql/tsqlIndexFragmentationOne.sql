-- Fragmentation of one index (@tableId, @indexId) of database @dbName, most fragmented partition
-- first. By position: 0 partition number, 1 average fragmentation in percent, 2 page count.
SELECT ips.partition_number AS PartitionNumber,
       ips.avg_fragmentation_in_percent AS FragmentationPercent,
       ips.page_count AS PageCount
  FROM sys.dm_db_index_physical_stats(DB_ID(@dbName), @tableId, @indexId, NULL, 'LIMITED') AS ips
 WHERE ips.alloc_unit_type_desc = 'IN_ROW_DATA'
 ORDER BY ips.avg_fragmentation_in_percent DESC;  -- DatabaseHealth
