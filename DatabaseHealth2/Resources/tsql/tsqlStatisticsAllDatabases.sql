-- The rows of tsqlStatistics for every online database of the instance that can be opened.
SET NOCOUNT ON;
CREATE TABLE #statistics
(
    DatabaseName NVARCHAR(128),
    TableName NVARCHAR(517),
    IndexName NVARCHAR(128),
    LastUpdated DATETIME,
    StatisticState INT,
    [Rows] BIGINT,
    RowModCount BIGINT
);

DECLARE @tsql NVARCHAR(MAX) = N'';
SELECT @tsql = @tsql + N'USE ' + QUOTENAME(d.name) + N';
INSERT INTO #statistics
SELECT DB_NAME(),
       QUOTENAME(s.name) + ''.'' + QUOTENAME(t.name),
       i.name,
       STATS_DATE(i.object_id, i.index_id),
       CASE WHEN STATS_DATE(i.object_id, i.index_id) IS NULL THEN 0
            WHEN ISNULL(si.rowmodctr, 0) = 0 THEN 2
            WHEN STATS_DATE(i.object_id, i.index_id) < DATEADD(DAY, -7, GETDATE())
              OR si.rowmodctr * 5 > ISNULL(p.[rows], 0) THEN 1
            ELSE 99 END,
       ISNULL(p.[rows], 0),
       ISNULL(si.rowmodctr, 0)
  FROM sys.indexes AS i WITH (NOLOCK)
 INNER JOIN sys.tables AS t WITH (NOLOCK) ON t.object_id = i.object_id
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
  LEFT JOIN sys.sysindexes AS si WITH (NOLOCK) ON si.id = i.object_id AND si.indid = i.index_id
 OUTER APPLY (SELECT SUM(pt.[rows]) AS [rows]
                FROM sys.partitions AS pt WITH (NOLOCK)
               WHERE pt.object_id = i.object_id AND pt.index_id = i.index_id) AS p
 WHERE i.index_id > 0
   AND i.is_hypothetical = 0
   AND t.is_ms_shipped = 0;
'
  FROM sys.databases AS d
 WHERE d.state_desc = 'ONLINE'
   AND HAS_DBACCESS(d.name) = 1
 ORDER BY d.name;

EXEC sp_executesql @tsql;

SELECT DatabaseName, TableName, IndexName, LastUpdated, StatisticState, [Rows], RowModCount
  FROM #statistics
 ORDER BY StatisticState, DatabaseName, TableName, IndexName;

DROP TABLE #statistics; -- DatabaseHealth
