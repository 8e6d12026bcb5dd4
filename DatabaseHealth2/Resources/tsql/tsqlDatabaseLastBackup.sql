-- When the last backup of type @backupType ('D' full, 'I' differential, 'L' log) of database
-- @dbName finished; no row when there is none.
SELECT TOP 1 bs.backup_finish_date
  FROM msdb.dbo.backupset AS bs WITH (NOLOCK)
 WHERE bs.database_name = @dbName
   AND bs.[type] = @backupType
 ORDER BY bs.backup_finish_date DESC;  -- DatabaseHealth
