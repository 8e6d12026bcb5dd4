-- Blocking chains whose head (a session blocking others but not blocked itself) is in the
-- current database: spid, blocked (the blocking spid, 0 for a head), treePath (the spids from
-- the head down), theQuery, level (0 for a head) and NumBlocked (sessions under the head).
;WITH processes AS
(
    SELECT p.spid,
           p.blocked,
           p.dbid,
           ISNULL(st.text, '') AS theQuery
      FROM sys.sysprocesses AS p
     OUTER APPLY sys.dm_exec_sql_text(p.sql_handle) AS st
),
hierarchy AS
(
    SELECT p.spid,
           p.blocked,
           p.theQuery,
           0 AS [level],
           CAST(p.spid AS VARCHAR(1000)) AS treePath,
           p.spid AS headSpid
      FROM processes AS p
     WHERE p.blocked = 0
       AND p.dbid = DB_ID()
       AND EXISTS (SELECT 1 FROM processes AS b WHERE b.blocked = p.spid AND b.spid <> p.spid)
    UNION ALL
    SELECT p.spid,
           p.blocked,
           p.theQuery,
           h.[level] + 1,
           CAST(h.treePath + ' > ' + CAST(p.spid AS VARCHAR(10)) AS VARCHAR(1000)),
           h.headSpid
      FROM processes AS p
     INNER JOIN hierarchy AS h ON p.blocked = h.spid
     WHERE p.spid <> p.blocked
)
SELECT h.spid,
       h.blocked,
       h.treePath,
       h.theQuery,
       h.[level],
       (SELECT COUNT(*) - 1 FROM hierarchy AS c WHERE c.headSpid = h.headSpid) AS NumBlocked
  FROM hierarchy AS h
 ORDER BY h.treePath; -- DatabaseHealth
