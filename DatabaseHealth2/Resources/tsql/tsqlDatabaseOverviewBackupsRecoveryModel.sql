-- Recovery model (FULL, BULK_LOGGED or SIMPLE) of database @dbName.
SELECT d.recovery_model_desc AS RecoveryModel
  FROM sys.databases AS d
 WHERE d.name = @dbName;  -- DatabaseHealth
