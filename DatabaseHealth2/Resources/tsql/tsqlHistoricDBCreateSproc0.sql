-- Splits "key=value;key=value" into rows keyName, keyValue.
CREATE FUNCTION [dbo].[SplitConnectString] (@connectString VARCHAR(1024))
RETURNS TABLE
AS
RETURN
(
	WITH parts AS
	(
		SELECT CAST(NULL AS VARCHAR(1024)) AS part, CAST(@connectString + ';' AS VARCHAR(1024)) AS rest
		UNION ALL
		SELECT CAST(LEFT(rest, CHARINDEX(';', rest) - 1) AS VARCHAR(1024)),
		       CAST(SUBSTRING(rest, CHARINDEX(';', rest) + 1, 1024) AS VARCHAR(1024))
		  FROM parts
		 WHERE CHARINDEX(';', rest) > 0
	)
	SELECT LTRIM(RTRIM(LEFT(part, CHARINDEX('=', part) - 1))) AS keyName,
	       LTRIM(RTRIM(SUBSTRING(part, CHARINDEX('=', part) + 1, 1024))) AS keyValue
	  FROM parts
	 WHERE CHARINDEX('=', ISNULL(part, '')) > 0
)
-- DatabaseHealth
