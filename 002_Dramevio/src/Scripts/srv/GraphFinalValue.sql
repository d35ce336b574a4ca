SELECT SUM(CASE WHEN status <> 'sleeping' THEN 1 ELSE 0 END) * 100 / COUNT(*) AS activity
FROM sys.sysprocesses
WHERE spid > 50
