-- Databases that the history shows dropped and that do not exist now, with the last event before
-- the drop.
SELECT e.DatabaseName AS ObjectName, MAX(CASE WHEN e.EventType <> 'DROP_DATABASE' THEN e.EventID END) AS DDLEventID
FROM zzCodeHistory.zzCodeHistory.DDLEvents e
WHERE e.ServerName = @ServerName AND e.DatabaseName IS NOT NULL
GROUP BY e.DatabaseName
HAVING MAX(CASE WHEN e.EventType = 'DROP_DATABASE' THEN e.EventID END) = MAX(e.EventID) AND DB_ID(e.DatabaseName) IS NULL
ORDER BY e.DatabaseName
