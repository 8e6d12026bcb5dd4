-- The page verify option of the current database when it is not CHECKSUM (TORN_PAGE_DETECTION
-- or NONE); no row when it is CHECKSUM.
SELECT d.name AS DatabaseName,
       d.page_verify_option_desc AS Verify
  FROM sys.databases AS d
 WHERE d.database_id = DB_ID()
   AND d.page_verify_option_desc <> 'CHECKSUM';  -- DatabaseHealth
