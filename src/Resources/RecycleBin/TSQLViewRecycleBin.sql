-- Views that the history shows dropped and that do not exist now, with the last event that held
-- their DDL. Runs in the database the objects belonged to.
SELECT ISNULL(e.SchemaName, '') AS SchemaName, e.ObjectName, MAX(e.TargetObjectName) AS TargetObjectName,
    MAX(CASE WHEN e.EventType NOT LIKE 'DROP%' THEN e.EventID END) AS DDLEventID
FROM zzCodeHistory.zzCodeHistory.DDLEvents e
WHERE e.ServerName = @ServerName AND e.DatabaseName = DB_NAME() AND e.ObjectType = 'VIEW'
GROUP BY e.SchemaName, e.ObjectName
HAVING MAX(e.EventID) = MAX(CASE WHEN e.EventType LIKE 'DROP%' THEN e.EventID END)
    AND OBJECT_ID(QUOTENAME(e.SchemaName) + '.' + QUOTENAME(e.ObjectName)) IS NULL
ORDER BY ISNULL(e.SchemaName, ''), e.ObjectName
