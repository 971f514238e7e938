' Stand-in for SQL Server: the catalog views (sys.*) built on demand from what the server holds.

Partial Public Class Engine
    Private Shared ReadOnly SystemTypes As String() = {
        "image 34 16", "text 35 16", "uniqueidentifier 36 16", "date 40 3", "time 41 5", "datetime2 42 8", "datetimeoffset 43 10",
        "tinyint 48 1", "smallint 52 2", "int 56 4", "smalldatetime 58 4", "real 59 4", "money 60 8", "datetime 61 8", "float 62 8",
        "sql_variant 98 8016", "ntext 99 16", "bit 104 1", "decimal 106 17", "numeric 108 17", "smallmoney 122 4", "bigint 127 8",
        "varbinary 165 8000", "varchar 167 8000", "binary 173 8000", "char 175 8000", "timestamp 189 8", "nvarchar 231 8000",
        "nchar 239 8000", "xml 241 -1", "sysname 231 256"}

    Public Shared Function TypeId(t As SqlType) As Integer
        For Each s In SystemTypes
            Dim p = s.Split(" "c)
            If p(0) = t.Name Then Return CInt(p(1))
        Next
        Return 231
    End Function

    Private Shared Function MakeSet(spec As String, rows As IEnumerable(Of Object())) As RowSet
        Dim rs As New RowSet()
        For Each part In spec.Split(","c)
            Dim p = part.Trim().Split(" "c)
            Dim type As String
            Select Case p(1)
                Case "s" : type = "nvarchar(128)"
                Case "t" : type = "nvarchar(max)"
                Case "i" : type = "int"
                Case "b" : type = "bit"
                Case "d" : type = "datetime"
                Case "g" : type = "uniqueidentifier"
                Case "c" : type = "char(2)"
                Case "y" : type = "tinyint"
                Case "h" : type = "smallint"
                Case "l" : type = "bigint"
                Case "v" : type = "varbinary(85)"
                Case "b2" : type = "varbinary(max)"
                Case Else : type = "nvarchar(60)"
            End Select
            rs.Cols.Add(New ColumnInfo With {.Name = p(0), .Type = SqlType.Parse(type)})
        Next
        rs.Rows = rows.ToList()
        Return rs
    End Function

    Public Shared Function TypeDesc(code As String) As String
        Select Case code
            Case "U" : Return "USER_TABLE"
            Case "V" : Return "VIEW"
            Case "P" : Return "SQL_STORED_PROCEDURE"
            Case "FN" : Return "SQL_SCALAR_FUNCTION"
            Case "IF" : Return "SQL_INLINE_TABLE_VALUED_FUNCTION"
            Case "TF" : Return "SQL_TABLE_VALUED_FUNCTION"
            Case "TR" : Return "SQL_TRIGGER"
            Case "SN" : Return "SYNONYM"
            Case "SQ" : Return "SERVICE_QUEUE"
            Case "PK" : Return "PRIMARY_KEY_CONSTRAINT"
            Case "TT" : Return "TYPE_TABLE"
            Case Else : Return code
        End Select
    End Function

    Private Const ObjectCols As String = "name s,object_id i,principal_id i,schema_id i,parent_object_id i,type c,type_desc n,create_date d,modify_date d,is_ms_shipped b,is_published b,is_schema_published b"

    Private Shared Function ObjectRow(o As DbObject, ParamArray more As Object()) As Object()
        Return New Object() {o.Name, o.Id, Nothing, o.SchemaId, o.ParentId, o.TypeCode, TypeDesc(o.TypeCode), o.Created, o.Modified, False, False, False}.Concat(more).ToArray()
    End Function

    Private Function ListedObjects(db As Database) As IEnumerable(Of DbObject)
        Return db.Objects.Where(Function(o) o.TypeCode <> "" AndAlso Not (o.Kind = "TRIGGER" AndAlso o.ParentId = 0))
    End Function

    Private Function EventRows(owners As IEnumerable(Of DbObject)) As IEnumerable(Of Object())
        Dim rows As New List(Of Object())
        For Each o In owners
            For Each ev In o.Items
                Dim group = DdlEvents.Find(ev)
                If group Is Nothing Then Continue For
                For Each t In DdlEvents.Leaves(group)
                    rows.Add(New Object() {o.Id, t.Id, t.Name, o.Kind = "TRIGGER", If(t Is group, Nothing, CObj(group.Id)), If(t Is group, Nothing, group.Name)})
                Next
            Next
        Next
        Return rows
    End Function

    Public Function CatalogView(name As String, db As Database, ctx As Ctx) As RowSet
        Select Case name.ToLowerInvariant()
            Case "databases"
                ' compatibility_level is fixed at 150, owner_sid at one byte, and user access,
                ' read-only and state at MULTI_USER, false and ONLINE for every database, whereas
                ' SQL Server reports each database's own settings.
                Return MakeSet("name s,database_id i,source_database_id i,owner_sid v,create_date d,compatibility_level y,collation_name s,user_access_desc n,is_read_only b,state y,state_desc n,recovery_model_desc n,is_broker_enabled b,service_broker_guid g,is_read_committed_snapshot_on b",
                    Databases.Select(Function(d) New Object() {d.Name, d.Id, Nothing, New Byte() {1}, d.Created, CByte(150), d.Collation, "MULTI_USER", False, CByte(0), "ONLINE", d.Recovery, d.BrokerEnabled, d.BrokerGuid, d.ReadCommittedSnapshot}))
            Case "schemas"
                Return MakeSet("name s,schema_id i,principal_id i", db.Items.Where(Function(i) i.Kind = "SCHEMA").Select(Function(i) New Object() {i.Name, i.Id, CInt(If(i.Opt.ContainsKey("OWNER"), i.Opt("OWNER"), 1))}))
            Case "objects", "all_objects"
                Return MakeSet(ObjectCols, ListedObjects(db).Select(Function(o) ObjectRow(o)))
            Case "procedures", "views", "tables", "synonyms", "service_queues"
                Dim code = New Dictionary(Of String, String) From {{"procedures", "P"}, {"views", "V"}, {"tables", "U"}, {"synonyms", "SN"}, {"service_queues", "SQ"}}(name.ToLowerInvariant())
                Dim extra As String = ""
                If code = "SN" Then extra = ",base_object_name t"
                If code = "SQ" Then extra = ",max_readers h,activation_procedure t,execute_as_principal_id i,is_activation_enabled b,is_receive_enabled b,is_enqueue_enabled b,is_retention_enabled b"
                Return MakeSet(ObjectCols & extra, ListedObjects(db).Where(Function(o) o.TypeCode = code).Select(
                    Function(o)
                        If code = "SN" Then Return ObjectRow(o, o.OptText("BASE"))
                        If code = "SQ" Then Return ObjectRow(o, CShort(1), o.OptText("PROC"), Nothing, o.OptText("ACTIVATION_STATUS") <> "OFF" AndAlso o.OptText("PROC") IsNot Nothing, True, o.OptText("STATUS") <> "OFF", False)
                        Return ObjectRow(o)
                    End Function))
            Case "sql_modules", "all_sql_modules"
                ' uses_ansi_nulls and uses_quoted_identifier are always true and is_schema_bound
                ' always false here, whereas SQL Server records the SET options in force and any
                ' SCHEMABINDING given when each module was created.
                Return MakeSet("object_id i,definition t,uses_ansi_nulls b,uses_quoted_identifier b,is_schema_bound b,execute_as_principal_id i",
                    db.Objects.Where(Function(o) o.Definition IsNot Nothing AndAlso o.TypeCode <> "").Select(Function(o) New Object() {o.Id, If(o.Opt.ContainsKey("ENCRYPTION"), Nothing, o.Definition), True, True, False, Nothing}))
            Case "server_sql_modules"
                Return MakeSet("object_id i,definition t,uses_ansi_nulls b,uses_quoted_identifier b,execute_as_principal_id i",
                    ServerObjects.Where(Function(o) o.Kind = "TRIGGER").Select(Function(o) New Object() {o.Id, o.Definition, True, True, Nothing}))
            Case "columns", "all_columns"
                Dim rows As New List(Of Object())
                For Each o In db.Objects.Where(Function(x) x.Kind = "TABLE" OrElse x.Kind = "VIEW").Concat(db.Items.Where(Function(x) x.Kind = "TYPE" AndAlso x.Opt.ContainsKey("TABLETYPE")))
                    Dim cols = o.Columns
                    If o.Kind = "VIEW" Then
                        Try
                            cols = RunQuery(ModuleOf(o).ViewQuery, New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = NullSink.Instance, .InProc = True, .Db = db}).Cols
                        Catch ex As SqlError
                            cols = New List(Of ColumnInfo)
                        End Try
                    End If
                    For i As Integer = 0 To cols.Count - 1
                        Dim c = cols(i)
                        Dim ut = db.Items.FirstOrDefault(Function(t) t.Kind = "TYPE" AndAlso t.Name.Equals(c.Type.Name, StringComparison.OrdinalIgnoreCase))
                        Dim baseType As SqlType = If(ut IsNot Nothing AndAlso ut.Opt.ContainsKey("BASETYPE"), CType(ut.Opt("BASETYPE"), SqlType), c.Type)
                        ' collation_name is always SQL_Latin1_General_CP1_CI_AS for string
                        ' columns, even after ALTER DATABASE COLLATE, whereas SQL Server reports
                        ' each column's own collation; default_object_id is the table id plus the
                        ' column ordinal, the same number sys.default_constraints gives below,
                        ' while SQL Server gives each default constraint an object_id of its own.
                        rows.Add(New Object() {o.Id, c.Name, i + 1, CByte(TypeId(baseType)), If(ut Is Nothing, TypeId(baseType), ut.Id), CShort(baseType.MaxLength), CByte(baseType.Precision), CByte(baseType.Scale),
                                               c.Nullable, c.IsIdentity, c.Type.Name = "sql_variant" AndAlso c.DefaultText Is Nothing AndAlso c.DefaultExpr IsNot Nothing,
                                               If(baseType.Category = "string", "SQL_Latin1_General_CP1_CI_AS", Nothing), If(c.DefaultText Is Nothing, 0, o.Id + i + 1)})
                    Next
                Next
                Return MakeSet("object_id i,name s,column_id i,system_type_id y,user_type_id i,max_length h,precision y,scale y,is_nullable b,is_identity b,is_computed b,collation_name s,default_object_id i", rows)
            Case "identity_columns"
                Dim rows As New List(Of Object())
                For Each o In db.Objects.Where(Function(x) x.Kind = "TABLE")
                    For i As Integer = 0 To o.Columns.Count - 1
                        Dim c = o.Columns(i)
                        If c.IsIdentity Then rows.Add(New Object() {o.Id, c.Name, i + 1, c.IdentitySeed, c.IdentityIncrement, If(o.IdentityCurrent.HasValue, CObj(o.IdentityCurrent.Value), Nothing)})
                    Next
                Next
                Return MakeSet("object_id i,name s,column_id i,seed_value l,increment_value l,last_value l", rows)
            Case "default_constraints"
                Dim rows As New List(Of Object())
                For Each o In db.Objects.Where(Function(x) x.Kind = "TABLE")
                    For i As Integer = 0 To o.Columns.Count - 1
                        Dim c = o.Columns(i)
                        If c.DefaultText IsNot Nothing Then rows.Add(New Object() {"DF_" & o.Name & "_" & c.Name, o.Id + i + 1, o.SchemaId, o.Id, i + 1, "(" & c.DefaultText & ")"})
                    Next
                Next
                Return MakeSet("name s,object_id i,schema_id i,parent_object_id i,parent_column_id i,definition t", rows)
            Case "computed_columns"
                Dim rows As New List(Of Object())
                For Each o In db.Objects.Where(Function(x) x.Kind = "TABLE")
                    For i As Integer = 0 To o.Columns.Count - 1
                        If o.Columns(i).Type.Name = "sql_variant" AndAlso o.Columns(i).DefaultText Is Nothing AndAlso o.Columns(i).DefaultExpr IsNot Nothing Then rows.Add(New Object() {o.Id, o.Columns(i).Name, i + 1, ""})
                    Next
                Next
                Return MakeSet("object_id i,name s,column_id i,definition t", rows)
            Case "types"
                Dim rows As New List(Of Object())
                For Each s In SystemTypes
                    Dim p = s.Split(" "c)
                    Dim t = SqlType.Parse(p(0))
                    rows.Add(New Object() {p(0), CByte(CInt(p(1)) Mod 256), If(p(0) = "sysname", 256, CInt(p(1))), 4, Nothing, CShort(CInt(p(2))), CByte(t.Precision), CByte(t.Scale), True, False, False, False})
                Next
                For Each u In db.Items.Where(Function(i) i.Kind = "TYPE")
                    Dim bt As SqlType = If(u.Opt.ContainsKey("BASETYPE"), CType(u.Opt("BASETYPE"), SqlType), SqlType.Parse("sql_variant"))
                    rows.Add(New Object() {u.Name, CByte(TypeId(bt) Mod 256), u.Id, u.SchemaId, Nothing, CShort(bt.MaxLength), CByte(bt.Precision), CByte(bt.Scale), Not u.Opt.ContainsKey("NOTNULL"), True, u.Opt.ContainsKey("CLR"), u.Opt.ContainsKey("TABLETYPE")})
                Next
                Return MakeSet("name s,system_type_id y,user_type_id i,schema_id i,principal_id i,max_length h,precision y,scale y,is_nullable b,is_user_defined b,is_assembly_type b,is_table_type b", rows)
            Case "table_types"
                Return MakeSet("name s,system_type_id y,user_type_id i,schema_id i,type_table_object_id i,is_table_type b",
                    db.Items.Where(Function(i) i.Kind = "TYPE" AndAlso i.Opt.ContainsKey("TABLETYPE")).Select(Function(i) New Object() {i.Name, CByte(243), i.Id, i.SchemaId, i.Id, True}))
            Case "indexes"
                Dim rows As New List(Of Object())
                For Each t In db.Objects.Where(Function(o) o.Kind = "TABLE" OrElse o.Kind = "VIEW")
                    Dim idx = db.Items.Where(Function(i) i.Kind = "INDEX" AndAlso i.ParentId = t.Id).ToList()
                    If t.Kind = "TABLE" AndAlso Not idx.Any(Function(i) i.Opt.ContainsKey("CLUSTERED")) Then rows.Add(New Object() {t.Id, Nothing, 0, CByte(0), "HEAP", False, False, False, False})
                    For Each i In idx
                        ' is_unique_constraint is always false, unlike SQL Server, which sets it
                        ' for indexes that back UNIQUE constraints.
                        rows.Add(New Object() {t.Id, i.Name, CInt(i.Opt("INDEX_ID")), CByte(If(i.Opt.ContainsKey("CLUSTERED"), 1, 2)), If(i.Opt.ContainsKey("CLUSTERED"), "CLUSTERED", "NONCLUSTERED"),
                                               i.Opt.ContainsKey("UNIQUE"), i.Opt.ContainsKey("PK"), False, i.Disabled})
                    Next
                Next
                Return MakeSet("object_id i,name s,index_id i,type y,type_desc n,is_unique b,is_primary_key b,is_unique_constraint b,is_disabled b", rows)
            Case "index_columns"
                Dim rows As New List(Of Object())
                For Each i In db.Items.Where(Function(x) x.Kind = "INDEX")
                    Dim t = db.ObjectById(i.ParentId)
                    For k As Integer = 0 To i.Items.Count - 1
                        Dim colName = i.Items(k)
                        ' is_descending_key and is_included_column are always false, so DESC keys
                        ' and INCLUDE columns never show here as they do in SQL Server.
                        rows.Add(New Object() {i.ParentId, CInt(i.Opt("INDEX_ID")), k + 1, t.Columns.FindIndex(Function(c) c.Name.Equals(colName, StringComparison.OrdinalIgnoreCase)) + 1, CByte(k + 1), False, False})
                    Next
                Next
                Return MakeSet("object_id i,index_id i,index_column_id i,column_id i,key_ordinal y,is_descending_key b,is_included_column b", rows)
            Case "key_constraints"
                ' Only primary keys are listed, unlike SQL Server, which also lists UNIQUE
                ' constraints with type UQ.
                Return MakeSet("name s,object_id i,schema_id i,parent_object_id i,type c,type_desc n,unique_index_id i",
                    db.Items.Where(Function(i) i.Kind = "INDEX" AndAlso i.Opt.ContainsKey("PK")).Select(Function(i) New Object() {i.Name, CInt(i.Opt("PKOBJECT")), db.ObjectById(i.ParentId).SchemaId, i.ParentId, "PK", "PRIMARY_KEY_CONSTRAINT", CInt(i.Opt("INDEX_ID"))}))
            Case "triggers"
                Return MakeSet("name s,object_id i,parent_class y,parent_class_desc n,parent_id i,type c,type_desc n,create_date d,modify_date d,is_ms_shipped b,is_disabled b,is_not_for_replication b,is_instead_of_trigger b",
                    db.Objects.Where(Function(o) o.Kind = "TRIGGER").Select(Function(o) New Object() {o.Name, o.Id, CByte(If(o.ParentId = 0, 0, 1)), If(o.ParentId = 0, "DATABASE", "OBJECT_OR_COLUMN"), o.ParentId, "TR", "SQL_TRIGGER", o.Created, o.Modified, False, o.Disabled, False, o.Opt.ContainsKey("INSTEAD")}))
            Case "server_triggers"
                Return MakeSet("name s,object_id i,parent_class y,parent_class_desc n,parent_id i,type c,type_desc n,create_date d,modify_date d,is_ms_shipped b,is_disabled b",
                    ServerObjects.Where(Function(o) o.Kind = "TRIGGER").Select(Function(o) New Object() {o.Name, o.Id, CByte(100), "SERVER", 0, "TR", "SQL_TRIGGER", o.Created, o.Modified, False, o.Disabled}))
            Case "trigger_events", "events"
                Return MakeSet("object_id i,type i,type_desc n,is_trigger_event b,event_group_type i,event_group_type_desc n",
                    EventRows(db.Objects.Where(Function(o) o.Kind = "TRIGGER" AndAlso o.ParentId = 0).Concat(db.Items.Where(Function(i) i.Kind = "EVENT NOTIFICATION"))))
            Case "server_trigger_events", "server_events"
                Return MakeSet("object_id i,type i,type_desc n,is_trigger_event b,event_group_type i,event_group_type_desc n", EventRows(ServerObjects))
            Case "trigger_event_types"
                Return MakeSet("type i,type_name n,parent_type i", DdlEvents.All.Select(Function(t) New Object() {t.Id, t.Name, If(t.Parent Is Nothing, Nothing, CObj(t.Parent.Id))}))
            Case "event_notifications"
                Return MakeSet("name s,object_id i,parent_class y,parent_class_desc n,parent_id i,create_date d,modify_date d,service_name t,broker_instance t,creator_sid v,principal_id i",
                    db.Items.Where(Function(i) i.Kind = "EVENT NOTIFICATION").Select(Function(i) New Object() {i.Name, i.Id, CByte(If(i.ParentId = 0, 0, 1)), If(i.ParentId = 0, "DATABASE", "OBJECT_OR_COLUMN"), i.ParentId, i.Created, i.Modified, i.OptText("SERVICE"), i.OptText("BROKER"), New Byte() {1}, 1}))
            Case "server_event_notifications"
                Return MakeSet("name s,object_id i,parent_class y,parent_class_desc n,parent_id i,create_date d,modify_date d,service_name t,broker_instance t,creator_sid v",
                    ServerObjects.Where(Function(o) o.Kind = "EVENT NOTIFICATION").Select(Function(i) New Object() {i.Name, i.Id, CByte(100), "SERVER", 0, i.Created, i.Modified, i.OptText("SERVICE"), i.OptText("BROKER"), New Byte() {1}}))
            Case "services"
                Return MakeSet("name t,service_id i,principal_id i,service_queue_id i",
                    db.Items.Where(Function(i) i.Kind = "SERVICE").Select(Function(i) New Object() {i.Name, i.Id, 1, i.ParentId}))
            Case "database_principals"
                Return MakeSet("name s,principal_id i,type c,type_desc n,default_schema_name s,create_date d,modify_date d,owning_principal_id i,sid v,is_fixed_role b,authentication_type_desc n",
                    db.Items.Where(Function(i) i.Kind = "USER" OrElse i.Kind = "ROLE" OrElse i.Kind = "APPLICATION ROLE").Select(
                        Function(i)
                            Dim type As String = If(i.Kind = "ROLE", "R", If(i.Kind = "APPLICATION ROLE", "A", If(i.OptText("TYPE"), "S")))
                            Dim desc As String = If(type = "R", "DATABASE_ROLE", If(type = "A", "APPLICATION_ROLE", If(type = "S", "SQL_USER", "WINDOWS_USER")))
                            Return New Object() {i.Name, i.Id, type, desc, If(type = "R", Nothing, If(i.OptText("DEFAULT_SCHEMA"), "dbo")), i.Created, i.Modified,
                                                 If(type = "R", CObj(1), Nothing), If(i.Opt.ContainsKey("WITHOUT LOGIN"), Nothing, New Byte() {CByte(i.Id Mod 256)}), i.Opt.ContainsKey("FIXED"),
                                                 If(type = "R", "NONE", If(i.Opt.ContainsKey("WITHOUT LOGIN"), "NONE", "INSTANCE"))}
                        End Function))
            Case "assemblies"
                ' permission_set is always 1 (SAFE_ACCESS), whereas SQL Server reports the
                ' permission set named in CREATE ASSEMBLY.
                Return MakeSet("name s,principal_id i,assembly_id i,clr_name t,permission_set y,permission_set_desc n,is_visible b,create_date d,modify_date d",
                    db.Items.Where(Function(i) i.Kind = "ASSEMBLY").Select(Function(i) New Object() {i.Name, 1, i.Id, i.Name, CByte(1), "SAFE_ACCESS", True, i.Created, i.Modified}))
            Case "assembly_files"
                Return MakeSet("assembly_id i,name s,file_id i,content b2", db.Items.Where(Function(i) i.Kind = "ASSEMBLY").Select(Function(i) New Object() {i.Id, i.Name, 1, i.Opt("CONTENT")}))
            Case "xml_schema_collections"
                Return MakeSet("xml_collection_id i,schema_id i,principal_id i,name s,create_date d,modify_date d",
                    db.Items.Where(Function(i) i.Kind = "XML SCHEMA COLLECTION").Select(Function(i) New Object() {i.Id, i.SchemaId, Nothing, i.Name, i.Created, i.Modified}))
            Case "parameters"
                Dim rows As New List(Of Object())
                For Each o In db.Objects.Where(Function(x) x.Kind = "PROCEDURE" OrElse x.Kind = "FUNCTION")
                    Dim ps = CType(o.Opt("PARAMS"), List(Of ParamDef))
                    For i As Integer = 0 To ps.Count - 1
                        rows.Add(New Object() {o.Id, ps(i).Name, i + 1, CByte(TypeId(ps(i).Type)), TypeId(ps(i).Type), CShort(ps(i).Type.MaxLength), CByte(ps(i).Type.Precision), CByte(ps(i).Type.Scale), ps(i).IsOutput, ps(i).HasDefault})
                    Next
                Next
                Return MakeSet("object_id i,name s,parameter_id i,system_type_id y,user_type_id i,max_length h,precision y,scale y,is_output b,has_default_value b", rows)
        End Select
        Throw New SqlError(208, 16, "Invalid object name 'sys." & name & "'.")
    End Function
End Class
