-- Indexes of the table @TableName that the history shows dropped and that do not exist now, with the last event that held
-- their DDL. Runs in the database the objects belonged to.
SELECT ISNULL(e.SchemaName, '') AS SchemaName, e.ObjectName, MAX(e.TargetObjectName) AS TargetObjectName,
    MAX(CASE WHEN e.EventType NOT LIKE 'DROP%' THEN e.EventID END) AS DDLEventID
FROM zzCodeHistory.zzCodeHistory.DDLEvents e
WHERE e.ServerName = @ServerName AND e.DatabaseName = DB_NAME() AND e.ObjectType = 'INDEX' AND e.TargetObjectName = @TableName
GROUP BY e.SchemaName, e.ObjectName
HAVING MAX(e.EventID) = MAX(CASE WHEN e.EventType LIKE 'DROP%' THEN e.EventID END)
    AND NOT EXISTS (SELECT 1 FROM sys.indexes x WHERE x.name = e.ObjectName AND x.object_id = OBJECT_ID(QUOTENAME(e.SchemaName) + '.' + QUOTENAME(@TableName)))
ORDER BY ISNULL(e.SchemaName, ''), e.ObjectName
