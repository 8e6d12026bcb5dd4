-- Backups of database @dbName that finished in the last 24 hours, one row per backup type that
-- has any: the type ('Full Database', 'Log' or 'Incremental' for a differential), how many and
-- when the last one finished.
SELECT CASE bs.[type] WHEN 'D' THEN 'Full Database'
                      WHEN 'L' THEN 'Log'
                      WHEN 'I' THEN 'Incremental'
                      ELSE bs.[type] END AS BackupType,
       COUNT(*) AS NumBackups,
       MAX(bs.backup_finish_date) AS LastBackup
  FROM msdb.dbo.backupset AS bs WITH (NOLOCK)
 WHERE bs.database_name = @dbName
   AND bs.backup_finish_date > DATEADD(HOUR, -24, GETDATE())
 GROUP BY bs.[type];  -- DatabaseHealth
