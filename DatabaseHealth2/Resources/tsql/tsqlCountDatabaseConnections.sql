-- Number of sessions connected to the current database now, with the time of counting as
-- hh:mm:ss. sysprocesses holds one row per thread, so sessions are counted once.
SELECT CONVERT(VARCHAR(8), GETDATE(), 108) AS RecordTime,
       COUNT(DISTINCT p.spid) AS NumDbConnections
  FROM sys.sysprocesses AS p WITH (NOLOCK)
 WHERE p.dbid = DB_ID();  -- DatabaseHealth
