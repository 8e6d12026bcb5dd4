-- One object of the current database (@idToFind) for the technical debt object viewer: its name
-- with schema, its type, when it was created and last changed, and its T-SQL (empty for a table).
SELECT QUOTENAME(SCHEMA_NAME(o.[schema_id])) + '.' + QUOTENAME(o.[name]) AS ObjName,
       o.type_desc AS LongType,
       o.create_date,
       o.modify_date,
       ISNULL(OBJECT_DEFINITION(o.[object_id]), '') AS [definition]
  FROM sys.objects AS o
 WHERE o.[object_id] = @idToFind;
-- DatabaseHealth
