SELECT objtype, cacheobjtype, COUNT(*) AS plans, SUM(usecounts) AS uses, SUM(CAST(size_in_bytes AS bigint)) / 1024 AS size_kb
FROM sys.dm_exec_cached_plans
GROUP BY objtype, cacheobjtype
ORDER BY objtype
