-- The objects of the current database that the technical debt rules look at (tables, views,
-- procedures, functions and triggers written by users), for the object picker. The picker opens a
-- node whenever the schema or type changes, so rows come sorted by schema, then type.
SELECT SCHEMA_NAME(o.[schema_id]) AS theSchema,
       o.type_desc AS LongType,
       o.[name] AS ObjName,
       o.[object_id]
  FROM sys.objects AS o
 WHERE o.is_ms_shipped = 0
   AND o.[type] IN ('U', 'V', 'P', 'FN', 'IF', 'TF', 'TR')
 ORDER BY theSchema, LongType, ObjName;
-- DatabaseHealth
