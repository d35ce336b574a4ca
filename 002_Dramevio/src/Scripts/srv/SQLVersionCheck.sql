SELECT CASE WHEN v LIKE '7.%' THEN 70
            WHEN v LIKE '8.%' THEN 80
            WHEN v LIKE '9.%' THEN 90
            WHEN v LIKE '10.%' THEN 10
       END AS version
FROM (SELECT CAST(SERVERPROPERTY('ProductVersion') AS nvarchar(128)) AS v) AS s
