-- One row, one column: a script with an UPDATE STATISTICS line for every user table of the
-- current database that has rows.
DECLARE @script NVARCHAR(MAX) = N'';
SELECT @script = @script + N'UPDATE STATISTICS ' + QUOTENAME(s.name) + N'.' + QUOTENAME(t.name) + N';' + NCHAR(13) + NCHAR(10)
  FROM sys.tables AS t WITH (NOLOCK)
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
 WHERE t.is_ms_shipped = 0
   AND EXISTS (SELECT 1 FROM sys.partitions AS p WITH (NOLOCK)
                WHERE p.object_id = t.object_id AND p.index_id IN (0, 1) AND p.[rows] > 0)
 ORDER BY s.name, t.name;
SELECT @script AS Script; -- DatabaseHealth
