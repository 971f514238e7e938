' Stand-in for SQL Server: SQL Server's DDL event types and event groups (sys.trigger_event_types),
' the EVENTDATA XML of a DDL statement, and its delivery to DDL triggers and to event notifications,
' whose service's queue runs its activation procedure at once.

Public Class EventType
    Public Id As Integer
    Public Name As String
    Public Parent As EventType
    Public Children As New List(Of EventType)
End Class

Public Module DdlEvents
    ''' <summary>
    ''' Only the event types listed here exist in this stub. SQL Server defines many more, and
    ''' FireEvent ignores any name not found in this tree.
    ''' </summary>
    Private Const Tree As String =
"DDL_EVENTS
 DDL_SERVER_LEVEL_EVENTS: CREATE_DATABASE ALTER_DATABASE DROP_DATABASE
  DDL_ENDPOINT_EVENTS: CREATE_ENDPOINT ALTER_ENDPOINT DROP_ENDPOINT
  DDL_SERVER_SECURITY_EVENTS: ADD_SERVER_ROLE_MEMBER DROP_SERVER_ROLE_MEMBER
   DDL_LOGIN_EVENTS: CREATE_LOGIN ALTER_LOGIN DROP_LOGIN
   DDL_GDR_SERVER_EVENTS: GRANT_SERVER DENY_SERVER REVOKE_SERVER
   DDL_AUTHORIZATION_SERVER_EVENTS: ALTER_AUTHORIZATION_SERVER
 DDL_DATABASE_LEVEL_EVENTS
  DDL_TABLE_VIEW_EVENTS
   DDL_TABLE_EVENTS: CREATE_TABLE ALTER_TABLE DROP_TABLE
   DDL_VIEW_EVENTS: CREATE_VIEW ALTER_VIEW DROP_VIEW
   DDL_INDEX_EVENTS: CREATE_INDEX ALTER_INDEX DROP_INDEX CREATE_XML_INDEX
   DDL_STATISTICS_EVENTS: CREATE_STATISTICS UPDATE_STATISTICS DROP_STATISTICS
  DDL_SYNONYM_EVENTS: CREATE_SYNONYM DROP_SYNONYM
  DDL_FUNCTION_EVENTS: CREATE_FUNCTION ALTER_FUNCTION DROP_FUNCTION
  DDL_PROCEDURE_EVENTS: CREATE_PROCEDURE ALTER_PROCEDURE DROP_PROCEDURE
  DDL_TRIGGER_EVENTS: CREATE_TRIGGER ALTER_TRIGGER DROP_TRIGGER
  DDL_EVENT_NOTIFICATION_EVENTS: CREATE_EVENT_NOTIFICATION DROP_EVENT_NOTIFICATION
  DDL_ASSEMBLY_EVENTS: CREATE_ASSEMBLY ALTER_ASSEMBLY DROP_ASSEMBLY
  DDL_TYPE_EVENTS: CREATE_TYPE DROP_TYPE
  DDL_DATABASE_SECURITY_EVENTS
   DDL_CERTIFICATE_EVENTS: CREATE_CERTIFICATE ALTER_CERTIFICATE DROP_CERTIFICATE
   DDL_USER_EVENTS: CREATE_USER ALTER_USER DROP_USER
   DDL_ROLE_EVENTS: CREATE_ROLE ALTER_ROLE DROP_ROLE
   DDL_APPLICATION_ROLE_EVENTS: CREATE_APPLICATION_ROLE ALTER_APPLICATION_ROLE DROP_APPLICATION_ROLE
   DDL_SCHEMA_EVENTS: CREATE_SCHEMA ALTER_SCHEMA DROP_SCHEMA
   DDL_GDR_DATABASE_EVENTS: GRANT_DATABASE DENY_DATABASE REVOKE_DATABASE
   DDL_AUTHORIZATION_DATABASE_EVENTS: ALTER_AUTHORIZATION_DATABASE
  DDL_SSB_EVENTS
   DDL_MESSAGE_TYPE_EVENTS: CREATE_MSGTYPE ALTER_MSGTYPE DROP_MSGTYPE
   DDL_CONTRACT_EVENTS: CREATE_CONTRACT DROP_CONTRACT
   DDL_QUEUE_EVENTS: CREATE_QUEUE ALTER_QUEUE DROP_QUEUE
   DDL_SERVICE_EVENTS: CREATE_SERVICE ALTER_SERVICE DROP_SERVICE
   DDL_ROUTE_EVENTS: CREATE_ROUTE ALTER_ROUTE DROP_ROUTE
  DDL_XML_SCHEMA_COLLECTION_EVENTS: CREATE_XML_SCHEMA_COLLECTION ALTER_XML_SCHEMA_COLLECTION DROP_XML_SCHEMA_COLLECTION
  DDL_PARTITION_EVENTS
   DDL_PARTITION_FUNCTION_EVENTS: CREATE_PARTITION_FUNCTION ALTER_PARTITION_FUNCTION DROP_PARTITION_FUNCTION
   DDL_PARTITION_SCHEME_EVENTS: CREATE_PARTITION_SCHEME ALTER_PARTITION_SCHEME DROP_PARTITION_SCHEME"

    Public ReadOnly All As New List(Of EventType)

    Sub New()
        Dim stack As New List(Of EventType)
        ' Ids are handed out in list order, leaves from 1 and groups from 10001, so they need not
        ' match the type values SQL Server shows in sys.trigger_event_types.
        Dim leafId As Integer = 1, groupId As Integer = 10001
        For Each line In Tree.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim depth = line.Length - line.TrimStart().Length
            Dim parts = line.Trim().Split(":"c)
            While stack.Count > depth
                stack.RemoveAt(stack.Count - 1)
            End While
            Dim g As New EventType With {.Id = groupId, .Name = parts(0), .Parent = If(stack.Count > 0, stack.Last(), Nothing)}
            groupId += 1
            If g.Parent IsNot Nothing Then g.Parent.Children.Add(g)
            All.Add(g)
            stack.Add(g)
            If parts.Length > 1 Then
                For Each leaf In parts(1).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim t As New EventType With {.Id = leafId, .Name = leaf, .Parent = g}
                    leafId += 1
                    g.Children.Add(t)
                    All.Add(t)
                Next
            End If
        Next
    End Sub

    Public Function Find(name As String) As EventType
        Return All.FirstOrDefault(Function(t) t.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function Leaves(t As EventType) As IEnumerable(Of EventType)
        If t.Children.Count = 0 Then Return {t}
        Return t.Children.SelectMany(Function(c) Leaves(c))
    End Function

    Public Function Covers(list As IEnumerable(Of String), eventName As String) As Boolean
        Dim t = Find(eventName)
        While t IsNot Nothing
            If list.Any(Function(n) n.Equals(t.Name, StringComparison.OrdinalIgnoreCase)) Then Return True
            t = t.Parent
        End While
        Return False
    End Function

    Public Function IsDatabaseLevel(eventName As String) As Boolean
        Return Covers({"DDL_DATABASE_LEVEL_EVENTS"}, eventName)
    End Function
End Module

Partial Public Class Engine
    Private Shared Function X(name As String, value As String) As String
        If value Is Nothing Then Return ""
        Return "<" & name & ">" & Security.SecurityElement.Escape(value) & "</" & name & ">"
    End Function

    ''' <summary>Builds EVENTDATA for a DDL statement and hands it to the DDL triggers and event
    ''' notifications whose FOR lists cover its event type.</summary>
    Public Sub FireEvent(ctx As Ctx, eventName As String, db As Database, schemaName As String, objectName As String, objectType As String,
                         targetName As String, targetType As String, commandText As String, Optional created As DbObject = Nothing)
        If DdlEvents.Find(eventName) Is Nothing Then Return
        Dim databaseLevel = DdlEvents.IsDatabaseLevel(eventName)
        ' UserName is fixed to dbo and the SetOptions attributes are fixed strings here. SQL
        ' Server reports the user who ran the statement and the session's actual SET options.
        Dim xml = "<EVENT_INSTANCE>" & X("EventType", eventName) & X("PostTime", DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")) &
                  X("SPID", ctx.Session.Id.ToString()) & X("ServerName", ServerName) & X("LoginName", ctx.Session.Login) &
                  If(databaseLevel, X("UserName", "dbo"), "") & X("DatabaseName", If(db Is Nothing, Nothing, db.Name)) & X("SchemaName", schemaName) &
                  X("ObjectName", objectName) & X("ObjectType", objectType) & X("TargetObjectName", targetName) & X("TargetObjectType", targetType) &
                  "<TSQLCommand><SetOptions ANSI_NULLS=""ON"" ANSI_NULL_DEFAULT=""ON"" ANSI_PADDING=""ON"" QUOTED_IDENTIFIER=""ON"" ENCRYPTED=""FALSE"" />" &
                  X("CommandText", commandText) & "</TSQLCommand></EVENT_INSTANCE>"
        Dim data As New XmlValue(xml)
        Dim triggers As New List(Of DbObject)(ServerObjects.Where(Function(o) o.Kind = "TRIGGER"))
        Dim notifications As New List(Of DbObject)(ServerObjects.Where(Function(o) o.Kind = "EVENT NOTIFICATION"))
        If databaseLevel AndAlso db IsNot Nothing Then
            triggers.AddRange(db.Objects.Where(Function(o) o.Kind = "TRIGGER" AndAlso o.ParentId = 0))
            notifications.AddRange(db.Items.Where(Function(i) i.Kind = "EVENT NOTIFICATION" AndAlso i.ParentId = 0))
        End If
        For Each t In triggers
            If t Is created OrElse t.Disabled OrElse Not DdlEvents.Covers(t.Items, eventName) Then Continue For
            Dim inner As New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = ctx.Sink, .InProc = True, .ProcName = t.Name, .Db = If(t.Db, ctx.CurrentDb), .EventData = data}
            Try
                RunList(ModuleOf(t).Body, inner)
            Catch r As ReturnSignal
            End Try
        Next
        For Each n In notifications
            If n IsNot created AndAlso DdlEvents.Covers(n.Items, eventName) Then SendNotification(n, data)
        Next
    End Sub

    Public Shared ReadOnly QueueColumns As String = "status y,priority y,queue_order l,conversation_group_id g,conversation_handle g,message_sequence_number l,service_name t,service_id i,service_contract_name t,service_contract_id i,message_type_name t,message_type_id i,validation n,message_body b2,message_enqueue_time d"

    Private Sub SendNotification(n As DbObject, data As XmlValue)
        Dim broker = n.OptText("BROKER")
        Dim target As Database
        If broker.Equals("current database", StringComparison.OrdinalIgnoreCase) Then
            target = n.Db
        Else
            Dim g As Guid
            If Not Guid.TryParse(broker, g) Then Return
            target = Databases.FirstOrDefault(Function(d) d.BrokerGuid = g)
        End If
        If target Is Nothing OrElse Not target.BrokerEnabled Then Return
        Dim service = target.Items.FirstOrDefault(Function(i) i.Kind = "SERVICE" AndAlso i.Name = n.OptText("SERVICE"))
        If service Is Nothing Then Return
        Dim queue = target.ObjectById(service.ParentId)
        If queue Is Nothing OrElse queue.OptText("STATUS") = "OFF" Then Return
        queue.Rows.Add(New Object() {CByte(1), CByte(5), CLng(queue.Rows.Count + 1), Guid.NewGuid(), Guid.NewGuid(), 0L, service.Name, service.Id,
                                     "http://schemas.microsoft.com/SQL/Notifications/PostEventNotification", 1,
                                     "http://schemas.microsoft.com/SQL/Notifications/EventNotification", 1, "X", Text.Encoding.Unicode.GetBytes(data.Text), DateTime.Now})
        Threading.Monitor.PulseAll(Lock)
        Activate(queue)
    End Sub

    ''' <summary>Runs the queue's activation procedure in its database while it takes messages.</summary>
    Private Sub Activate(queue As DbObject)
        If queue.Activating OrElse queue.OptText("PROC") Is Nothing OrElse queue.OptText("ACTIVATION_STATUS") = "OFF" Then Return
        queue.Activating = True
        Try
            ' The activation session always logs in as sa. SQL Server runs the activation
            ' procedure under the EXECUTE AS context set on the queue.
            Dim session As New Session With {.Id = 0, .Login = "sa", .Database = queue.Db, .Engine = Me, .IsActivation = True}
            session.Id = NewSession("sa").Id
            Dim ctx As New Ctx With {.Engine = Me, .Session = session, .Sink = NullSink.Instance, .Db = queue.Db}
            Dim proc = ResolveProc(New Parser(queue.OptText("PROC")).ParseObjNamePublic(), ctx)
            For attempt As Integer = 1 To 100
                Dim before = queue.Rows.Count
                If before = 0 Then Exit For
                CallProc(proc, New List(Of ExecArg), ctx, New Dictionary(Of String, Object))
                If session.TranCount > 0 Then Rollback(session)
                If queue.Rows.Count >= before Then Exit For
            Next
        Catch ex As SqlError
            ' Activation failures go to standard error here. SQL Server writes them to its error
            ' log.
            Console.Error.WriteLine("Activation of queue " & queue.Name & " failed: " & ex.Message)
        Finally
            queue.Activating = False
        End Try
    End Sub
End Class
