SELECT @@CPU_BUSY * 100.0 / (@@CPU_BUSY + @@IO_BUSY + @@IDLE) AS cpu,
       (SELECT cntr_value FROM sys.dm_os_performance_counters WHERE counter_name = 'Total Server Memory (KB)') * 100.0
       / (SELECT cntr_value FROM sys.dm_os_performance_counters WHERE counter_name = 'Target Server Memory (KB)') AS memory,
       @@IO_BUSY * 100.0 / (@@CPU_BUSY + @@IO_BUSY + @@IDLE) AS io
