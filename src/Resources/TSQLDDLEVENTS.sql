-- DDL event types and groups with their parent group, each parent listed before its children.
SELECT t.type_name AS name, p1.type_name AS parent_type_name
FROM sys.trigger_event_types t
LEFT JOIN sys.trigger_event_types p1 ON p1.type = t.parent_type
LEFT JOIN sys.trigger_event_types p2 ON p2.type = p1.parent_type
LEFT JOIN sys.trigger_event_types p3 ON p3.type = p2.parent_type
LEFT JOIN sys.trigger_event_types p4 ON p4.type = p3.parent_type
LEFT JOIN sys.trigger_event_types p5 ON p5.type = p4.parent_type
WHERE COALESCE(p5.type_name, p4.type_name, p3.type_name, p2.type_name, p1.type_name, t.type_name) = 'DDL_EVENTS'
ORDER BY CASE WHEN p1.type IS NULL THEN 0 WHEN p2.type IS NULL THEN 1 WHEN p3.type IS NULL THEN 2 WHEN p4.type IS NULL THEN 3 WHEN p5.type IS NULL THEN 4 ELSE 5 END, t.type_name
