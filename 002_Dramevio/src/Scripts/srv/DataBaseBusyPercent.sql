SELECT d.name AS name,
       ISNULL(SUM(p.cpu + p.physical_io) * 100 / NULLIF((SELECT SUM(cpu + physical_io) FROM sys.sysprocesses), 0), 0) AS busy
FROM sys.databases d
LEFT JOIN sys.sysprocesses p ON p.dbid = d.database_id
GROUP BY d.name
ORDER BY d.name
