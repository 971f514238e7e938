-- Objects of the zzCodeHistory database: the version, the DDL event history filled by the event
-- notification queue, and the DDL snapshots. Run in zzCodeHistory after it is created.
CREATE SCHEMA zzCodeHistory
GO
CREATE TABLE zzCodeHistory.Version (
    DatabaseVersion int NOT NULL,
    MinAppVersion varchar(30) NOT NULL,
    InstallDate datetime NOT NULL DEFAULT GETDATE()
)
GO
INSERT INTO zzCodeHistory.Version (DatabaseVersion, MinAppVersion) VALUES (1, '1.0.0.0')
GO
CREATE PROCEDURE zzCodeHistory.Version_Get
    @DatabaseVersion int OUTPUT,
    @MinAppVersion varchar(30) OUTPUT
AS
SET NOCOUNT ON
SELECT TOP (1) @DatabaseVersion = DatabaseVersion, @MinAppVersion = MinAppVersion
FROM zzCodeHistory.Version
ORDER BY DatabaseVersion DESC
GO
CREATE TABLE zzCodeHistory.DDLEvents (
    EventID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EventDate datetime NOT NULL,
    ServerName nvarchar(128) NULL,
    DatabaseName nvarchar(128) NULL,
    LoginName nvarchar(128) NULL,
    EventType nvarchar(128) NOT NULL,
    ObjectType nvarchar(128) NULL,
    SchemaName nvarchar(128) NULL,
    ObjectName nvarchar(256) NULL,
    TargetObjectName nvarchar(256) NULL,
    TargetObjectType nvarchar(128) NULL,
    TSQLCommand nvarchar(max) NULL,
    EventData xml NOT NULL
)
GO
CREATE INDEX IX_DDLEvents_Object ON zzCodeHistory.DDLEvents (DatabaseName, SchemaName, ObjectName)
GO
-- Activation procedure of the queue: stores each event notification message.
CREATE PROCEDURE zzCodeHistory.DDLEvents_Receive
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @MessageBody varbinary(max), @MessageType nvarchar(256), @EventData xml
    WHILE 1 = 1
    BEGIN
        SET @MessageBody = NULL
        WAITFOR (RECEIVE TOP (1) @MessageBody = message_body, @MessageType = message_type_name
                 FROM zzCodeHistory.DDLEventQueue), TIMEOUT 1000
        IF @@ROWCOUNT = 0 BREAK
        IF @MessageType = N'http://schemas.microsoft.com/SQL/Notifications/EventNotification'
        BEGIN
            SET @EventData = CAST(@MessageBody AS xml)
            INSERT INTO zzCodeHistory.DDLEvents (EventDate, ServerName, DatabaseName, LoginName, EventType, ObjectType,
                SchemaName, ObjectName, TargetObjectName, TargetObjectType, TSQLCommand, EventData)
            VALUES (ISNULL(@EventData.value('(/EVENT_INSTANCE/PostTime)[1]', 'datetime'), GETDATE()),
                @EventData.value('(/EVENT_INSTANCE/ServerName)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/DatabaseName)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/LoginName)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/EventType)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/ObjectType)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/SchemaName)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/ObjectName)[1]', 'nvarchar(256)'),
                @EventData.value('(/EVENT_INSTANCE/TargetObjectName)[1]', 'nvarchar(256)'),
                @EventData.value('(/EVENT_INSTANCE/TargetObjectType)[1]', 'nvarchar(128)'),
                @EventData.value('(/EVENT_INSTANCE/TSQLCommand/CommandText)[1]', 'nvarchar(max)'),
                @EventData)
        END
    END
END
GO
CREATE QUEUE zzCodeHistory.DDLEventQueue
    WITH STATUS = ON,
    ACTIVATION (STATUS = ON, PROCEDURE_NAME = zzCodeHistory.DDLEvents_Receive, MAX_QUEUE_READERS = 1, EXECUTE AS OWNER)
GO
CREATE SERVICE [http://www.syrivan.co.uk/zzCodeHistory/DDLEventService]
    ON QUEUE zzCodeHistory.DDLEventQueue ([http://schemas.microsoft.com/SQL/Notifications/PostEventNotification])
GO
CREATE PROCEDURE zzCodeHistory.EventData_Get
    @EventID int
AS
SET NOCOUNT ON
SELECT CAST(EventData AS nvarchar(max)) AS EventData FROM zzCodeHistory.DDLEvents WHERE EventID = @EventID
GO
CREATE PROCEDURE zzCodeHistory.TSQLCommand_Get
    @EventID int
AS
SET NOCOUNT ON
SELECT TSQLCommand FROM zzCodeHistory.DDLEvents WHERE EventID = @EventID
GO
-- The same object's earlier events, newest first.
CREATE PROCEDURE zzCodeHistory.PreviousEvents_Get
    @EventID int,
    @MaxEvents int = 10
AS
SET NOCOUNT ON
DECLARE @ServerName nvarchar(128), @DatabaseName nvarchar(128), @SchemaName nvarchar(128), @ObjectName nvarchar(256), @ObjectType nvarchar(128)
SELECT @ServerName = ServerName, @DatabaseName = DatabaseName, @SchemaName = SchemaName, @ObjectName = ObjectName, @ObjectType = ObjectType
FROM zzCodeHistory.DDLEvents WHERE EventID = @EventID
SELECT TOP (@MaxEvents) EventID, EventDate, EventType, LoginName
FROM zzCodeHistory.DDLEvents
WHERE ISNULL(ServerName, '') = ISNULL(@ServerName, '') AND ISNULL(DatabaseName, '') = ISNULL(@DatabaseName, '')
    AND ISNULL(SchemaName, '') = ISNULL(@SchemaName, '') AND ISNULL(ObjectName, '') = ISNULL(@ObjectName, '')
    AND ISNULL(ObjectType, '') = ISNULL(@ObjectType, '') AND EventID < @EventID
ORDER BY EventDate DESC, EventID DESC
GO
CREATE TABLE zzCodeHistory.Snapshot (
    SnapshotID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SnapshotName nvarchar(256) NOT NULL,
    Folder nvarchar(256) NOT NULL,
    Notes nvarchar(max) NULL,
    SourceDatabaseName nvarchar(128) NOT NULL,
    SnapshotDate datetime NOT NULL DEFAULT GETDATE(),
    CreatedBy nvarchar(128) NOT NULL DEFAULT SUSER_SNAME()
)
GO
CREATE TABLE zzCodeHistory.SnapshotObjects (
    DDLID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SnapshotID int NOT NULL,
    ObjectType nvarchar(128) NOT NULL,
    ObjectType2 int NOT NULL,
    ServerName nvarchar(128) NULL,
    DatabaseName nvarchar(128) NULL,
    SchemaName nvarchar(128) NOT NULL,
    ObjectName nvarchar(256) NOT NULL,
    TargetObjectType nvarchar(128) NULL,
    TargetServerName nvarchar(128) NULL,
    TargetDatabaseName nvarchar(128) NULL,
    TargetSchemaName nvarchar(128) NULL,
    TargetObjectName nvarchar(256) NULL,
    DDLHash varbinary(32) NOT NULL,
    DDL varbinary(max) NOT NULL
)
GO
CREATE INDEX IX_SnapshotObjects_Snapshot ON zzCodeHistory.SnapshotObjects (SnapshotID)
GO
CREATE PROCEDURE zzCodeHistory.Snapshot_Insert
    @SnapshotName nvarchar(256),
    @Folder nvarchar(256),
    @Notes nvarchar(max),
    @SourceDatabaseName nvarchar(128),
    @SnapshotID int OUTPUT
AS
SET NOCOUNT ON
INSERT INTO zzCodeHistory.Snapshot (SnapshotName, Folder, Notes, SourceDatabaseName) VALUES (@SnapshotName, @Folder, @Notes, @SourceDatabaseName)
SET @SnapshotID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE zzCodeHistory.SnapshotObjects_Insert
    @SnapshotID int,
    @ObjectType nvarchar(128),
    @ObjectType2 int,
    @ServerName nvarchar(128),
    @DatabaseName nvarchar(128),
    @SchemaName nvarchar(128),
    @ObjectName nvarchar(256),
    @TargetObjectType nvarchar(128) = NULL,
    @TargetServerName nvarchar(128) = NULL,
    @TargetDatabaseName nvarchar(128) = NULL,
    @TargetSchemaName nvarchar(128) = NULL,
    @TargetObjectName nvarchar(256) = NULL,
    @DDLHash varbinary(32),
    @DDL varbinary(max)
AS
SET NOCOUNT ON
INSERT INTO zzCodeHistory.SnapshotObjects (SnapshotID, ObjectType, ObjectType2, ServerName, DatabaseName, SchemaName, ObjectName,
    TargetObjectType, TargetServerName, TargetDatabaseName, TargetSchemaName, TargetObjectName, DDLHash, DDL)
VALUES (@SnapshotID, @ObjectType, @ObjectType2, @ServerName, @DatabaseName, ISNULL(@SchemaName, ''), @ObjectName,
    @TargetObjectType, @TargetServerName, @TargetDatabaseName, @TargetSchemaName, @TargetObjectName, @DDLHash, @DDL)
GO
CREATE PROCEDURE zzCodeHistory.Snapshot_Upd
    @SnapshotID int,
    @SnapshotName nvarchar(256),
    @Folder nvarchar(256),
    @Notes nvarchar(max)
AS
SET NOCOUNT ON
UPDATE zzCodeHistory.Snapshot SET SnapshotName = @SnapshotName, Folder = @Folder, Notes = @Notes WHERE SnapshotID = @SnapshotID
GO
CREATE PROCEDURE zzCodeHistory.Snapshots_Get
AS
SET NOCOUNT ON
SELECT SnapshotID, SnapshotName, Folder, Notes, SourceDatabaseName, SnapshotDate, CreatedBy
FROM zzCodeHistory.Snapshot
ORDER BY Folder, SnapshotDate DESC
GO
CREATE PROCEDURE zzCodeHistory.SnapshotInfo_Get
    @SnapshotID int
AS
SET NOCOUNT ON
SELECT s.SnapshotID, s.SnapshotName, s.Folder, ISNULL(s.Notes, '') AS Notes, s.SourceDatabaseName AS DatabaseName,
    (SELECT MAX(o.ServerName) FROM zzCodeHistory.SnapshotObjects o WHERE o.SnapshotID = s.SnapshotID) AS ServerName,
    s.SnapshotDate, s.CreatedBy
FROM zzCodeHistory.Snapshot s
WHERE s.SnapshotID = @SnapshotID
GO
CREATE PROCEDURE zzCodeHistory.SnapshotStats_Get
    @SnapshotID int
AS
SET NOCOUNT ON
SELECT ObjectType, COUNT(*) AS ObjectCount
FROM zzCodeHistory.SnapshotObjects
WHERE SnapshotID = @SnapshotID
GROUP BY ObjectType
ORDER BY ObjectType
GO
CREATE PROCEDURE zzCodeHistory.SnapshotObjects_Get
    @SnapshotID int
AS
SET NOCOUNT ON
SELECT DDLID, ObjectType, ObjectType2, SchemaName, ObjectName, TargetObjectName
FROM zzCodeHistory.SnapshotObjects
WHERE SnapshotID = @SnapshotID
ORDER BY ObjectType, SchemaName, ObjectName
GO
CREATE PROCEDURE zzCodeHistory.SnapshotDDL_Get
    @DDLID int
AS
SET NOCOUNT ON
SELECT DDL FROM zzCodeHistory.SnapshotObjects WHERE DDLID = @DDLID
GO
-- The snapshots that hold an object, newest first; DDLRef is the entry that holds its DDL.
CREATE PROCEDURE zzCodeHistory.SnapshotHistory_Get
    @DatabaseName nvarchar(128),
    @SchemaName nvarchar(128),
    @ObjectName nvarchar(256),
    @ObjectType nvarchar(128)
AS
SET NOCOUNT ON
SELECT s.SnapshotID, s.SnapshotName, s.SnapshotDate, s.CreatedBy AS SnapshotCreatedBy, o.DDLID AS DDLRef, s.Notes
FROM zzCodeHistory.SnapshotObjects o
INNER JOIN zzCodeHistory.Snapshot s ON s.SnapshotID = o.SnapshotID
WHERE s.SourceDatabaseName = @DatabaseName AND o.SchemaName = @SchemaName AND o.ObjectName = @ObjectName
    AND (o.ObjectType = @ObjectType OR (@ObjectType = 'SQL USER' AND o.ObjectType LIKE '%USER'))
ORDER BY s.SnapshotDate DESC, s.SnapshotID DESC
GO
CREATE PROCEDURE zzCodeHistory.SnapshotExportCount_Get
    @SnapshotID int
AS
SET NOCOUNT ON
SELECT COUNT(*) FROM zzCodeHistory.SnapshotObjects WHERE SnapshotID = @SnapshotID
GO
CREATE PROCEDURE zzCodeHistory.SnapshotExport_Get
    @SnapshotID int
AS
SET NOCOUNT ON
SELECT ObjectType, SchemaName, ObjectName, DDL
FROM zzCodeHistory.SnapshotObjects
WHERE SnapshotID = @SnapshotID
ORDER BY ObjectType, SchemaName, ObjectName
