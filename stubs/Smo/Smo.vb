' Stand-in for SMO's Microsoft.SqlServer.Management.Smo: the server, its databases and their
' objects, loaded from the catalog views on first use and scripted from the catalog.
Imports Microsoft.SqlServer.Management.Common

Namespace Smo
    Public Interface IScriptable
        Function Script() As StringCollection
    End Interface

    Public Enum UserDefinedFunctionType
        Unknown
        Scalar
        Table
        Inline
    End Enum

    Public Enum SynonymBaseType
        None
        Table
        View
        SqlStoredProcedure
        SqlScalarFunction
        SqlTableValuedFunction
        SqlInlineTableValuedFunction
        ExtendedStoredProcedure
        ReplicationFilterProcedure
        ClrStoredProcedure
        ClrScalarFunction
        ClrTableValuedFunction
        ClrAggregateFunction
    End Enum

    Public Enum LoginType
        WindowsUser
        WindowsGroup
        SqlLogin
        Certificate
        AsymmetricKey
        ExternalUser
        ExternalGroup
    End Enum

    Public Class Server
        Private ReadOnly _connection As ServerConnection
        Private _databases As SmoCollection(Of Database)
        Private _info As DataRow

        Public Sub New(connection As ServerConnection)
            _connection = connection
        End Sub

        Public ReadOnly Property ConnectionContext As ServerConnection
            Get
                Return _connection
            End Get
        End Property

        ''' <summary>The server instance as connected to.</summary>
        Public ReadOnly Property Name As String
            Get
                Return _connection.ServerInstance
            End Get
        End Property

        Private ReadOnly Property Info As DataRow
            Get
                If _info Is Nothing Then
                    _info = _connection.ExecuteWithResults("SELECT CAST(SERVERPROPERTY('MachineName') AS nvarchar(128)) AS NetName, ISNULL(CAST(SERVERPROPERTY('InstanceName') AS nvarchar(128)), '') AS InstanceName, CAST(SERVERPROPERTY('ProductVersion') AS nvarchar(128)) AS ProductVersion").Tables(0).Rows(0)
                End If
                Return _info
            End Get
        End Property

        Public ReadOnly Property NetName As String
            Get
                Return CStr(Info("NetName"))
            End Get
        End Property

        Public ReadOnly Property InstanceName As String
            Get
                Return CStr(Info("InstanceName"))
            End Get
        End Property

        Public ReadOnly Property VersionMajor As Integer
            Get
                Return CInt(CStr(Info("ProductVersion")).Split("."c)(0))
            End Get
        End Property

        Public ReadOnly Property Databases As SmoCollection(Of Database)
            Get
                If _databases Is Nothing Then
                    _databases = New SmoCollection(Of Database)(
                        Function() Query("SELECT d.name, d.database_id AS id, CAST(CASE WHEN d.database_id <= 4 THEN 1 ELSE 0 END AS bit) AS is_system, d.state_desc, d.source_database_id, d.service_broker_guid FROM sys.databases d ORDER BY d.name", Nothing).
                            Select(Function(r) New Database(Me, CStr(r("name")), r)).ToList())
                End If
                Return _databases
            End Get
        End Property

        ''' <summary>A loading hint in SMO; every property is loaded with its collection here.</summary>
        Public Sub SetDefaultInitFields(type As Type, ParamArray fields As String())
        End Sub

        Friend Function Query(sql As String, database As String, ParamArray args As Object()) As IEnumerable(Of DataRow)
            Dim dt As New DataTable()
            Using cn = _connection.Open(database), cmd As New SqlCommand(sql, cn), da As New SqlDataAdapter(cmd)
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                da.Fill(dt)
            End Using
            Return dt.Rows.Cast(Of DataRow)()
        End Function
    End Class

    Public Class SmoCollection(Of T As SqlSmoObject)
        Implements IEnumerable(Of T)
        Private ReadOnly _loader As Func(Of List(Of T))
        Private _items As List(Of T)

        Friend Sub New(loader As Func(Of List(Of T)))
            _loader = loader
        End Sub

        Private ReadOnly Property Items As List(Of T)
            Get
                If _items Is Nothing Then _items = _loader()
                Return _items
            End Get
        End Property

        Public Sub Refresh()
            _items = Nothing
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>The object of that name (in the dbo schema first, for schema-owned objects), or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As T
            Get
                Dim found = Items.Where(Function(o) String.Equals(o.Name, name, StringComparison.OrdinalIgnoreCase)).ToList()
                ' When no match is in dbo or unschemaed, this stub returns the first match from
                ' any other schema, unlike SMO, whose name-only indexer looks only in the default
                ' schema and otherwise gives Nothing.
                Return If(found.FirstOrDefault(Function(o) o.Schema = "" OrElse String.Equals(o.Schema, "dbo", StringComparison.OrdinalIgnoreCase)), found.FirstOrDefault())
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String, schema As String) As T
            Get
                Return Items.FirstOrDefault(Function(o) String.Equals(o.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(o.Schema, schema, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return Items(index)
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return Item(name) IsNot Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>An object read from one catalog row: name, schema, id and whether it is a system object.</summary>
    Public MustInherit Class SqlSmoObject
        Implements IScriptable
        Public Property Name As String
        Public Property Schema As String = ""
        Public Property IsSystemObject As Boolean
        Friend Id As Integer
        Friend Row As DataRow
        Friend Db As Database

        Friend Overridable Sub Init(db As Database, row As DataRow)
            Me.Db = db
            Me.Row = row
            Name = CStr(row("name"))
            If row.Table.Columns.Contains("schema_name") AndAlso Not IsDBNull(row("schema_name")) Then Schema = CStr(row("schema_name"))
            If row.Table.Columns.Contains("id") AndAlso Not IsDBNull(row("id")) Then Id = CInt(row("id"))
            If row.Table.Columns.Contains("is_system") AndAlso Not IsDBNull(row("is_system")) Then IsSystemObject = CBool(row("is_system"))
        End Sub

        Friend Function Value(column As String) As Object
            If Row Is Nothing OrElse Not Row.Table.Columns.Contains(column) OrElse IsDBNull(Row(column)) Then Return Nothing
            Return Row(column)
        End Function

        Friend ReadOnly Property FullName As String
            Get
                Return If(Schema = "", "", Q(Schema) & ".") & Q(Name)
            End Get
        End Property

        Friend Shared Function Q(name As String) As String
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

        Friend MustOverride Function ScriptLines() As List(Of String)

        ''' <summary>The statements that create the object.</summary>
        Public Function Script() As StringCollection Implements IScriptable.Script
            Dim sc As New StringCollection()
            sc.AddRange(ScriptLines().ToArray())
            Return sc
        End Function
    End Class

    Public Class Database
        Inherits SqlSmoObject
        Private ReadOnly _server As Server

        Public Sub New(server As Server, name As String)
            _server = server
            Me.Name = name
            Db = Me
        End Sub

        Friend Sub New(server As Server, name As String, row As DataRow)
            Me.New(server, name)
            Init(Me, row)
        End Sub

        Public ReadOnly Property Parent As Server
            Get
                Return _server
            End Get
        End Property

        Public ReadOnly Property IsAccessible As Boolean
            Get
                Return CStr(If(Value("state_desc"), "")) = "ONLINE"
            End Get
        End Property

        Public ReadOnly Property IsDatabaseSnapshot As Boolean
            Get
                Return Value("source_database_id") IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property ServiceBrokerGuid As Guid
            Get
                Return CType(If(Value("service_broker_guid"), Guid.Empty), Guid)
            End Get
        End Property

        Public Function ExecuteNonQuery(script As String) As Integer
            Return _server.ConnectionContext.ExecuteNonQuery(script, Name)
        End Function

        Public Function ExecuteWithResults(sql As String) As DataSet
            Return _server.ConnectionContext.ExecuteWithResults(sql, Name)
        End Function

        Friend Function Query(sql As String, ParamArray args As Object()) As IEnumerable(Of DataRow)
            Return _server.Query(sql, Name, args)
        End Function

        Friend Function Load(Of T As {SqlSmoObject, New})(sql As String, ParamArray args As Object()) As List(Of T)
            Return Query(sql, args).Select(
                Function(r)
                    Dim o As New T()
                    o.Init(Me, r)
                    Return o
                End Function).ToList()
        End Function

        Private ReadOnly _collections As New Dictionary(Of String, Object)

        Private Function Collection(Of T As {SqlSmoObject, New})(key As String, sql As String) As SmoCollection(Of T)
            ' A Database made with New and not read from the server is one being created: it holds no objects.
            If Row Is Nothing Then Return New SmoCollection(Of T)(Function() New List(Of T)())
            If Not _collections.ContainsKey(key) Then _collections(key) = New SmoCollection(Of T)(Function() Load(Of T)(sql))
            Return CType(_collections(key), SmoCollection(Of T))
        End Function

        Private Const ModuleColumns As String = "o.name, SCHEMA_NAME(o.schema_id) AS schema_name, o.object_id AS id, o.is_ms_shipped AS is_system, o.type, m.definition"

        Public ReadOnly Property StoredProcedures As SmoCollection(Of StoredProcedure)
            Get
                Return Collection(Of StoredProcedure)("P", "SELECT " & ModuleColumns & " FROM sys.procedures o LEFT JOIN sys.sql_modules m ON m.object_id = o.object_id ORDER BY o.name")
            End Get
        End Property

        Public ReadOnly Property UserDefinedFunctions As SmoCollection(Of UserDefinedFunction)
            Get
                Return Collection(Of UserDefinedFunction)("FN", "SELECT " & ModuleColumns & " FROM sys.objects o LEFT JOIN sys.sql_modules m ON m.object_id = o.object_id WHERE o.type IN ('FN', 'IF', 'TF', 'FS', 'FT') ORDER BY o.name")
            End Get
        End Property

        Public ReadOnly Property Views As SmoCollection(Of View)
            Get
                Return Collection(Of View)("V", "SELECT " & ModuleColumns & " FROM sys.views o LEFT JOIN sys.sql_modules m ON m.object_id = o.object_id ORDER BY o.name")
            End Get
        End Property

        Public ReadOnly Property Tables As SmoCollection(Of Table)
            Get
                Return Collection(Of Table)("U", "SELECT o.name, SCHEMA_NAME(o.schema_id) AS schema_name, o.object_id AS id, o.is_ms_shipped AS is_system FROM sys.tables o ORDER BY o.name")
            End Get
        End Property

        Public ReadOnly Property Triggers As SmoCollection(Of DatabaseDdlTrigger)
            Get
                Return Collection(Of DatabaseDdlTrigger)("TR", "SELECT o.name, o.object_id AS id, o.is_ms_shipped AS is_system, m.definition FROM sys.triggers o LEFT JOIN sys.sql_modules m ON m.object_id = o.object_id WHERE o.parent_class = 0 ORDER BY o.name")
            End Get
        End Property

        Public ReadOnly Property Assemblies As SmoCollection(Of SqlAssembly)
            Get
                Return Collection(Of SqlAssembly)("ASM", "SELECT a.name, a.assembly_id AS id, CAST(CASE WHEN a.assembly_id = 1 THEN 1 ELSE 0 END AS bit) AS is_system, a.permission_set_desc FROM sys.assemblies a ORDER BY a.name")
            End Get
        End Property

        Public ReadOnly Property UserDefinedAggregates As SmoCollection(Of UserDefinedAggregate)
            Get
                Return Collection(Of UserDefinedAggregate)("AF", "SELECT o.name, SCHEMA_NAME(o.schema_id) AS schema_name, o.object_id AS id, o.is_ms_shipped AS is_system FROM sys.objects o WHERE o.type = 'AF' ORDER BY o.name")
            End Get
        End Property

        Public ReadOnly Property Synonyms As SmoCollection(Of Synonym)
            Get
                Return Collection(Of Synonym)("SN", "SELECT o.name, SCHEMA_NAME(o.schema_id) AS schema_name, o.object_id AS id, o.is_ms_shipped AS is_system, o.base_object_name FROM sys.synonyms o ORDER BY o.name")
            End Get
        End Property

        Private Const PrincipalColumns As String = "SELECT p.name, p.principal_id AS id, CAST(CASE WHEN p.principal_id < 5 OR p.is_fixed_role = 1 OR p.name = 'public' THEN 1 ELSE 0 END AS bit) AS is_system, p.type, p.default_schema_name, p.authentication_type_desc, USER_NAME(p.owning_principal_id) AS owner FROM sys.database_principals p"

        Public ReadOnly Property Users As SmoCollection(Of User)
            Get
                Return Collection(Of User)("USERS", PrincipalColumns & " WHERE p.type IN ('S', 'U', 'G', 'C', 'K', 'E', 'X') ORDER BY p.name")
            End Get
        End Property

        Public ReadOnly Property Roles As SmoCollection(Of DatabaseRole)
            Get
                Return Collection(Of DatabaseRole)("ROLES", PrincipalColumns & " WHERE p.type = 'R' ORDER BY p.name")
            End Get
        End Property

        Public ReadOnly Property ApplicationRoles As SmoCollection(Of ApplicationRole)
            Get
                Return Collection(Of ApplicationRole)("APPROLES", PrincipalColumns & " WHERE p.type = 'A' ORDER BY p.name")
            End Get
        End Property

        Public ReadOnly Property Schemas As SmoCollection(Of Schema)
            Get
                Return Collection(Of Schema)("SCHEMAS", "SELECT s.name, s.schema_id AS id, CAST(CASE WHEN s.schema_id < 5 OR s.schema_id >= 16384 THEN 1 ELSE 0 END AS bit) AS is_system, USER_NAME(s.principal_id) AS owner FROM sys.schemas s ORDER BY s.name")
            End Get
        End Property

        Private Const TypeColumns As String = "SELECT t.name, SCHEMA_NAME(t.schema_id) AS schema_name, t.user_type_id AS id, CAST(0 AS bit) AS is_system, b.name AS base_type, t.max_length, t.precision, t.scale, t.is_nullable FROM sys.types t LEFT JOIN sys.types b ON b.user_type_id = t.system_type_id"

        Public ReadOnly Property UserDefinedDataTypes As SmoCollection(Of UserDefinedDataType)
            Get
                Return Collection(Of UserDefinedDataType)("UDDT", TypeColumns & " WHERE t.is_user_defined = 1 AND t.is_table_type = 0 AND t.is_assembly_type = 0 ORDER BY t.name")
            End Get
        End Property

        Public ReadOnly Property UserDefinedTableTypes As SmoCollection(Of UserDefinedTableType)
            Get
                Return Collection(Of UserDefinedTableType)("UDTT", "SELECT t.name, SCHEMA_NAME(t.schema_id) AS schema_name, t.type_table_object_id AS id, CAST(0 AS bit) AS is_system FROM sys.table_types t ORDER BY t.name")
            End Get
        End Property

        Public ReadOnly Property UserDefinedTypes As SmoCollection(Of UserDefinedType)
            Get
                Return Collection(Of UserDefinedType)("UDT", TypeColumns & " WHERE t.is_assembly_type = 1 ORDER BY t.name")
            End Get
        End Property

        Public ReadOnly Property XmlSchemaCollections As SmoCollection(Of XmlSchemaCollection)
            Get
                Return Collection(Of XmlSchemaCollection)("XSC", "SELECT x.name, SCHEMA_NAME(x.schema_id) AS schema_name, x.xml_collection_id AS id, CAST(0 AS bit) AS is_system FROM sys.xml_schema_collections x WHERE x.xml_collection_id > 1 ORDER BY x.name")
            End Get
        End Property

        Friend Overrides Function ScriptLines() As List(Of String)
            ' This stub scripts only the bare CREATE DATABASE with the name, unlike SMO, which
            ' also scripts the data and log file specifications, collation and database options.
            Return New List(Of String) From {"CREATE DATABASE " & Q(Name)}
        End Function
    End Class

    ' ------------------------------------------------------------------ modules
    Public MustInherit Class ModuleObject
        Inherits SqlSmoObject
        Public ReadOnly Property IsEncrypted As Boolean
            Get
                Return Value("definition") Is Nothing
            End Get
        End Property

        Friend Overrides Function ScriptLines() As List(Of String)
            If IsEncrypted Then Throw New InvalidOperationException("The object " & FullName & " is encrypted and cannot be scripted.")
            ' This stub always emits SET ANSI_NULLS ON and SET QUOTED_IDENTIFIER ON, unlike SMO,
            ' which scripts each setting as the module was created (OFF where it was created with
            ' OFF).
            Return New List(Of String) From {"SET ANSI_NULLS ON", "SET QUOTED_IDENTIFIER ON", CStr(Value("definition"))}
        End Function
    End Class

    Public Class StoredProcedure
        Inherits ModuleObject
    End Class

    Public Class DatabaseDdlTrigger
        Inherits ModuleObject
    End Class

    Public Class Trigger
        Inherits ModuleObject
    End Class

    Public Class UserDefinedFunction
        Inherits ModuleObject
        Public ReadOnly Property FunctionType As UserDefinedFunctionType
            Get
                Select Case CStr(Value("type")).Trim()
                    Case "FN", "FS" : Return UserDefinedFunctionType.Scalar
                    Case "IF" : Return UserDefinedFunctionType.Inline
                    Case Else : Return UserDefinedFunctionType.Table
                End Select
            End Get
        End Property
    End Class

    ''' <summary>A table or view: its triggers and indexes.</summary>
    Public MustInherit Class TableViewBase
        Inherits ModuleObject
        Private _triggers As SmoCollection(Of Trigger)
        Private _indexes As SmoCollection(Of Index)

        Public ReadOnly Property Triggers As SmoCollection(Of Trigger)
            Get
                If _triggers Is Nothing Then _triggers = New SmoCollection(Of Trigger)(Function() Db.Load(Of Trigger)("SELECT o.name, SCHEMA_NAME(p.schema_id) AS schema_name, o.object_id AS id, o.is_ms_shipped AS is_system, m.definition FROM sys.triggers o JOIN sys.objects p ON p.object_id = o.parent_id LEFT JOIN sys.sql_modules m ON m.object_id = o.object_id WHERE o.parent_id = @p0 ORDER BY o.name", Id))
                Return _triggers
            End Get
        End Property

        Public ReadOnly Property Indexes As SmoCollection(Of Index)
            Get
                If _indexes Is Nothing Then
                    _indexes = New SmoCollection(Of Index)(
                        Function()
                            Dim list = Db.Load(Of Index)("SELECT i.name, i.index_id AS id, CAST(0 AS bit) AS is_system, i.is_unique, i.is_primary_key, i.type_desc FROM sys.indexes i WHERE i.object_id = @p0 AND i.index_id > 0 ORDER BY i.name", Id)
                            For Each i In list
                                i.Owner = Me
                            Next
                            Return list
                        End Function)
                End If
                Return _indexes
            End Get
        End Property
    End Class

    Public Class View
        Inherits TableViewBase
    End Class

    Public Class Table
        Inherits TableViewBase

        Friend Overrides Function ScriptLines() As List(Of String)
            Dim lines As New List(Of String) From {"SET ANSI_NULLS ON", "SET QUOTED_IDENTIFIER ON"}
            Dim sb As New StringBuilder("CREATE TABLE " & FullName & "(" & vbCrLf)
            Dim parts As New List(Of String)
            For Each c In Db.Query("SELECT c.name, ty.name AS type_name, ty.is_user_defined, SCHEMA_NAME(ty.schema_id) AS type_schema, c.max_length, c.precision, c.scale, c.is_nullable, c.is_identity, ic.seed_value, ic.increment_value FROM sys.columns c JOIN sys.types ty ON ty.user_type_id = c.user_type_id LEFT JOIN sys.identity_columns ic ON ic.object_id = c.object_id AND ic.column_id = c.column_id WHERE c.object_id = @p0 ORDER BY c.column_id", Id)
                Dim def = vbTab & Q(CStr(c("name"))) & " " & TypeText(c)
                If CBool(c("is_identity")) Then def &= " IDENTITY(" & c("seed_value").ToString() & "," & c("increment_value").ToString() & ")"
                def &= If(CBool(c("is_nullable")), " NULL", " NOT NULL")
                parts.Add(def)
            Next
            ' Every primary key column is scripted ASC in this stub, whatever its sort order,
            ' unlike SMO, which writes DESC for a descending key column.
            Dim pk = Db.Query("SELECT kc.name, i.type_desc, c.name AS column_name FROM sys.key_constraints kc JOIN sys.indexes i ON i.object_id = kc.parent_object_id AND i.index_id = kc.unique_index_id JOIN sys.index_columns ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id WHERE kc.parent_object_id = @p0 AND kc.type = 'PK' ORDER BY ic.key_ordinal", Id).ToList()
            If pk.Count > 0 Then
                parts.Add(" CONSTRAINT " & Q(CStr(pk(0)("name"))) & " PRIMARY KEY " & CStr(pk(0)("type_desc")) & " " & vbCrLf & "(" & vbCrLf &
                          String.Join("," & vbCrLf, pk.Select(Function(r) vbTab & Q(CStr(r("column_name"))) & " ASC")) & vbCrLf & ")")
            End If
            ' The table is always placed ON [PRIMARY] in this stub, unlike SMO, which scripts the
            ' filegroup or partition scheme the table actually lives on. Foreign keys, check
            ' constraints and computed column formulas are not scripted here.
            sb.Append(String.Join("," & vbCrLf, parts)).Append(vbCrLf & ") ON [PRIMARY]")
            lines.Add(sb.ToString())
            For Each d In Db.Query("SELECT dc.name, c.name AS column_name, dc.definition FROM sys.default_constraints dc JOIN sys.columns c ON c.object_id = dc.parent_object_id AND c.column_id = dc.parent_column_id WHERE dc.parent_object_id = @p0", Id)
                lines.Add("ALTER TABLE " & FullName & " ADD  CONSTRAINT " & Q(CStr(d("name"))) & "  DEFAULT " & CStr(d("definition")) & " FOR " & Q(CStr(d("column_name"))))
            Next
            Return lines
        End Function

        ''' <summary>A column's type as SMO scripts it, e.g. [nvarchar](50).</summary>
        Friend Shared Function TypeText(c As DataRow) As String
            Dim name = CStr(c("type_name"))
            If CBool(c("is_user_defined")) Then Return Q(CStr(c("type_schema"))) & "." & Q(name)
            Dim len = CInt(c("max_length"))
            ' Only the listed length and precision types get arguments in this stub, so datetime2,
            ' time and datetimeoffset come out without their fractional-seconds scale, unlike SMO,
            ' which scripts e.g. [datetime2](7).
            Select Case name
                Case "nvarchar", "nchar" : Return Q(name) & "(" & If(len = -1, "max", (len \ 2).ToString()) & ")"
                Case "varchar", "char", "varbinary", "binary" : Return Q(name) & "(" & If(len = -1, "max", len.ToString()) & ")"
                Case "decimal", "numeric" : Return Q(name) & "(" & c("precision").ToString() & ", " & c("scale").ToString() & ")"
                Case Else : Return Q(name)
            End Select
        End Function
    End Class

    Public Class Index
        Inherits SqlSmoObject
        Friend Owner As TableViewBase

        Friend Overrides Function ScriptLines() As List(Of String)
            ' Key columns are always scripted ASC, and included columns, filters and index options
            ' are left out in this stub, unlike SMO, which scripts DESC keys, the INCLUDE list and
            ' the WITH options.
            Dim cols = Db.Query("SELECT c.name FROM sys.index_columns ic JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id WHERE ic.object_id = @p0 AND ic.index_id = @p1 ORDER BY ic.key_ordinal", Owner.Id, Id).Select(Function(r) vbTab & Q(CStr(r("name"))) & " ASC")
            Dim colList = "(" & vbCrLf & String.Join("," & vbCrLf, cols) & vbCrLf & ")"
            If CBool(Value("is_primary_key")) Then
                Return New List(Of String) From {"ALTER TABLE " & Owner.FullName & " ADD  CONSTRAINT " & Q(Name) & " PRIMARY KEY " & CStr(Value("type_desc")) & " " & vbCrLf & colList}
            End If
            Return New List(Of String) From {"CREATE " & If(CBool(Value("is_unique")), "UNIQUE ", "") & CStr(Value("type_desc")) & " INDEX " & Q(Name) & " ON " & Owner.FullName & vbCrLf & colList}
        End Function
    End Class

    ' ------------------------------------------------------------------ other objects
    Public Class Synonym
        Inherits SqlSmoObject

        Private ReadOnly Property BaseParts As List(Of String)
            Get
                Dim parts = Regex.Matches(CStr(Value("base_object_name")), "\[((?:[^\]]|\]\])*)\]|([^.\[\]]+)").Cast(Of Match)().
                    Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value.Replace("]]", "]"), m.Groups(2).Value)).ToList()
                While parts.Count < 4
                    parts.Insert(0, "")
                End While
                Return parts
            End Get
        End Property

        Public ReadOnly Property BaseServer As String
            Get
                Return BaseParts(0)
            End Get
        End Property
        Public ReadOnly Property BaseDatabase As String
            Get
                Return BaseParts(1)
            End Get
        End Property
        Public ReadOnly Property BaseSchema As String
            Get
                Return BaseParts(2)
            End Get
        End Property
        Public ReadOnly Property BaseObject As String
            Get
                Return BaseParts(3)
            End Get
        End Property

        ''' <summary>The kind of the object the synonym names, looked up in its database; None when it cannot be found.</summary>
        Public ReadOnly Property BaseType As SynonymBaseType
            Get
                If BaseServer <> "" Then Return SynonymBaseType.None
                Dim dbName = If(BaseDatabase = "", Db.Name, BaseDatabase)
                Dim rows = Db.Parent.Query("SELECT o.type FROM sys.objects o WHERE o.object_id = OBJECT_ID(@p0)", dbName, Q(If(BaseSchema = "", "dbo", BaseSchema)) & "." & Q(BaseObject)).ToList()
                If rows.Count = 0 Then Return SynonymBaseType.None
                Select Case CStr(rows(0)("type")).Trim()
                    Case "U" : Return SynonymBaseType.Table
                    Case "V" : Return SynonymBaseType.View
                    Case "P" : Return SynonymBaseType.SqlStoredProcedure
                    Case "FN" : Return SynonymBaseType.SqlScalarFunction
                    Case "TF" : Return SynonymBaseType.SqlTableValuedFunction
                    Case "IF" : Return SynonymBaseType.SqlInlineTableValuedFunction
                    Case "X" : Return SynonymBaseType.ExtendedStoredProcedure
                    Case "RF" : Return SynonymBaseType.ReplicationFilterProcedure
                    Case "PC" : Return SynonymBaseType.ClrStoredProcedure
                    Case "FS" : Return SynonymBaseType.ClrScalarFunction
                    Case "FT" : Return SynonymBaseType.ClrTableValuedFunction
                    Case "AF" : Return SynonymBaseType.ClrAggregateFunction
                    Case Else : Return SynonymBaseType.None
                End Select
            End Get
        End Property

        Friend Overrides Function ScriptLines() As List(Of String)
            Return New List(Of String) From {"CREATE SYNONYM " & FullName & " FOR " & CStr(Value("base_object_name"))}
        End Function
    End Class

    Public Class SqlAssembly
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Dim bits = Db.Query("SELECT f.content FROM sys.assembly_files f WHERE f.assembly_id = @p0 AND f.file_id = 1", Id).Select(Function(r) CType(r("content"), Byte())).FirstOrDefault()
            ' The owner is always scripted as [dbo] and only file 1 of the assembly is included in
            ' this stub, unlike SMO, which scripts the assembly's actual owner.
            Return New List(Of String) From {"CREATE ASSEMBLY " & Q(Name) & vbCrLf & "AUTHORIZATION [dbo]" & vbCrLf & "FROM 0x" & If(bits Is Nothing, "", BitConverter.ToString(bits).Replace("-", "")) & vbCrLf &
                                             "WITH PERMISSION_SET = " & CStr(If(Value("permission_set_desc"), "SAFE_ACCESS")).Replace("_ACCESS", "")}
        End Function
    End Class

    Public Class UserDefinedAggregate
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            ' The EXTERNAL NAME is just the aggregate's own name, and no parameters or RETURNS
            ' clause are scripted in this stub. SMO scripts the parameter list, the return type
            ' and EXTERNAL NAME as the assembly and class.
            Return New List(Of String) From {"CREATE AGGREGATE " & FullName & " EXTERNAL NAME " & Q(Name)}
        End Function
    End Class

    Public Class User
        Inherits SqlSmoObject
        Public ReadOnly Property LoginType As LoginType
            Get
                Select Case CStr(Value("type")).Trim()
                    Case "U" : Return LoginType.WindowsUser
                    Case "G" : Return LoginType.WindowsGroup
                    Case "C" : Return LoginType.Certificate
                    Case "K" : Return LoginType.AsymmetricKey
                    Case "E" : Return LoginType.ExternalUser
                    Case "X" : Return LoginType.ExternalGroup
                    Case Else : Return LoginType.SqlLogin
                End Select
            End Get
        End Property

        Friend Overrides Function ScriptLines() As List(Of String)
            Dim withoutLogin = CStr(If(Value("authentication_type_desc"), "")) = "NONE"
            ' The login is scripted with the user's own name in this stub, unlike SMO, which
            ' scripts the login the user is actually mapped to, and that can have another name.
            Return New List(Of String) From {"CREATE USER " & Q(Name) & If(withoutLogin, " WITHOUT LOGIN", " FOR LOGIN " & Q(Name)) &
                                             If(Value("default_schema_name") Is Nothing, "", " WITH DEFAULT_SCHEMA=" & Q(CStr(Value("default_schema_name"))))}
        End Function
    End Class

    Public Class DatabaseRole
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Return New List(Of String) From {"CREATE ROLE " & Q(Name) & If(Value("owner") Is Nothing, "", " AUTHORIZATION " & Q(CStr(Value("owner"))))}
        End Function
    End Class

    Public Class ApplicationRole
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Return New List(Of String) From {"CREATE APPLICATION ROLE " & Q(Name) & " WITH DEFAULT_SCHEMA = " & Q(CStr(If(Value("default_schema_name"), "dbo"))) & ", PASSWORD = N'" & Guid.NewGuid().ToString("N") & "'"}
        End Function
    End Class

    Public Class Schema
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Return New List(Of String) From {"CREATE SCHEMA " & Q(Name) & If(Value("owner") Is Nothing, "", " AUTHORIZATION " & Q(CStr(Value("owner"))))}
        End Function
    End Class

    Public Class UserDefinedDataType
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Dim base = Table.TypeText(MakeTypeRow())
            Return New List(Of String) From {"CREATE TYPE " & FullName & " FROM " & base & If(CBool(Value("is_nullable")), " NULL", " NOT NULL")}
        End Function

        Private Function MakeTypeRow() As DataRow
            Dim t As New DataTable()
            For Each c In {"type_name", "is_user_defined", "max_length", "precision", "scale"}
                t.Columns.Add(c)
            Next
            Return t.Rows.Add(Value("base_type"), False, Value("max_length"), Value("precision"), Value("scale"))
        End Function
    End Class

    Public Class UserDefinedTableType
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Dim cols = Db.Query("SELECT c.name, ty.name AS type_name, ty.is_user_defined, SCHEMA_NAME(ty.schema_id) AS type_schema, c.max_length, c.precision, c.scale, c.is_nullable FROM sys.columns c JOIN sys.types ty ON ty.user_type_id = c.user_type_id WHERE c.object_id = @p0 ORDER BY c.column_id", Id).
                Select(Function(c) vbTab & Q(CStr(c("name"))) & " " & Table.TypeText(c) & If(CBool(c("is_nullable")), " NULL", " NOT NULL"))
            Return New List(Of String) From {"CREATE TYPE " & FullName & " AS TABLE(" & vbCrLf & String.Join("," & vbCrLf, cols) & vbCrLf & ")"}
        End Function
    End Class

    Public Class UserDefinedType
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            ' The EXTERNAL NAME is just the type's own name in this stub, unlike SMO, which
            ' scripts it as the assembly name and the class name.
            Return New List(Of String) From {"CREATE TYPE " & FullName & vbCrLf & "EXTERNAL NAME " & Q(Name)}
        End Function
    End Class

    Public Class XmlSchemaCollection
        Inherits SqlSmoObject
        Friend Overrides Function ScriptLines() As List(Of String)
            Dim text = Db.Query("SELECT CAST(XML_SCHEMA_NAMESPACE(@p0, @p1) AS nvarchar(max)) AS text", Schema, Name).Select(Function(r) CStr(r("text"))).FirstOrDefault()
            Return New List(Of String) From {"CREATE XML SCHEMA COLLECTION " & FullName & " AS N'" & If(text, "").Replace("'", "''") & "'"}
        End Function
    End Class
End Namespace
