-- What one session (@SpidToFind) is doing, for the Connection Advisor: its last statement (the
-- running request's, or the connection's most recent), since when it is connected, its last wait
-- (the name only: the advisor's help link ends with it), its status, host and login, the session
-- blocking it as text ('0' when none: the advisor joins it to its label), and its reads and writes
-- (the session's, then the connection's).
SELECT ISNULL(st.[text], '') AS SQLStatement,
       s.login_time AS start_time,
       RTRIM(ISNULL(p.lastwaittype, '')) AS last_wait_type,
       s.[status],
       ISNULL(s.[host_name], '') AS [host_name],
       s.login_name,
       CAST(ISNULL(NULLIF(r.blocking_session_id, 0), ISNULL(p.blocked, 0)) AS VARCHAR(10)) AS BlockedBy,
       s.reads AS IOReads,
       s.writes AS IOWrites,
       ISNULL(c.num_reads, 0) AS ConnectionReads,
       ISNULL(c.num_writes, 0) AS ConnectionWrites
  FROM sys.dm_exec_sessions AS s
  LEFT JOIN sys.dm_exec_connections AS c ON c.session_id = s.session_id AND c.parent_connection_id IS NULL
  LEFT JOIN sys.dm_exec_requests AS r ON r.session_id = s.session_id
  LEFT JOIN sys.sysprocesses AS p ON p.spid = s.session_id AND p.ecid = 0
 OUTER APPLY sys.dm_exec_sql_text(ISNULL(r.[sql_handle], c.most_recent_sql_handle)) AS st
 WHERE s.session_id = @SpidToFind;
-- DatabaseHealth
