-- Moves the raw waits into waitsNormalized, replacing each text by the id of its lookup row.
CREATE PROCEDURE [dbo].[dbHealthHistoryNormalizeData]
AS
BEGIN
	SET NOCOUNT ON;
	SELECT TOP (100000) * INTO #moving FROM [dbo].[waits] ORDER BY [wID];

	INSERT INTO [dbo].[waitsQueries] ([query])
	SELECT DISTINCT w.[query] FROM #moving w
	 WHERE w.[query] IS NOT NULL AND NOT EXISTS (SELECT 1 FROM [dbo].[waitsQueries] l WHERE l.[query] = w.[query]);
	INSERT INTO [dbo].[waitsLoginName] ([loginname])
	SELECT DISTINCT w.[loginname] FROM #moving w
	 WHERE w.[loginname] IS NOT NULL AND NOT EXISTS (SELECT 1 FROM [dbo].[waitsLoginName] l WHERE l.[loginname] = w.[loginname]);
	INSERT INTO [dbo].[waitsDBName] ([dbname])
	SELECT DISTINCT w.[dbname] FROM #moving w
	 WHERE w.[dbname] IS NOT NULL AND NOT EXISTS (SELECT 1 FROM [dbo].[waitsDBName] l WHERE l.[dbname] = w.[dbname]);
	INSERT INTO [dbo].[waitsHostName] ([hostname])
	SELECT DISTINCT w.[hostname] FROM #moving w
	 WHERE w.[hostname] IS NOT NULL AND NOT EXISTS (SELECT 1 FROM [dbo].[waitsHostName] l WHERE l.[hostname] = w.[hostname]);
	INSERT INTO [dbo].[waitsProgramName] ([programname])
	SELECT DISTINCT w.[programname] FROM #moving w
	 WHERE w.[programname] IS NOT NULL AND NOT EXISTS (SELECT 1 FROM [dbo].[waitsProgramName] l WHERE l.[programname] = w.[programname]);
	INSERT INTO [dbo].[waitsLastWaitType] ([last_wait_type])
	SELECT DISTINCT w.[last_wait_type] FROM #moving w
	 WHERE w.[last_wait_type] IS NOT NULL AND NOT EXISTS (SELECT 1 FROM [dbo].[waitsLastWaitType] l WHERE l.[last_wait_type] = w.[last_wait_type]);

	INSERT INTO [dbo].[waitsNormalized] ([logTime], [iMonitorID], [query], [loginname], [dbname], [hostname], [programname],
	       [the_spid], [wait_type], [last_wait_type], [waittime], [blocked], [start_time], [query_plan_hash])
	SELECT w.[logTime], w.[iMonitorID], q.wqID, ln.wlnID, d.dbnID, h.hnID, p.pnID,
	       w.[the_spid], w.[wait_type], lw.lwtID, w.[waittime], w.[blocked], w.[start_time], w.[query_plan_hash]
	  FROM #moving w
	  LEFT JOIN [dbo].[waitsQueries] q ON q.query = w.query
	  LEFT JOIN [dbo].[waitsLoginName] ln ON ln.loginname = w.loginname
	  LEFT JOIN [dbo].[waitsDBName] d ON d.dbname = w.dbname
	  LEFT JOIN [dbo].[waitsHostName] h ON h.hostname = w.hostname
	  LEFT JOIN [dbo].[waitsProgramName] p ON p.programname = w.programname
	  LEFT JOIN [dbo].[waitsLastWaitType] lw ON lw.last_wait_type = w.last_wait_type;

	DELETE w FROM [dbo].[waits] w INNER JOIN #moving m ON m.wID = w.wID;
	DROP TABLE #moving;
END
-- DatabaseHealth
