-- Connections to every database of the instance, with the time of the reading (hh:mi).
SELECT CONVERT(CHAR(5), GETDATE(), 108) AS RecordTime,
       COUNT(1) AS NumDbConnections
  FROM master.dbo.sysprocesses sp WITH (NOLOCK)
 INNER JOIN master.dbo.sysdatabases sd ON sd.dbid = sp.dbid; -- DatabaseHealth
