' Stand-in for SQL Server: what the server holds in memory: databases, their schemas, objects,
' principals and other catalog items, table and queue rows, and the sessions.

Public Class DbObject
    Public Kind As String
    Public TypeCode As String = ""
    Public Id As Integer
    Public Name As String
    Public SchemaId As Integer
    Public ParentId As Integer
    Public Created As DateTime = DateTime.Now
    Public Modified As DateTime = DateTime.Now
    Public Definition As String
    Public Columns As New List(Of ColumnInfo)
    Public Rows As New List(Of Object())
    Public IdentityCurrent As Long?
    Public Items As New List(Of String)
    Public Opt As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Disabled As Boolean
    Public Db As Database
    Public Parsed As DdlStmt
    Public Activating As Boolean

    Public Function OptText(key As String) As String
        Dim v As Object = Nothing
        If Opt.TryGetValue(key, v) AndAlso v IsNot Nothing Then Return v.ToString()
        Return Nothing
    End Function
End Class

Public Class Database
    Public Name As String
    Public Id As Integer
    Public BrokerGuid As Guid = Guid.NewGuid()
    Public BrokerEnabled As Boolean = True
    Public Created As DateTime = DateTime.Now
    Public Collation As String = "SQL_Latin1_General_CP1_CI_AS"
    Public ReadCommittedSnapshot As Boolean
    Public Recovery As String = "FULL"
    Public IsSystem As Boolean
    ''' <summary>Schemas, principals, types, assemblies, XML schema collections, services,
    ''' event notifications and indexes: the catalog items that are not in sys.objects.</summary>
    Public Items As New List(Of DbObject)
    Public Objects As New List(Of DbObject)
    Private _nextPrincipal As Integer = 5

    Public Sub New(name As String, id As Integer)
        Me.Name = name
        Me.Id = id
        AddItem("SCHEMA", "dbo", 1, 0).Opt("OWNER") = 1
        AddItem("SCHEMA", "guest", 2, 0).Opt("OWNER") = 2
        AddItem("SCHEMA", "INFORMATION_SCHEMA", 3, 0).Opt("OWNER") = 3
        AddItem("SCHEMA", "sys", 4, 0).Opt("OWNER") = 4
        AddItem("USER", "dbo", 1, 0).Opt("TYPE") = "S"
        AddItem("USER", "guest", 2, 0).Opt("TYPE") = "S"
        AddItem("USER", "INFORMATION_SCHEMA", 3, 0).Opt("TYPE") = "S"
        AddItem("USER", "sys", 4, 0).Opt("TYPE") = "S"
        AddItem("ROLE", "public", 0, 0)
        ' Fixed roles get ids from 16384 up, as in SQL Server, but unlike SQL Server no schema of
        ' the same name is created for each fixed role.
        For Each r In {"db_owner", "db_accessadmin", "db_securityadmin", "db_ddladmin", "db_backupoperator", "db_datareader", "db_datawriter", "db_denydatareader", "db_denydatawriter"}
            AddItem("ROLE", r, 16384 + Items.Where(Function(i) i.Kind = "ROLE").Count() - 1, 0).Opt("FIXED") = True
        Next
        _nextPrincipal = 5
    End Sub

    Public Function AddItem(kind As String, name As String, id As Integer, schemaId As Integer) As DbObject
        Dim o As New DbObject With {.Kind = kind, .Name = name, .Id = id, .SchemaId = schemaId, .Db = Me}
        Items.Add(o)
        Return o
    End Function

    Public Function NextPrincipalId() As Integer
        _nextPrincipal += 1
        Return _nextPrincipal
    End Function

    Public Function Item(kind As String, name As String) As DbObject
        ' Here and in FindObject, names always match without regard to case, whatever Collation
        ' holds, whereas in SQL Server a case-sensitive database collation makes names that differ
        ' only in case distinct.
        Return Items.FirstOrDefault(Function(i) i.Kind = kind AndAlso String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function SchemaByName(name As String) As DbObject
        Return Item("SCHEMA", name)
    End Function

    Public Function SchemaName(id As Integer) As String
        Dim s = Items.FirstOrDefault(Function(i) i.Kind = "SCHEMA" AndAlso i.Id = id)
        Return If(s Is Nothing, Nothing, s.Name)
    End Function

    Public Function PrincipalName(id As Integer) As String
        Dim p = Items.FirstOrDefault(Function(i) (i.Kind = "USER" OrElse i.Kind = "ROLE" OrElse i.Kind = "APPLICATION ROLE") AndAlso i.Id = id)
        Return If(p Is Nothing, Nothing, p.Name)
    End Function

    Public Function FindObject(schemaId As Integer, name As String) As DbObject
        Return Objects.FirstOrDefault(Function(o) o.SchemaId = schemaId AndAlso String.Equals(o.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function ObjectById(id As Integer) As DbObject
        Return Objects.FirstOrDefault(Function(o) o.Id = id)
    End Function
End Class

Public Class Session
    Public Id As Integer
    Public Login As String
    Public Database As Database
    Public TranCount As Integer
    Public Undo As New List(Of Action)
    Public LastTranCommitted As Boolean
    Public Options As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public RowCount As Long
    Public LastIdentity As Object
    Public LastError As Integer
    Public IsActivation As Boolean
    Public Engine As Engine

    Public Sub Reset(database As String)
        SyncLock Engine.Lock
            If TranCount > 0 Then Engine.Rollback(Me)
            Options.Clear()
            Dim db = Engine.FindDatabase(database)
            If db IsNot Nothing Then Me.Database = db
        End SyncLock
    End Sub

    Public Sub Log(undoAction As Action)
        If TranCount > 0 Then Undo.Add(undoAction)
    End Sub
End Class

Public Class ReturnSignal
    Inherits Exception
    Public Value As Object
End Class

Public Class LoopSignal
    Inherits Exception
    Public IsBreak As Boolean
End Class
