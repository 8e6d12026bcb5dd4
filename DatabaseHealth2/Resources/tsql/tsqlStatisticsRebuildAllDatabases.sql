-- One row, one column: a script that updates the statistics of every online, writable user
-- database of the instance, one database after the other.
DECLARE @script NVARCHAR(MAX) = N'';
SELECT @script = @script + N'USE ' + QUOTENAME(d.name) + N';' + NCHAR(13) + NCHAR(10)
                         + N'EXEC sp_updatestats;' + NCHAR(13) + NCHAR(10)
  FROM sys.databases AS d
 WHERE d.database_id > 4
   AND d.state_desc = 'ONLINE'
   AND d.is_read_only = 0
 ORDER BY d.name;
SELECT @script AS Script; -- DatabaseHealth
