-- One row when the current database has AUTO_SHRINK on; no row when it is off.
SELECT d.name AS DatabaseName,
       d.is_auto_shrink_on AS AutoShrink
  FROM sys.databases AS d
 WHERE d.database_id = DB_ID()
   AND d.is_auto_shrink_on = 1;  -- DatabaseHealth
