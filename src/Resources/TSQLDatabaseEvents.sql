-- The event types and groups the zzCodeHistory notification of the current database is for.
SELECT DISTINCT ISNULL(e.event_group_type_desc, e.type_desc) AS event_type
FROM sys.events e
INNER JOIN sys.event_notifications n ON n.object_id = e.object_id
WHERE n.name = 'zzCodeHistory_DDLEvent_Notification'
