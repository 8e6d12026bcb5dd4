CREATE NONCLUSTERED INDEX [CacheHitRatioiMonitorIdDbnameLogTime] ON [dbo].[CacheHitRatio]
( [iMonitorID] ASC, [dbname] ASC, [logTime] ASC ) INCLUDE ([HitRatio]);
-- DatabaseHealth
