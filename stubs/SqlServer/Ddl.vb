' Stand-in for SQL Server: CREATE, ALTER and DROP of databases, schemas, tables, modules, indexes,
' principals, types, Service Broker objects and event notifications; each fires its DDL event.

Partial Public Class Engine
    Private Shared Function Same(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function ModuleText(s As DdlStmt) As String
        Dim text = s.Text()
        If s.Action = "ALTER" Then
            text = Regex.Replace(text, "^ALTER\b", "CREATE", RegexOptions.IgnoreCase)
        End If
        Return text
    End Function

    Private Shared Function NotFound(s As DdlStmt, name As String) As SqlError
        If s.Action = "DROP" Then Return New SqlError(3701, 11, "Cannot drop the " & s.Kind.ToLowerInvariant() & " '" & name & "', because it does not exist or you do not have permission.")
        Return New SqlError(15151, 16, "Cannot alter the " & s.Kind.ToLowerInvariant() & " '" & name & "', because it does not exist or you do not have permission.")
    End Function

    Private Shared Function Exists(name As String) As SqlError
        Return New SqlError(2714, 16, "There is already an object named '" & name & "' in the database.")
    End Function

    Private Sub RunDdl(s As DdlStmt, ctx As Ctx)
        Dim eventName = s.Action & "_" & s.Kind.Replace(" ", "_").Replace("MESSAGE_TYPE", "MSGTYPE")
        Select Case s.Kind
            Case "DATABASE" : DatabaseDdl(s, ctx, eventName) : Return
            Case "TRIGGER"
                If s.Action = "ENABLE" OrElse s.Action = "DISABLE" Then EnableTriggers(s, ctx) : Return
                If s.Scope <> "" Then ScopedDdl(s, ctx, eventName) : Return
            Case "EVENT NOTIFICATION" : ScopedDdl(s, ctx, eventName) : Return
            Case "INDEX", "XML INDEX" : IndexDdl(s, ctx, eventName) : Return
            Case "TABLE", "VIEW", "PROCEDURE", "FUNCTION", "SYNONYM", "QUEUE", "AGGREGATE"
            Case "SCHEMA", "USER", "ROLE", "APPLICATION ROLE", "ASSEMBLY", "SERVICE", "TYPE", "XML SCHEMA COLLECTION"
                ItemDdl(s, ctx, eventName) : Return
            Case Else
                ' Kinds not listed above change nothing in this stub and only fire their DDL
                ' event, whereas SQL Server creates, alters or drops the object.
                FireEvent(ctx, eventName, If(DdlEvents.IsDatabaseLevel(eventName), ctx.CurrentDb, Nothing), Nothing, s.Name.Name, s.Kind, Nothing, Nothing, s.Text())
                Return
        End Select
        ObjectDdl(s, ctx, eventName)
    End Sub

    ' ------------------------------------------------------------ databases
    Private Sub DatabaseDdl(s As DdlStmt, ctx As Ctx, eventName As String)
        For Each n In If(s.Action = "DROP", s.Names, New List(Of ObjName) From {s.Name})
            Dim db = FindDatabase(n.Name)
            Select Case s.Action
                Case "CREATE"
                    If db IsNot Nothing Then Throw New SqlError(1801, 16, "Database '" & n.Name & "' already exists. Choose a different database name.")
                    _nextDbId = Math.Max(_nextDbId, Databases.Max(Function(d) d.Id) + 1)
                    db = New Database(n.Name, _nextDbId)
                    _nextDbId += 1
                    Databases.Add(db)
                Case "ALTER"
                    If db Is Nothing Then Throw New SqlError(5011, 14, "User does not have permission to alter database '" & n.Name & "', the database does not exist, or the database is not in a state that allows access checks.")
                    ' Only COLLATE, the broker options, READ_COMMITTED_SNAPSHOT and RECOVERY are
                    ' applied; any other ALTER DATABASE option is accepted with no effect, unlike
                    ' SQL Server, which applies it.
                    Dim text = CStr(s.Opt("TEXT"))
                    Dim m = Regex.Match(text, "^COLLATE\s+(\w+)")
                    If m.Success Then db.Collation = m.Groups(1).Value
                    If text.Contains("NEW_BROKER") Then db.BrokerGuid = Guid.NewGuid() : db.BrokerEnabled = True
                    If text.Contains("ENABLE_BROKER") Then db.BrokerEnabled = True
                    If text.Contains("DISABLE_BROKER") Then db.BrokerEnabled = False
                    If text.Contains("READ_COMMITTED_SNAPSHOT") Then db.ReadCommittedSnapshot = Regex.IsMatch(text, "READ_COMMITTED_SNAPSHOT\s+ON")
                    m = Regex.Match(text, "RECOVERY\s+(\w+)")
                    If m.Success Then db.Recovery = m.Groups(1).Value
                Case Else
                    If db Is Nothing Then
                        If s.IfExists Then Continue For
                        Throw NotFound(s, n.Name)
                    End If
                    If db.IsSystem Then Throw New SqlError(3708, 16, "Cannot drop the database '" & db.Name & "' because it is a system database.")
                    If ctx.Session.Database Is db Then Throw New SqlError(3702, 16, "Cannot drop database """ & db.Name & """ because it is currently in use.")
                    Databases.Remove(db)
            End Select
            FireEvent(ctx, eventName, db, Nothing, Nothing, "DATABASE", Nothing, Nothing, s.Text())
        Next
    End Sub

    ' ------------------------------------------------------------ schema-scoped objects in sys.objects
    Private Sub ObjectDdl(s As DdlStmt, ctx As Ctx, eventName As String)
        If s.Action = "DROP" Then
            For Each n In s.Names
                Dim db = DbOf(n, ctx)
                Dim o = ResolveObject(n, ctx, False)
                If o Is Nothing OrElse Not Same(o.Kind, s.Kind) Then
                    If s.IfExists Then Continue For
                    Throw NotFound(s, n.Name)
                End If
                DropObject(o)
                Dim parent = If(o.ParentId = 0, Nothing, db.ObjectById(o.ParentId))
                FireEvent(ctx, eventName, db, db.SchemaName(o.SchemaId), o.Name, s.Kind, If(parent Is Nothing, Nothing, parent.Name), If(parent Is Nothing, Nothing, parent.Kind), s.Text())
            Next
            Return
        End If
        Dim target As DbObject = Nothing
        Dim name = s.Name
        If s.Kind = "TRIGGER" Then
            target = ResolveObject(s.OnName, ctx, False)
            If target Is Nothing OrElse (target.Kind <> "TABLE" AndAlso target.Kind <> "VIEW") Then Throw New SqlError(8197, 16, "The object '" & s.OnName.ToString() & "' does not exist or is invalid for this operation.")
            name = New ObjName()
            name.Parts.Add(target.Db.Name)
            name.Parts.Add(target.Db.SchemaName(target.SchemaId))
            name.Parts.Add(s.Name.Name)
        End If
        Dim database = DbOf(name, ctx)
        Dim sid = SchemaIdOf(name, database)
        Dim obj = database.FindObject(sid, name.Name)
        If s.Action = "CREATE" AndAlso obj IsNot Nothing Then Throw Exists(name.Name)
        If s.Action = "ALTER" Then
            If obj Is Nothing AndAlso Not s.Opt.ContainsKey("ORCREATE") Then Throw NotFound(s, name.Name)
            If obj IsNot Nothing AndAlso Not Same(obj.Kind, s.Kind) Then Throw New SqlError(2714, 16, "'" & name.Name & "' is not a " & s.Kind.ToLowerInvariant() & ".")
        End If
        Dim isNew = obj Is Nothing
        If isNew Then
            obj = New DbObject With {.Kind = s.Kind, .Id = NextObjectId(), .Name = name.Name, .SchemaId = sid, .Db = database}
        End If
        obj.Modified = DateTime.Now
        Select Case s.Kind
            Case "TABLE"
                If isNew Then
                    obj.TypeCode = "U"
                    obj.Columns = s.Columns
                    For Each c In obj.Columns
                        ValidateType(c.Type, database)
                    Next
                Else
                    AlterTable(obj, s, ctx)
                End If
                If s.KeyColumns.Count > 0 Then AddPrimaryKey(obj, s)
            Case "PROCEDURE", "FUNCTION", "VIEW", "TRIGGER"
                obj.TypeCode = If(s.Kind = "PROCEDURE", "P", If(s.Kind = "VIEW", "V", If(s.Kind = "TRIGGER", "TR", CStr(s.Opt("TYPE")))))
                obj.Definition = ModuleText(s)
                obj.Parsed = Nothing
                obj.Opt("PARAMS") = s.Params
                If s.Kind = "TRIGGER" Then obj.ParentId = target.Id : obj.Items = s.Items
                If s.Opt.ContainsKey("INSTEAD") Then obj.Opt("INSTEAD") = True
                obj.Opt.Remove("ENCRYPTION")
                If s.Opt.ContainsKey("ENCRYPTION") Then obj.Opt("ENCRYPTION") = True
                Dim check = ModuleOf(obj)
            Case "SYNONYM"
                obj.TypeCode = "SN"
                obj.Opt("BASE") = String.Join(".", s.OnName.Parts.Select(Function(p) QuoteName(p)))
            Case "AGGREGATE"
                obj.TypeCode = "AF"
            Case "QUEUE"
                obj.TypeCode = "SQ"
                If isNew Then obj.Columns = MakeSet(QueueColumns, New List(Of Object())).Cols
                For Each key In {"STATUS", "ACTIVATION_STATUS"}
                    If s.Opt.ContainsKey(key) Then obj.Opt(key) = s.Opt(key)
                Next
                If s.OnName IsNot Nothing Then obj.Opt("PROC") = s.OnName.ToString()
        End Select
        If isNew Then database.Objects.Add(obj)
        If s.Kind = "QUEUE" Then Activate(obj)
        FireEvent(ctx, eventName, database, database.SchemaName(sid), obj.Name, s.Kind, If(target Is Nothing, Nothing, target.Name), If(target Is Nothing, Nothing, target.Kind), s.Text())
    End Sub

    Private Sub ValidateType(t As SqlType, db As Database)
        Dim known = SystemTypes.Any(Function(x) x.Split(" "c)(0) = t.Name) OrElse db.Items.Any(Function(i) i.Kind = "TYPE" AndAlso Same(i.Name, t.Name))
        If Not known Then Throw New SqlError(2715, 16, "Column, parameter, or variable #1: Cannot find data type " & t.Name & ".")
    End Sub

    Private Sub DropObject(o As DbObject)
        Dim db = o.Db
        db.Objects.Remove(o)
        For Each child In db.Objects.Where(Function(x) x.ParentId = o.Id).ToList()
            db.Objects.Remove(child)
        Next
        db.Items.RemoveAll(Function(i) i.Kind = "INDEX" AndAlso i.ParentId = o.Id)
    End Sub

    Private Sub AddPrimaryKey(t As DbObject, s As DdlStmt)
        Dim db = t.Db
        Dim pkName = If(s.Opt.ContainsKey("PKNAME"), CStr(s.Opt("PKNAME")), "PK__" & t.Name & "__" & t.Id.ToString("X8"))
        Dim pk As New DbObject With {.Kind = "PK", .TypeCode = "PK", .Id = NextObjectId(), .Name = pkName, .SchemaId = t.SchemaId, .ParentId = t.Id, .Db = db}
        db.Objects.Add(pk)
        Dim clustered = Not db.Items.Any(Function(i) i.Kind = "INDEX" AndAlso i.ParentId = t.Id AndAlso i.Opt.ContainsKey("CLUSTERED"))
        Dim indexId = NextIndexId(t, clustered)
        Dim idx = db.AddItem("INDEX", pkName, NextObjectId(), t.SchemaId)
        idx.Opt("INDEX_ID") = indexId
        idx.ParentId = t.Id
        idx.Opt("PK") = True
        idx.Opt("UNIQUE") = True
        idx.Opt("PKOBJECT") = pk.Id
        If clustered Then idx.Opt("CLUSTERED") = True
        idx.Items = s.KeyColumns
        For Each k In s.KeyColumns
            Dim c = t.Columns.FirstOrDefault(Function(x) Same(x.Name, k))
            If c Is Nothing Then Throw New SqlError(1911, 16, "Column name '" & k & "' does not exist in the target table or view.")
            c.Nullable = False
        Next
    End Sub

    Private Function NextIndexId(t As DbObject, clustered As Boolean) As Integer
        If clustered Then Return 1
        Dim ids = t.Db.Items.Where(Function(i) i.Kind = "INDEX" AndAlso i.ParentId = t.Id).Select(Function(i) CInt(i.Opt("INDEX_ID")))
        Return Math.Max(1, If(ids.Any(), ids.Max(), 1)) + 1
    End Function

    Private Sub AlterTable(t As DbObject, s As DdlStmt, ctx As Ctx)
        For Each c In s.Columns
            If t.Columns.Any(Function(x) Same(x.Name, c.Name)) Then Throw New SqlError(2705, 16, "Column names in each table must be unique. Column name '" & c.Name & "' in table '" & t.Name & "' is specified more than once.")
            ValidateType(c.Type, t.Db)
            t.Columns.Add(c)
            ' Existing rows keep null in the new column when it is NOT NULL without a default,
            ' whereas SQL Server refuses to add such a column to a table that has rows (error
            ' 4901).
            For i As Integer = 0 To t.Rows.Count - 1
                Dim row = t.Rows(i)
                ReDim Preserve row(t.Columns.Count - 1)
                If c.DefaultExpr IsNot Nothing AndAlso Not c.Nullable Then row(row.Length - 1) = ConvertTo(c.DefaultExpr.Eval(ctx), c.Type)
                t.Rows(i) = row
            Next
        Next
        If s.Opt.ContainsKey("DROPCOLUMN") Then
            For Each name In CType(s.Opt("DROPCOLUMN"), List(Of String))
                Dim idx = t.Columns.FindIndex(Function(x) Same(x.Name, name))
                If idx < 0 Then Throw New SqlError(4924, 16, "ALTER TABLE DROP COLUMN failed because column '" & name & "' does not exist in table '" & t.Name & "'.")
                ' The column is dropped even when an index or primary key uses it, whereas SQL
                ' Server refuses (error 5074).
                t.Columns.RemoveAt(idx)
                For i As Integer = 0 To t.Rows.Count - 1
                    Dim l = t.Rows(i).ToList()
                    l.RemoveAt(idx)
                    t.Rows(i) = l.ToArray()
                Next
            Next
        End If
        If s.Opt.ContainsKey("ALTERCOLUMN") Then
            Dim c = CType(s.Opt("ALTERCOLUMN"), ColumnInfo)
            Dim idx = t.Columns.FindIndex(Function(x) Same(x.Name, c.Name))
            If idx < 0 Then Throw New SqlError(4924, 16, "ALTER TABLE ALTER COLUMN failed because column '" & c.Name & "' does not exist in table '" & t.Name & "'.")
            c.IsIdentity = t.Columns(idx).IsIdentity
            t.Columns(idx) = c
            For Each row In t.Rows
                row(idx) = ConvertTo(row(idx), c.Type)
            Next
        End If
    End Sub

    ' ------------------------------------------------------------ indexes
    Private Sub IndexDdl(s As DdlStmt, ctx As Ctx, eventName As String)
        Dim names = If(s.Action = "DROP", s.Names, New List(Of ObjName) From {s.Name})
        For Each n In names
            Dim t As DbObject = If(s.OnName Is Nothing, Nothing, ResolveObject(s.OnName, ctx, False))
            If t Is Nothing OrElse (t.Kind <> "TABLE" AndAlso t.Kind <> "VIEW") Then
                If s.IfExists Then Continue For
                Throw New SqlError(1088, 16, "Cannot find the object """ & If(s.OnName Is Nothing, n.ToString(), s.OnName.ToString()) & """ because it does not exist or you do not have permissions.")
            End If
            Dim idx = t.Db.Items.FirstOrDefault(Function(i) i.Kind = "INDEX" AndAlso i.ParentId = t.Id AndAlso Same(i.Name, n.Name))
            Select Case s.Action
                Case "CREATE"
                    If idx IsNot Nothing Then Throw New SqlError(1913, 16, "The operation failed because an index or statistics with name '" & n.Name & "' already exists on table '" & t.Name & "'.")
                    For Each k In s.KeyColumns
                        If Not t.Columns.Any(Function(c) Same(c.Name, k)) Then Throw New SqlError(1911, 16, "Column name '" & k & "' does not exist in the target table or view.")
                    Next
                    ' A second clustered index is not refused here and gets index_id 1 again,
                    ' whereas SQL Server allows only one clustered index per table (error 1902).
                    Dim clustered = s.Opt.ContainsKey("CLUSTERED")
                    Dim indexId = NextIndexId(t, clustered)
                    idx = t.Db.AddItem("INDEX", n.Name, NextObjectId(), t.SchemaId)
                    idx.Opt("INDEX_ID") = indexId
                    idx.ParentId = t.Id
                    idx.Items = s.KeyColumns
                    If clustered Then idx.Opt("CLUSTERED") = True
                    If s.Opt.ContainsKey("UNIQUE") Then idx.Opt("UNIQUE") = True
                Case "ALTER"
                    ' ALTER INDEX only checks that the index exists; options such as DISABLE or
                    ' REBUILD change nothing, whereas SQL Server would, for example, set
                    ' is_disabled.
                    If idx Is Nothing AndAlso Not Same(n.Name, "ALL") Then Throw New SqlError(1088, 16, "Cannot find the object """ & n.Name & """ because it does not exist or you do not have permissions.")
                Case Else
                    If idx Is Nothing Then
                        If s.IfExists Then Continue For
                        Throw New SqlError(3701, 11, "Cannot drop the index '" & t.Name & "." & n.Name & "', because it does not exist or you do not have permission.")
                    End If
                    t.Db.Items.Remove(idx)
            End Select
            FireEvent(ctx, eventName, t.Db, t.Db.SchemaName(t.SchemaId), n.Name, "INDEX", t.Name, t.Kind, s.Text())
        Next
    End Sub

    ' ------------------------------------------------------------ DDL triggers and event notifications (database or server)
    Private Sub ScopedDdl(s As DdlStmt, ctx As Ctx, eventName As String)
        Dim db = ctx.CurrentDb
        Dim parentId As Integer = 0
        If s.Scope = "QUEUE" Then
            Dim q = ResolveObject(s.OnName, ctx, False)
            If q Is Nothing OrElse q.Kind <> "QUEUE" Then Throw New SqlError(208, 16, "Invalid object name '" & s.OnName.ToString() & "'.")
            parentId = q.Id
        End If
        Dim list As List(Of DbObject)
        If s.Scope = "SERVER" Then
            list = ServerObjects
        ElseIf s.Kind = "TRIGGER" Then
            list = db.Objects
        ElseIf s.Scope = "DATABASE" OrElse s.Scope = "QUEUE" Then
            list = db.Items
        Else
            Throw New SqlError(1085, 16, "'" & s.Name.Name & "' event notification must specify ON SERVER, ON DATABASE or ON QUEUE.")
        End If
        For Each n In If(s.Action = "DROP", s.Names, New List(Of ObjName) From {s.Name})
            Dim o = list.FirstOrDefault(Function(x) x.Kind = s.Kind AndAlso Same(x.Name, n.Name) AndAlso x.ParentId = parentId)
            Select Case s.Action
                Case "DROP"
                    If o Is Nothing Then
                        If s.IfExists Then Continue For
                        Throw NotFound(s, n.Name)
                    End If
                    list.Remove(o)
                Case Else
                    If s.Action = "CREATE" AndAlso o IsNot Nothing Then Throw Exists(n.Name)
                    If s.Action = "ALTER" AndAlso o Is Nothing AndAlso Not s.Opt.ContainsKey("ORCREATE") Then Throw NotFound(s, n.Name)
                    For Each ev In s.Items
                        Dim t = DdlEvents.Find(ev)
                        If t Is Nothing Then Throw New SqlError(1084, 15, "'" & ev & "' is an invalid event type.")
                        If s.Scope <> "SERVER" AndAlso Not DdlEvents.IsDatabaseLevel(t.Name) AndAlso Not DdlEvents.Leaves(t).All(Function(l) DdlEvents.IsDatabaseLevel(l.Name)) Then
                            Throw New SqlError(1098, 15, "The specified event type(s) is/are not valid on the specified target object.")
                        End If
                    Next
                    If o Is Nothing Then
                        o = New DbObject With {.Kind = s.Kind, .Id = NextObjectId(), .Name = n.Name, .ParentId = parentId, .Db = If(s.Scope = "SERVER", Nothing, db)}
                        If s.Kind = "TRIGGER" Then o.TypeCode = "TR"
                        list.Add(o)
                    End If
                    o.Items = s.Items
                    o.Modified = DateTime.Now
                    If s.Kind = "TRIGGER" Then
                        o.Definition = ModuleText(s)
                        o.Parsed = Nothing
                        Dim check = ModuleOf(o)
                    Else
                        o.Opt("SERVICE") = s.Opt("SERVICE")
                        o.Opt("BROKER") = s.Opt("BROKER")
                    End If
            End Select
            FireEvent(ctx, eventName, If(s.Scope = "SERVER", Nothing, db), Nothing, n.Name, s.Kind, Nothing, Nothing, s.Text(), If(s.Action = "CREATE", o, Nothing))
        Next
    End Sub

    Private Sub EnableTriggers(s As DdlStmt, ctx As Ctx)
        Dim candidates As IEnumerable(Of DbObject)
        If s.Scope = "SERVER" Then
            candidates = ServerObjects.Where(Function(o) o.Kind = "TRIGGER")
        ElseIf s.Scope = "DATABASE" Then
            candidates = ctx.CurrentDb.Objects.Where(Function(o) o.Kind = "TRIGGER" AndAlso o.ParentId = 0)
        Else
            Dim t = ResolveObject(s.OnName, ctx, False)
            If t Is Nothing Then Throw New SqlError(1088, 16, "Cannot find the object """ & s.OnName.ToString() & """ because it does not exist or you do not have permissions.")
            candidates = t.Db.Objects.Where(Function(o) o.Kind = "TRIGGER" AndAlso o.ParentId = t.Id)
        End If
        For Each n In If(s.Opt.ContainsKey("ALL"), candidates.Select(Function(c) New ObjName With {.Parts = New List(Of String) From {c.Name}}).ToList(), s.Names)
            Dim o = candidates.FirstOrDefault(Function(c) Same(c.Name, n.Name))
            If o Is Nothing Then Throw New SqlError(3701, 11, "Cannot find the trigger '" & n.Name & "', because it does not exist or you do not have permission.")
            o.Disabled = s.Action = "DISABLE"
        Next
    End Sub

    ' ------------------------------------------------------------ catalog items outside sys.objects
    Private Sub ItemDdl(s As DdlStmt, ctx As Ctx, eventName As String)
        Dim schemaScoped = s.Kind = "TYPE" OrElse s.Kind = "XML SCHEMA COLLECTION"
        For Each n In If(s.Action = "DROP", s.Names, New List(Of ObjName) From {s.Name})
            Dim db = DbOf(n, ctx)
            Dim sid = If(schemaScoped, SchemaIdOf(n, db), 0)
            Dim kind = s.Kind
            Dim o = db.Items.FirstOrDefault(Function(i) i.Kind = kind AndAlso Same(i.Name, n.Name) AndAlso (Not schemaScoped OrElse i.SchemaId = sid))
            If s.Kind = "USER" OrElse s.Kind = "ROLE" OrElse s.Kind = "APPLICATION ROLE" Then
                Dim clash = db.Items.FirstOrDefault(Function(i) (i.Kind = "USER" OrElse i.Kind = "ROLE" OrElse i.Kind = "APPLICATION ROLE") AndAlso Same(i.Name, n.Name))
                If s.Action = "CREATE" AndAlso clash IsNot Nothing Then Throw New SqlError(15023, 16, "User, group, or role '" & n.Name & "' already exists in the current database.")
            End If
            Select Case s.Action
                Case "DROP"
                    If o Is Nothing Then
                        If s.IfExists Then Continue For
                        Throw NotFound(s, n.Name)
                    End If
                    If s.Kind = "SCHEMA" Then
                        ' Only objects in sys.objects block DROP SCHEMA here; types and XML schema
                        ' collections in the schema do not, whereas SQL Server refuses to drop a
                        ' schema that still holds them.
                        Dim user = db.Objects.FirstOrDefault(Function(x) x.SchemaId = o.Id)
                        If user IsNot Nothing Then Throw New SqlError(3729, 16, "Cannot drop schema '" & o.Name & "' because it is being referenced by object '" & user.Name & "'.")
                    End If
                    db.Items.Remove(o)
                Case "CREATE", "ALTER"
                    If s.Action = "CREATE" AndAlso o IsNot Nothing Then
                        If s.Kind = "SCHEMA" Then Throw New SqlError(2714, 16, "There is already an object named '" & n.Name & "' in the database.")
                        Throw New SqlError(15023, 16, "The " & s.Kind.ToLowerInvariant() & " '" & n.Name & "' already exists in the current database.")
                    End If
                    If s.Action = "ALTER" AndAlso o Is Nothing Then Throw NotFound(s, n.Name)
                    If o Is Nothing Then
                        Dim id = If(s.Kind = "SCHEMA" OrElse s.Kind = "USER" OrElse s.Kind.EndsWith("ROLE"), db.NextPrincipalId(), NextObjectId())
                        o = db.AddItem(s.Kind, n.Name, id, sid)
                    End If
                    o.Modified = DateTime.Now
                    For Each key In {"DEFAULT_SCHEMA", "LOGIN", "WITHOUT LOGIN", "BASETYPE", "TABLETYPE", "CLR", "NOTNULL"}
                        If s.Opt.ContainsKey(key) Then o.Opt(key) = s.Opt(key)
                    Next
                    If s.Opt.ContainsKey("NAME") AndAlso s.Action = "ALTER" Then o.Name = CStr(s.Opt("NAME"))
                    If s.Opt.ContainsKey("AUTHORIZATION") AndAlso s.Kind = "SCHEMA" Then
                        Dim owner = db.Items.FirstOrDefault(Function(i) Same(i.Name, CStr(s.Opt("AUTHORIZATION"))) AndAlso (i.Kind = "USER" OrElse i.Kind = "ROLE"))
                        ' An AUTHORIZATION naming no user or role falls back to principal 1 here,
                        ' whereas SQL Server rejects the statement.
                        o.Opt("OWNER") = If(owner Is Nothing, 1, owner.Id)
                    End If
                    If s.Kind = "TYPE" Then
                        o.Columns = s.Columns
                        If o.Opt.ContainsKey("BASETYPE") Then ValidateType(CType(o.Opt("BASETYPE"), SqlType), db)
                    End If
                    If s.Kind = "XML SCHEMA COLLECTION" Then
                        Dim text = ToText(CType(s.Opt("EXPR"), Expr).Eval(ctx))
                        o.Definition = If(s.Action = "ALTER", o.Definition & text, text)
                    End If
                    If s.Kind = "ASSEMBLY" AndAlso s.Opt.ContainsKey("EXPR") Then
                        Dim content = CType(s.Opt("EXPR"), Expr).Eval(ctx)
                        o.Opt("CONTENT") = If(TypeOf content Is Byte(), content, Nothing)
                    End If
                    If s.Kind = "SERVICE" AndAlso s.OnName IsNot Nothing Then
                        Dim q = ResolveObject(s.OnName, ctx, False)
                        If q Is Nothing OrElse q.Kind <> "QUEUE" Then Throw New SqlError(15151, 16, "Cannot find the queue '" & s.OnName.ToString() & "', because it does not exist or you do not have permission.")
                        o.ParentId = q.Id
                    End If
            End Select
            FireEvent(ctx, eventName, db, If(schemaScoped, db.SchemaName(sid), Nothing), o.Name, If(s.Kind = "USER", "SQL USER", s.Kind), Nothing, Nothing, s.Text())
        Next
    End Sub
End Class
