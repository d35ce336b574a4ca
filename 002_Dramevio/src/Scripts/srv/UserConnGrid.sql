SELECT p.spid AS SPID,
       p.blocked AS Blocker,
       RTRIM(p.cmd) AS Command,
       RTRIM(p.loginame) AS Login,
       DB_NAME(p.dbid) AS DB,
       RTRIM(p.program_name) AS Program,
       RTRIM(p.hostname) AS Host,
       p.physical_io AS IO,
       p.cpu AS CPU,
       p.memusage AS Pages,
       ROUND(p.memusage * 8 / 1024.0, 2) AS Memory,
       (SELECT COUNT(*) FROM sys.dm_tran_locks l WHERE l.request_session_id = p.spid) AS Locks,
       DATEDIFF(minute, p.login_time, GETDATE()) AS Minutes,
       CAST(p.hostprocess AS int) AS WorkStationProcessID
FROM sys.sysprocesses p
WHERE p.spid > 50
ORDER BY p.spid
