-- The columns of table @schema.@tableName in order: ordinal, name and type with its length.
SELECT c.ORDINAL_POSITION AS Ordinal,
       c.COLUMN_NAME AS ColumnName,
       c.DATA_TYPE + CASE WHEN c.CHARACTER_MAXIMUM_LENGTH = -1 THEN '(max)'
                          WHEN c.CHARACTER_MAXIMUM_LENGTH IS NOT NULL THEN '(' + CAST(c.CHARACTER_MAXIMUM_LENGTH AS VARCHAR(10)) + ')'
                          ELSE '' END AS DataType
  FROM INFORMATION_SCHEMA.COLUMNS AS c
 WHERE c.TABLE_NAME = @tableName
   AND c.TABLE_SCHEMA = @schema
 ORDER BY c.ORDINAL_POSITION; -- DatabaseHealth
