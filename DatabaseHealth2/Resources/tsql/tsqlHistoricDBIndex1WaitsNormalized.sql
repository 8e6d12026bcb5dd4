CREATE NONCLUSTERED INDEX [waitsNormalizediMonitorIdLogTime] ON [dbo].[waitsNormalized]
( [iMonitorID] ASC, [logTime] ASC ) INCLUDE ([waittime], [dbname]);
-- DatabaseHealth
