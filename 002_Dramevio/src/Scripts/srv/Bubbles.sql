SELECT SUM(CASE WHEN status = 'sleeping' THEN 1 ELSE 0 END) AS waiting,
       SUM(CASE WHEN status IN ('running', 'runnable') THEN 1 ELSE 0 END) AS executing,
       SUM(CASE WHEN blocked <> 0 THEN 1 ELSE 0 END) AS blocked,
       SUM(CASE WHEN blocked = 0 AND waittime > 0 THEN 1 ELSE 0 END) AS waittime
FROM sys.sysprocesses
WHERE spid > 50
