DECLARE @h varbinary(64);
SELECT @h = sql_handle FROM sys.sysprocesses WHERE spid = ?;
SELECT text FROM sys.dm_exec_sql_text(@h);
