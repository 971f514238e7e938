-- The event types and groups the server-level zzCodeHistory notification is for.
SELECT DISTINCT ISNULL(e.event_group_type_desc, e.type_desc) AS event_type
FROM sys.server_events e
INNER JOIN sys.server_event_notifications n ON n.object_id = e.object_id
WHERE n.name = 'zzCodeHistory_DDLEvent_Notification'
