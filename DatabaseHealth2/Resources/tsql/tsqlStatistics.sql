-- The statistics of every index of the user tables of the current database, one row each:
-- database, [schema].[table], index, last updated, state, rows and rows modified since the last
-- update. State: 0 never updated, 2 no rows changed since, 1 older than 7 days or more than a
-- fifth of the rows changed since, 99 fine.
SELECT DB_NAME() AS DatabaseName,
       QUOTENAME(s.name) + '.' + QUOTENAME(t.name) AS TableName,
       i.name AS IndexName,
       STATS_DATE(i.object_id, i.index_id) AS LastUpdated,
       CASE WHEN STATS_DATE(i.object_id, i.index_id) IS NULL THEN 0
            WHEN ISNULL(si.rowmodctr, 0) = 0 THEN 2
            WHEN STATS_DATE(i.object_id, i.index_id) < DATEADD(DAY, -7, GETDATE())
              OR si.rowmodctr * 5 > ISNULL(p.[rows], 0) THEN 1
            ELSE 99 END AS StatisticState,
       ISNULL(p.[rows], 0) AS [Rows],
       ISNULL(si.rowmodctr, 0) AS RowModCount
  FROM sys.indexes AS i WITH (NOLOCK)
 INNER JOIN sys.tables AS t WITH (NOLOCK) ON t.object_id = i.object_id
 INNER JOIN sys.schemas AS s WITH (NOLOCK) ON s.schema_id = t.schema_id
  LEFT JOIN sys.sysindexes AS si WITH (NOLOCK) ON si.id = i.object_id AND si.indid = i.index_id
 OUTER APPLY (SELECT SUM(pt.[rows]) AS [rows]
                FROM sys.partitions AS pt WITH (NOLOCK)
               WHERE pt.object_id = i.object_id AND pt.index_id = i.index_id) AS p
 WHERE i.index_id > 0
   AND i.is_hypothetical = 0
   AND t.is_ms_shipped = 0
 ORDER BY StatisticState, TableName, IndexName; -- DatabaseHealth
