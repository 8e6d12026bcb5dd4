-- The backups of database @dbName recorded in msdb, newest first, of type @type ('D' full,
-- 'I' differential, 'L' log, 'All' every type): start, finish, seconds, size and compressed
-- size in bytes, compressed size as a percent of the size, type, file, type code, description.
SELECT bs.backup_start_date AS StartTime,
       bs.backup_finish_date AS EndTime,
       DATEDIFF(SECOND, bs.backup_start_date, bs.backup_finish_date) AS DurationSeconds,
       CAST(bs.backup_size AS BIGINT) AS BackupSize,
       CAST(ISNULL(bs.compressed_backup_size, bs.backup_size) AS BIGINT) AS CompressedSize,
       CAST(ISNULL(ISNULL(bs.compressed_backup_size, bs.backup_size) * 100.0 / NULLIF(bs.backup_size, 0), 100) AS DECIMAL(5, 1)) AS Ratio,
       CASE bs.[type] WHEN 'D' THEN 'Full'
                      WHEN 'I' THEN 'Differential'
                      WHEN 'L' THEN 'Log'
                      WHEN 'F' THEN 'File or Filegroup'
                      WHEN 'G' THEN 'Differential File'
                      WHEN 'P' THEN 'Partial'
                      WHEN 'Q' THEN 'Differential Partial'
                      ELSE bs.[type] END AS BackupType,
       ISNULL(bmf.physical_device_name, '') AS FileName,
       bs.[type] AS TypeCode,
       ISNULL(bs.[description], '') AS [Description]
  FROM msdb.dbo.backupset AS bs WITH (NOLOCK)
  LEFT JOIN msdb.dbo.backupmediafamily AS bmf WITH (NOLOCK) ON bmf.media_set_id = bs.media_set_id
 WHERE bs.database_name = @dbName
   AND (@type = 'All' OR bs.[type] = @type)
 ORDER BY bs.backup_start_date DESC; -- DatabaseHealth
