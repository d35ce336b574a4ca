SELECT CAST(SERVERPROPERTY('ProductVersion') AS nvarchar(128)) AS version
