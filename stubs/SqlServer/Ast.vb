' Stand-in for SQL Server: the parsed form of T-SQL statements and expressions, and the evaluation
' of expressions against a row scope.

Public Class ObjName
    Public Parts As New List(Of String)
    Public ReadOnly Property Name As String
        Get
            Return If(Parts.Count > 0, Parts(Parts.Count - 1), "")
        End Get
    End Property
    Public ReadOnly Property Schema As String
        Get
            Return If(Parts.Count > 1, Parts(Parts.Count - 2), "")
        End Get
    End Property
    Public ReadOnly Property Db As String
        Get
            Return If(Parts.Count > 2, Parts(Parts.Count - 3), "")
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return String.Join(".", Parts)
    End Function
End Class

Public Class Variable
    Public Type As SqlType
    Public Value As Object
End Class

Public Class RowScope
    Public Cols As List(Of ColumnInfo)
    Public Values As Object()
    Public Parent As RowScope
    Public Group As List(Of Object())
    Public Window As Dictionary(Of Expr, Object)
End Class

''' <summary>What an expression or statement runs in: the session, the variables of its batch or
''' procedure, the current row and where results go.</summary>
Public Class Ctx
    Public Engine As Engine
    Public Session As Session
    Public Vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Public Scope As RowScope
    Public Sink As IResultSink
    Public InProc As Boolean
    Public ProcName As String = ""
    Public EventData As XmlValue
    Public ErrorInfo As SqlError
    Public Function WithScope(s As RowScope) As Ctx
        Dim c As Ctx = CType(MemberwiseClone(), Ctx)
        c.Scope = s
        Return c
    End Function
End Class

Public MustInherit Class Expr
    Public MustOverride Function Eval(ctx As Ctx) As Object
    Public Overridable Function Children() As IEnumerable(Of Expr)
        Return New Expr() {}
    End Function
End Class

Public Class LiteralExpr
    Inherits Expr
    Public Value As Object
    Public Overrides Function Eval(ctx As Ctx) As Object
        Return Value
    End Function
End Class

Public Class VarExpr
    Inherits Expr
    Public Name As String
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v As Variable = Nothing
        If ctx.Vars.TryGetValue(Name, v) Then Return v.Value
        Throw New SqlError(137, 15, "Must declare the scalar variable """ & Name & """.")
    End Function
End Class

Public Class ColumnRef
    Inherits Expr
    Public Parts As New List(Of String)

    Public Function Resolve(scope As RowScope, ByRef index As Integer) As RowScope
        Dim name As String = Parts(Parts.Count - 1)
        Dim qualifier As String = If(Parts.Count > 1, Parts(Parts.Count - 2), Nothing)
        Dim s As RowScope = scope
        While s IsNot Nothing
            If s.Cols IsNot Nothing Then
                For i As Integer = 0 To s.Cols.Count - 1
                    Dim c = s.Cols(i)
                    ' The first matching column in the innermost scope wins, so a name shared by
                    ' two tables of the same FROM binds to the earlier one here, while SQL Server
                    ' rejects it as ambiguous with error 209.
                    If String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso
                       (qualifier Is Nothing OrElse String.Equals(c.Table, qualifier, StringComparison.OrdinalIgnoreCase)) Then
                        index = i
                        Return s
                    End If
                Next
            End If
            s = s.Parent
        End While
        Return Nothing
    End Function

    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim i As Integer
        Dim s As RowScope = Resolve(ctx.Scope, i)
        If s Is Nothing Then
            If Parts.Count > 1 Then Throw New SqlError(4104, 16, "The multi-part identifier """ & String.Join(".", Parts) & """ could not be bound.")
            Throw New SqlError(207, 16, "Invalid column name '" & Parts(0) & "'.")
        End If
        Return s.Values(i)
    End Function
End Class

Public Class UnaryExpr
    Inherits Expr
    Public Op As String
    Public Operand As Expr
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v = Operand.Eval(ctx)
        Select Case Op
            Case "NOT" : If v Is Nothing Then Return Nothing Else Return Not CBool(v)
            Case "-" : Return Arith("-", 0, v)
            Case "~" : If v Is Nothing Then Return Nothing Else Return Not CLng(ToNumber(v, True))
            Case Else : Return v
        End Select
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Operand}
    End Function
End Class

Public Class BinaryExpr
    Inherits Expr
    Public Op As String
    Public Left As Expr, Right As Expr
    Public Overrides Function Eval(ctx As Ctx) As Object
        Select Case Op
            Case "AND"
                Dim a = Left.Eval(ctx)
                If a IsNot Nothing AndAlso Not CBool(a) Then Return False
                Dim b = Right.Eval(ctx)
                If b IsNot Nothing AndAlso Not CBool(b) Then Return False
                If a Is Nothing OrElse b Is Nothing Then Return Nothing
                Return True
            Case "OR"
                Dim a = Left.Eval(ctx)
                If a IsNot Nothing AndAlso CBool(a) Then Return True
                Dim b = Right.Eval(ctx)
                If b IsNot Nothing AndAlso CBool(b) Then Return True
                If a Is Nothing OrElse b Is Nothing Then Return Nothing
                Return False
        End Select
        Dim l = Left.Eval(ctx), r = Right.Eval(ctx)
        Select Case Op
            Case "=", "<>", "!=", "<", ">", "<=", ">=", "!<", "!>"
                If l Is Nothing OrElse r Is Nothing Then Return Nothing
                Dim c As Integer = Compare(l, r)
                Select Case Op
                    Case "=" : Return c = 0
                    Case "<>", "!=" : Return c <> 0
                    Case "<", "!>" : Return If(Op = "<", c < 0, c <= 0)
                    Case ">", "!<" : Return If(Op = ">", c > 0, c >= 0)
                    Case "<=" : Return c <= 0
                    Case Else : Return c >= 0
                End Select
            Case Else
                Return Arith(Op, l, r)
        End Select
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Left, Right}
    End Function
End Class

Public Class IsNullExpr
    Inherits Expr
    Public Operand As Expr
    Public Negate As Boolean
    Public Overrides Function Eval(ctx As Ctx) As Object
        Return (Operand.Eval(ctx) Is Nothing) <> Negate
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Operand}
    End Function
End Class

Public Class LikeExpr
    Inherits Expr
    Public Operand As Expr, Pattern As Expr
    Public Negate As Boolean
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v = Operand.Eval(ctx), p = Pattern.Eval(ctx)
        If v Is Nothing OrElse p Is Nothing Then Return Nothing
        Return Values.SqlLike(ToText(v), ToText(p)) <> Negate
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Operand, Pattern}
    End Function
End Class

Public Class BetweenExpr
    Inherits Expr
    Public Operand As Expr, Low As Expr, High As Expr
    Public Negate As Boolean
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v = Operand.Eval(ctx), a = Low.Eval(ctx), b = High.Eval(ctx)
        If v Is Nothing OrElse a Is Nothing OrElse b Is Nothing Then Return Nothing
        Return (Compare(v, a) >= 0 AndAlso Compare(v, b) <= 0) <> Negate
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Operand, Low, High}
    End Function
End Class

Public Class InExpr
    Inherits Expr
    Public Operand As Expr
    Public List As List(Of Expr)
    Public Query As Query
    Public Negate As Boolean
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v = Operand.Eval(ctx)
        If v Is Nothing Then Return Nothing
        Dim candidates As IEnumerable(Of Object)
        If Query IsNot Nothing Then
            candidates = ctx.Engine.RunQuery(Query, ctx).Rows.Select(Function(r) r(0))
        Else
            candidates = List.Select(Function(e) e.Eval(ctx))
        End If
        Dim sawNull As Boolean = False
        For Each c In candidates
            If c Is Nothing Then sawNull = True : Continue For
            If Compare(v, c) = 0 Then Return Not Negate
        Next
        If sawNull Then Return Nothing
        Return Negate
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return If(List, New List(Of Expr)).Concat({Operand})
    End Function
End Class

Public Class ExistsExpr
    Inherits Expr
    Public Query As Query
    Public Overrides Function Eval(ctx As Ctx) As Object
        Return ctx.Engine.RunQuery(Query, ctx).Rows.Count > 0
    End Function
End Class

Public Class SubqueryExpr
    Inherits Expr
    Public Query As Query
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim rs = ctx.Engine.RunQuery(Query, ctx)
        If rs.Rows.Count > 1 Then Throw New SqlError(512, 16, "Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression.")
        If rs.Rows.Count = 0 Then Return Nothing
        Return rs.Rows(0)(0)
    End Function
End Class

Public Class CaseExpr
    Inherits Expr
    Public Operand As Expr
    Public Whens As New List(Of Expr), Thens As New List(Of Expr)
    Public ElseExpr As Expr
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v = If(Operand Is Nothing, Nothing, Operand.Eval(ctx))
        For i As Integer = 0 To Whens.Count - 1
            Dim w = Whens(i).Eval(ctx)
            If Operand Is Nothing Then
                If Truthy(w) Then Return Thens(i).Eval(ctx)
            ElseIf v IsNot Nothing AndAlso w IsNot Nothing AndAlso Compare(v, w) = 0 Then
                Return Thens(i).Eval(ctx)
            End If
        Next
        Return If(ElseExpr Is Nothing, Nothing, ElseExpr.Eval(ctx))
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Dim l As New List(Of Expr)(Whens.Concat(Thens))
        If Operand IsNot Nothing Then l.Add(Operand)
        If ElseExpr IsNot Nothing Then l.Add(ElseExpr)
        Return l
    End Function
End Class

Public Class CastExpr
    Inherits Expr
    Public Operand As Expr
    Public Type As SqlType
    Public Style As Expr
    Public IsTry As Boolean
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim style As Integer = If(Me.Style Is Nothing, 0, CInt(ToNumber(Me.Style.Eval(ctx), True)))
        Try
            Return ConvertTo(Operand.Eval(ctx), Type, style)
        Catch ex As SqlError When IsTry
            Return Nothing
        End Try
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Operand}
    End Function
End Class

Public Class FuncExpr
    Inherits Expr
    Public Name As String
    Public Schema As String
    Public Args As New List(Of Expr)
    Public Star As Boolean
    Public Distinct As Boolean
    Public PartitionBy As List(Of Expr)
    Public OverOrder As List(Of OrderItem)

    Public ReadOnly Property IsAggregate As Boolean
        Get
            ' Only these six names are aggregates here; STDEV, VAR, STRING_AGG, SQL Server's other
            ' built-in aggregates and any schema-qualified user-defined aggregate are evaluated
            ' through Functions.Call instead of over the group.
            Return Schema Is Nothing AndAlso OverOrder Is Nothing AndAlso PartitionBy Is Nothing AndAlso
                   {"COUNT", "COUNT_BIG", "SUM", "MIN", "MAX", "AVG"}.Contains(Name.ToUpperInvariant())
        End Get
    End Property

    Public ReadOnly Property IsWindow As Boolean
        Get
            Return OverOrder IsNot Nothing OrElse PartitionBy IsNot Nothing
        End Get
    End Property

    Public Overrides Function Eval(ctx As Ctx) As Object
        If IsWindow Then
            Dim s = ctx.Scope
            While s IsNot Nothing
                If s.Window IsNot Nothing AndAlso s.Window.ContainsKey(Me) Then Return s.Window(Me)
                s = s.Parent
            End While
            Throw New SqlError(4108, 16, "Windowed functions can only appear in the SELECT or ORDER BY clauses.")
        End If
        If IsAggregate Then Return Aggregate(ctx)
        Return Functions.Call(Me, ctx)
    End Function

    Private Function Aggregate(ctx As Ctx) As Object
        Dim scope = ctx.Scope
        While scope IsNot Nothing AndAlso scope.Group Is Nothing
            scope = scope.Parent
        End While
        If scope Is Nothing Then Throw New SqlError(147, 15, "An aggregate may not appear here.")
        Dim vals As New List(Of Object)
        For Each r In scope.Group
            If Star Then vals.Add(1) : Continue For
            Dim rowScope As New RowScope With {.Cols = scope.Cols, .Values = r, .Parent = scope.Parent}
            Dim v = Args(0).Eval(ctx.WithScope(rowScope))
            ' NULL arguments are dropped without a message; SQL Server, with ANSI_WARNINGS on,
            ' also reports warning 8153 that a null value was eliminated by an aggregate.
            If v IsNot Nothing Then vals.Add(v)
        Next
        If Distinct Then
            Dim d As New List(Of Object)
            For Each v In vals
                If Not d.Any(Function(x) Compare(x, v) = 0) Then d.Add(v)
            Next
            vals = d
        End If
        Select Case Name.ToUpperInvariant()
            Case "COUNT" : Return vals.Count
            Case "COUNT_BIG" : Return CLng(vals.Count)
            Case "MIN", "MAX"
                If vals.Count = 0 Then Return Nothing
                Dim best = vals(0)
                For Each v In vals
                    Dim c = Compare(v, best)
                    If (Name.ToUpperInvariant() = "MIN" AndAlso c < 0) OrElse (Name.ToUpperInvariant() = "MAX" AndAlso c > 0) Then best = v
                Next
                Return best
            Case Else
                If vals.Count = 0 Then Return Nothing
                Dim sum As Object = 0
                For Each v In vals
                    sum = Arith("+", sum, v)
                Next
                If Name.ToUpperInvariant() = "AVG" Then Return Arith("/", sum, vals.Count)
                Return sum
        End Select
    End Function

    Public Overrides Function Children() As IEnumerable(Of Expr)
        If IsWindow Then Return New Expr() {}
        Return Args
    End Function
End Class

''' <summary>An xml data type method: expr.value('xpath', 'type'), .query, .exist.</summary>
Public Class XmlMethodExpr
    Inherits Expr
    Public Target As Expr
    Public Method As String
    Public Args As New List(Of Expr)
    Public Overrides Function Eval(ctx As Ctx) As Object
        Dim v = Target.Eval(ctx)
        If v Is Nothing Then Return Nothing
        Dim x As XmlValue = CType(ConvertTo(v, SqlType.Parse("xml")), XmlValue)
        Dim path As String = ToText(Args(0).Eval(ctx))
        Dim nodes = x.SelectNodes(path)
        Select Case Method.ToLowerInvariant()
            Case "value"
                If nodes.Count = 0 Then Return Nothing
                ' The first matching node is used even when the path matches several; SQL Server's
                ' value() method rejects a path that is not statically a singleton, such as one
                ' not written as '(/a/b)[1]'.
                Dim node = nodes(0)
                Return ConvertTo(If(TypeOf node Is Xml.XmlElement OrElse TypeOf node Is Xml.XmlDocument, node.InnerText, node.Value), SqlType.Parse(ToText(Args(1).Eval(ctx))))
            Case "exist"
                Return If(nodes.Count > 0, 1, 0)
            Case Else
                Dim sb As New StringBuilder()
                For Each node As Xml.XmlNode In nodes
                    sb.Append(node.OuterXml)
                Next
                Return New XmlValue(sb.ToString())
        End Select
    End Function
    Public Overrides Function Children() As IEnumerable(Of Expr)
        Return {Target}
    End Function
End Class

' ------------------------------------------------------------------------------ queries

Public Class OrderItem
    Public Expr As Expr
    Public Desc As Boolean
End Class

Public Class SelectItem
    Public Expr As Expr
    Public AliasName As String
    Public IsStar As Boolean
    Public StarQualifier As String
    Public AssignVar As String
End Class

Public MustInherit Class TableSource
End Class

Public Class NamedSource
    Inherits TableSource
    Public Name As ObjName
    Public AliasName As String
    Public Args As List(Of Expr)
End Class

Public Class DerivedSource
    Inherits TableSource
    Public Query As Query
    Public AliasName As String
End Class

Public Class JoinSource
    Inherits TableSource
    Public Left As TableSource, Right As TableSource
    Public Kind As String
    Public OnExpr As Expr
End Class

Public Class QuerySpec
    Public Distinct As Boolean
    Public Top As Expr
    Public TopPercent As Boolean
    Public Items As New List(Of SelectItem)
    Public From As TableSource
    Public Where As Expr
    Public GroupBy As New List(Of Expr)
    Public Having As Expr
    Public Into As ObjName
End Class

Public Class Query
    Public Specs As New List(Of QuerySpec)
    Public UnionAll As New List(Of Boolean)
    Public OrderBy As New List(Of OrderItem)
    Public Offset As Expr, Fetch As Expr
End Class

Public Class RowSet
    Public Cols As New List(Of ColumnInfo)
    Public Rows As New List(Of Object())
End Class

' ------------------------------------------------------------------------------ statements

Public MustInherit Class Stmt
    Public Source As String
    Public StartPos As Integer, EndPos As Integer
    Public Line As Integer = 1
    Public Function Text() As String
        Return Source.Substring(StartPos, EndPos - StartPos)
    End Function
End Class

Public Class BlockStmt
    Inherits Stmt
    Public Body As New List(Of Stmt)
End Class

Public Class SelectStmt
    Inherits Stmt
    Public Query As Query
End Class

Public Class InsertStmt
    Inherits Stmt
    Public Target As ObjName
    Public Columns As List(Of String)
    Public Rows As List(Of List(Of Expr))
    Public Query As Query
    Public Exec As ExecStmt
    Public DefaultValues As Boolean
End Class

Public Class UpdateStmt
    Inherits Stmt
    Public Target As ObjName
    Public Sets As New List(Of KeyValuePair(Of String, Expr))
    Public Where As Expr
    Public Top As Expr
End Class

Public Class DeleteStmt
    Inherits Stmt
    Public Target As ObjName
    Public Where As Expr
    Public Top As Expr
    Public Truncate As Boolean
End Class

Public Class DeclareStmt
    Inherits Stmt
    Public Names As New List(Of String)
    Public Types As New List(Of SqlType)
    Public Inits As New List(Of Expr)
End Class

Public Class SetVarStmt
    Inherits Stmt
    Public Name As String
    Public Op As String = "="
    Public Value As Expr
End Class

Public Class SetOptionStmt
    Inherits Stmt
    Public Options As New List(Of String)
    Public OnOff As String
End Class

Public Class IfStmt
    Inherits Stmt
    Public Cond As Expr
    Public ThenStmt As Stmt, ElseStmt As Stmt
End Class

Public Class WhileStmt
    Inherits Stmt
    Public Cond As Expr
    Public Body As Stmt
End Class

Public Class SimpleStmt
    Inherits Stmt
    Public Kind As String ' BREAK, CONTINUE, BEGINTRAN, COMMIT, ROLLBACK, NOOP, ENDCONVERSATION
End Class

Public Class ReturnStmt
    Inherits Stmt
    Public Value As Expr
End Class

Public Class PrintStmt
    Inherits Stmt
    Public Value As Expr
End Class

Public Class RaiseErrorStmt
    Inherits Stmt
    Public Args As New List(Of Expr)
    Public IsThrow As Boolean
End Class

Public Class TryStmt
    Inherits Stmt
    Public TryBlock As BlockStmt, CatchBlock As BlockStmt
End Class

Public Class ExecArg
    Public Name As String
    Public Value As Expr
    Public IsOutput As Boolean
    Public IsDefault As Boolean
End Class

Public Class ExecStmt
    Inherits Stmt
    Public ReturnVar As String
    Public Proc As ObjName
    Public ProcVar As String
    Public Args As New List(Of ExecArg)
    Public Dynamic As Expr
End Class

Public Class UseStmt
    Inherits Stmt
    Public Database As String
End Class

Public Class ReceiveStmt
    Inherits Stmt
    Public Top As Expr
    Public Items As New List(Of SelectItem)
    Public Queue As ObjName
    Public Where As Expr
    Public Timeout As Expr
    Public IsWait As Boolean
End Class

Public Class WaitDelayStmt
    Inherits Stmt
    Public Value As Expr
End Class

Public Class ParamDef
    Public Name As String
    Public Type As SqlType
    Public DefaultExpr As Expr
    Public HasDefault As Boolean
    Public IsOutput As Boolean
End Class

''' <summary>CREATE, ALTER and DROP of every kind of object, ENABLE/DISABLE TRIGGER and the statements that are accepted without effect.</summary>
Public Class DdlStmt
    Inherits Stmt
    Public Action As String
    Public Kind As String
    Public Name As ObjName
    Public Names As New List(Of ObjName)
    Public IfExists As Boolean
    Public OnName As ObjName
    Public Scope As String = ""
    Public Columns As New List(Of ColumnInfo)
    Public KeyColumns As New List(Of String)
    Public Items As New List(Of String)
    Public Params As New List(Of ParamDef)
    Public Opt As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Body As List(Of Stmt)
    Public ViewQuery As Query
End Class
