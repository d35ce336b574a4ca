DECLARE @h binary(20);
SELECT @h = sql_handle FROM master.dbo.sysprocesses WHERE spid = ?;
SELECT text FROM ::fn_get_sql(@h);
