' Stand-in for SQL Server: SELECT (sources, joins, filters, grouping, window functions, ordering,
' paging), INSERT, UPDATE, DELETE and RECEIVE against the in-memory tables and queues.

Partial Public Class Engine

    Private Sub RunSelect(s As SelectStmt, ctx As Ctx)
        Dim spec = s.Query.Specs(0)
        Dim rs = RunQuery(s.Query, ctx)
        If spec.Items.Any(Function(i) i.AssignVar IsNot Nothing) Then
            For Each row In rs.Rows
                For i As Integer = 0 To spec.Items.Count - 1
                    Dim v = GetVar(ctx, spec.Items(i).AssignVar)
                    v.Value = ConvertTo(row(i), v.Type)
                Next
            Next
            ctx.Session.RowCount = rs.Rows.Count
            Return
        End If
        If spec.Into IsNot Nothing Then
            Dim db = DbOf(spec.Into, ctx)
            Dim sid = SchemaIdOf(spec.Into, db)
            If db.FindObject(sid, spec.Into.Name) IsNot Nothing Then Throw New SqlError(2714, 16, "There is already an object named '" & spec.Into.Name & "' in the database.")
            Dim t As New DbObject With {.Kind = "TABLE", .TypeCode = "U", .Id = NextObjectId(), .Name = spec.Into.Name, .SchemaId = sid, .Db = db}
            t.Columns = rs.Cols.Select(Function(c) c.Clone("")).ToList()
            t.Rows = rs.Rows
            db.Objects.Add(t)
            Done(ctx, rs.Rows.Count)
            Return
        End If
        ctx.Sink.ResultSet(rs.Cols, rs.Rows)
        Done(ctx, rs.Rows.Count)
    End Sub

    Public Function RunQuery(q As Query, ctx As Ctx) As RowSet
        If q.Specs.Count = 1 Then Return RunSpec(q.Specs(0), ctx, q.OrderBy, q.Offset, q.Fetch)
        Dim rs = RunSpec(q.Specs(0), ctx, Nothing, Nothing, Nothing)
        For i As Integer = 1 To q.Specs.Count - 1
            Dim more = RunSpec(q.Specs(i), ctx, Nothing, Nothing, Nothing)
            rs.Rows.AddRange(more.Rows)
            If Not q.UnionAll(i - 1) Then rs.Rows = DistinctRows(rs.Rows)
        Next
        If q.OrderBy.Count > 0 Then
            Dim keys As New List(Of Object())
            For Each r In rs.Rows
                Dim scope As New RowScope With {.Cols = rs.Cols, .Values = r, .Parent = ctx.Scope}
                keys.Add(q.OrderBy.Select(Function(o) OrderValue(o.Expr, rs.Cols, r, ctx.WithScope(scope))).ToArray())
            Next
            rs.Rows = SortRows(rs.Rows, keys, q.OrderBy)
        End If
        rs.Rows = Page(rs.Rows, q.Offset, q.Fetch, ctx)
        Return rs
    End Function

    Private Shared Function OrderValue(e As Expr, cols As List(Of ColumnInfo), outRow As Object(), ctx As Ctx) As Object
        If TypeOf e Is LiteralExpr AndAlso TypeOf CType(e, LiteralExpr).Value Is Integer Then
            Return outRow(CInt(CType(e, LiteralExpr).Value) - 1)
        End If
        If TypeOf e Is ColumnRef AndAlso CType(e, ColumnRef).Parts.Count = 1 Then
            Dim name = CType(e, ColumnRef).Parts(0)
            Dim idx = cols.FindIndex(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
            If idx >= 0 Then Return outRow(idx)
        End If
        Return e.Eval(ctx)
    End Function

    Private Function Page(rows As List(Of Object()), offset As Expr, fetch As Expr, ctx As Ctx) As List(Of Object())
        If offset Is Nothing Then Return rows
        Dim skip As Integer = CInt(ToNumber(offset.Eval(ctx), True))
        Dim take As Integer = If(fetch Is Nothing, Integer.MaxValue, CInt(ToNumber(fetch.Eval(ctx), True)))
        If skip < 0 Then Throw New SqlError(10742, 16, "The offset specified in a OFFSET clause may not be negative.")
        ' A FETCH of zero rows passes this check and returns no rows here, while SQL Server
        ' refuses a zero count with this same error.
        If take < 0 Then Throw New SqlError(10744, 16, "The number of rows provided for a FETCH clause must be greater then zero.")
        Return rows.Skip(skip).Take(take).ToList()
    End Function

    Private Shared Function SortRows(rows As List(Of Object()), keys As List(Of Object()), order As List(Of OrderItem)) As List(Of Object())
        Dim idx = Enumerable.Range(0, rows.Count).ToList()
        Dim cmp As New KeyComparer With {.Keys = keys, .Order = order}
        Return idx.OrderBy(Function(i) i, cmp).Select(Function(i) rows(i)).ToList()
    End Function

    Private Class KeyComparer
        Implements IComparer(Of Integer)
        Public Keys As List(Of Object())
        Public Order As List(Of OrderItem)
        Public Function KeysEqual(x As Integer, y As Integer) As Boolean
            Return CompareKeys(x, y) = 0
        End Function
        Public Function Compare(x As Integer, y As Integer) As Integer Implements IComparer(Of Integer).Compare
            Dim c = CompareKeys(x, y)
            ' Equal keys fall back to the input index, so tied rows keep their input order, an
            ' order SQL Server does not promise.
            Return If(c <> 0, c, x.CompareTo(y))
        End Function
        Private Function CompareKeys(x As Integer, y As Integer) As Integer
            For k As Integer = 0 To Order.Count - 1
                Dim a = Keys(x)(k), b = Keys(y)(k)
                Dim c As Integer
                If a Is Nothing AndAlso b Is Nothing Then
                    c = 0
                ElseIf a Is Nothing Then
                    c = -1
                ElseIf b Is Nothing Then
                    c = 1
                Else
                    c = Values.Compare(a, b)
                End If
                If Order(k).Desc Then c = -c
                If c <> 0 Then Return c
            Next
            Return 0
        End Function
    End Class

    Private Shared Function RowKey(values As IEnumerable(Of Object)) As String
        ' Strings are keyed trimmed of trailing spaces and upper-cased, so DISTINCT, UNION and
        ' GROUP BY here always match strings case-insensitively, unlike SQL Server, which follows
        ' the column collation.
        Return String.Join(ChrW(1), values.Select(Function(v) If(v Is Nothing, ChrW(2), If(TypeOf v Is String, CStr(v).TrimEnd().ToUpperInvariant(), If(IsNumeric(v), CDec(ToNumber(v, False)).ToString(), ToText(v))))))
    End Function

    Private Shared Function DistinctRows(rows As List(Of Object())) As List(Of Object())
        Dim seen As New HashSet(Of String)
        Return rows.Where(Function(r) seen.Add(RowKey(r))).ToList()
    End Function

    Private Shared Sub Collect(e As Expr, found As List(Of FuncExpr), predicate As Func(Of FuncExpr, Boolean))
        If e Is Nothing Then Return
        If TypeOf e Is FuncExpr AndAlso predicate(CType(e, FuncExpr)) Then found.Add(CType(e, FuncExpr)) : Return
        For Each c In e.Children()
            Collect(c, found, predicate)
        Next
    End Sub

    Private Function RunSpec(spec As QuerySpec, ctx As Ctx, orderBy As List(Of OrderItem), offset As Expr, fetch As Expr) As RowSet
        Dim source As RowSet
        If spec.From Is Nothing Then
            source = New RowSet()
            source.Rows.Add(New Object() {})
        Else
            source = EvalSource(spec.From, ctx)
        End If
        Dim rows = source.Rows
        If spec.Where IsNot Nothing Then
            rows = rows.Where(Function(r) Truthy(spec.Where.Eval(ctx.WithScope(New RowScope With {.Cols = source.Cols, .Values = r, .Parent = ctx.Scope})))).ToList()
        End If
        Dim allExprs As New List(Of Expr)(spec.Items.Where(Function(i) i.Expr IsNot Nothing).Select(Function(i) i.Expr))
        If spec.Having IsNot Nothing Then allExprs.Add(spec.Having)
        If orderBy IsNot Nothing Then allExprs.AddRange(orderBy.Select(Function(o) o.Expr))
        Dim aggregates As New List(Of FuncExpr)
        For Each e In allExprs
            Collect(e, aggregates, Function(f) f.IsAggregate)
        Next
        Dim units As New List(Of RowScope)
        If spec.GroupBy.Count > 0 OrElse aggregates.Count > 0 Then
            Dim groups As New Dictionary(Of String, List(Of Object()))
            Dim order As New List(Of String)
            For Each r In rows
                Dim scope As New RowScope With {.Cols = source.Cols, .Values = r, .Parent = ctx.Scope}
                Dim key = RowKey(spec.GroupBy.Select(Function(g) g.Eval(ctx.WithScope(scope))))
                If Not groups.ContainsKey(key) Then groups(key) = New List(Of Object()) : order.Add(key)
                groups(key).Add(r)
            Next
            If spec.GroupBy.Count = 0 AndAlso order.Count = 0 Then order.Add("") : groups("") = New List(Of Object())
            For Each key In order
                Dim g = groups(key)
                Dim first As Object() = If(g.Count > 0, g(0), New Object(source.Cols.Count - 1) {})
                units.Add(New RowScope With {.Cols = source.Cols, .Values = first, .Parent = ctx.Scope, .Group = g})
            Next
            If spec.Having IsNot Nothing Then units = units.Where(Function(u) Truthy(spec.Having.Eval(ctx.WithScope(u)))).ToList()
        Else
            ' Without GROUP BY or any aggregate, a HAVING clause is never evaluated here and every
            ' row is kept; SQL Server treats such a query as one group filtered by HAVING.
            For Each r In rows
                units.Add(New RowScope With {.Cols = source.Cols, .Values = r, .Parent = ctx.Scope})
            Next
        End If
        Dim windows As New List(Of FuncExpr)
        For Each e In allExprs
            Collect(e, windows, Function(f) f.IsWindow)
        Next
        For Each w In windows
            ComputeWindow(w, units, ctx)
        Next

        ' Output columns
        Dim typing As New RowScope With {.Cols = source.Cols, .Values = New Object(source.Cols.Count - 1) {}, .Parent = ctx.Scope}
        Dim cols As New List(Of ColumnInfo)
        Dim plan As New List(Of Object)
        For Each it In spec.Items
            If it.IsStar Then
                For i As Integer = 0 To source.Cols.Count - 1
                    Dim c = source.Cols(i)
                    If it.StarQualifier Is Nothing OrElse String.Equals(c.Table, it.StarQualifier, StringComparison.OrdinalIgnoreCase) Then
                        cols.Add(c.Clone(""))
                        plan.Add(i)
                    End If
                Next
            Else
                Dim c As New ColumnInfo With {.Name = If(it.AliasName, If(it.AssignVar, ""))}
                If TypeOf it.Expr Is ColumnRef Then
                    Dim idx As Integer
                    Dim sc = CType(it.Expr, ColumnRef).Resolve(typing, idx)
                    If sc IsNot Nothing Then c.Type = sc.Cols(idx).Type
                    If it.AliasName Is Nothing Then c.Name = CType(it.Expr, ColumnRef).Parts.Last()
                ElseIf TypeOf it.Expr Is CastExpr Then
                    c.Type = CType(it.Expr, CastExpr).Type
                ElseIf TypeOf it.Expr Is VarExpr AndAlso ctx.Vars.ContainsKey(CType(it.Expr, VarExpr).Name) Then
                    c.Type = ctx.Vars(CType(it.Expr, VarExpr).Name).Type
                End If
                cols.Add(c)
                plan.Add(it.Expr)
            End If
        Next
        Dim outRows As New List(Of Object())
        Dim keys As New List(Of Object())
        For Each u In units
            Dim uctx = ctx.WithScope(u)
            Dim values(plan.Count - 1) As Object
            For i As Integer = 0 To plan.Count - 1
                values(i) = If(TypeOf plan(i) Is Integer, u.Values(CInt(plan(i))), CType(plan(i), Expr).Eval(uctx))
            Next
            outRows.Add(values)
            If orderBy IsNot Nothing AndAlso orderBy.Count > 0 Then keys.Add(orderBy.Select(Function(o) OrderValue(o.Expr, cols, values, uctx)).ToArray())
        Next
        If spec.Distinct Then
            Dim seen As New HashSet(Of String)
            Dim keptRows As New List(Of Object()), keptKeys As New List(Of Object())
            For i As Integer = 0 To outRows.Count - 1
                If seen.Add(RowKey(outRows(i))) Then
                    keptRows.Add(outRows(i))
                    If keys.Count > 0 Then keptKeys.Add(keys(i))
                End If
            Next
            outRows = keptRows : keys = keptKeys
        End If
        If orderBy IsNot Nothing AndAlso orderBy.Count > 0 Then outRows = SortRows(outRows, keys, orderBy)
        outRows = Page(outRows, offset, fetch, ctx)
        If spec.Top IsNot Nothing Then
            Dim n As Double = CDbl(ToNumber(spec.Top.Eval(ctx), False))
            If spec.TopPercent Then n = Math.Ceiling(outRows.Count * n / 100.0)
            ' A negative TOP count is clamped to zero here, whereas SQL Server raises an error.
            outRows = outRows.Take(CInt(Math.Max(0, n))).ToList()
        End If
        ' Columns not typed from a column, CAST or variable take the type of the first non-NULL
        ' value, int when there is none, with decimal precision fixed at 38; SQL Server derives
        ' these types from the expressions.
        For i As Integer = 0 To cols.Count - 1
            If cols(i).Type Is Nothing Then
                Dim sample = outRows.Select(Function(r) r(i)).FirstOrDefault(Function(v) v IsNot Nothing)
                cols(i).Type = If(sample Is Nothing, SqlType.Parse("int"), SqlType.OfValue(sample))
                If TypeOf sample Is Decimal Then
                    Dim scale = outRows.Where(Function(r) TypeOf r(i) Is Decimal).Max(Function(r) (Decimal.GetBits(CDec(r(i)))(3) >> 16) And &HFF)
                    cols(i).Type = SqlType.Parse("decimal(38," & scale & ")")
                End If
                If TypeOf sample Is String AndAlso outRows.Any(Function(r) TypeOf r(i) Is String AndAlso CStr(r(i)).Length > 4000) Then cols(i).Type = SqlType.NVarCharMax
            End If
        Next
        Return New RowSet With {.Cols = cols, .Rows = outRows}
    End Function

    Private Sub ComputeWindow(w As FuncExpr, units As List(Of RowScope), ctx As Ctx)
        Dim parts As New Dictionary(Of String, List(Of Integer))
        For i As Integer = 0 To units.Count - 1
            Dim uctx = ctx.WithScope(units(i))
            Dim key = If(w.PartitionBy Is Nothing, "", RowKey(w.PartitionBy.Select(Function(e) e.Eval(uctx))))
            If Not parts.ContainsKey(key) Then parts(key) = New List(Of Integer)
            parts(key).Add(i)
            If units(i).Window Is Nothing Then units(i).Window = New Dictionary(Of Expr, Object)
        Next
        For Each p In parts.Values
            Dim keys = p.Select(Function(i) w.OverOrder.Select(Function(o) o.Expr.Eval(ctx.WithScope(units(i)))).ToArray()).ToList()
            Dim cmp As New KeyComparer With {.Keys = keys, .Order = w.OverOrder}
            Dim sorted = Enumerable.Range(0, p.Count).OrderBy(Function(i) i, cmp).ToList()
            Dim rank As Integer = 0, dense As Integer = 0
            For n As Integer = 0 To sorted.Count - 1
                ' Without an ORDER BY in OVER no rows tie, so ROW_NUMBER, RANK and DENSE_RANK
                ' number rows in partition order; SQL Server rejects these functions without that
                ' ORDER BY.
                Dim tie As Boolean = n > 0 AndAlso w.OverOrder.Count > 0 AndAlso cmp.KeysEqual(sorted(n), sorted(n - 1))
                If Not tie Then rank = n + 1 : dense += 1
                Dim u = units(p(sorted(n)))
                Select Case w.Name.ToUpperInvariant()
                    Case "ROW_NUMBER" : u.Window(w) = CLng(n + 1)
                    Case "RANK" : u.Window(w) = CLng(rank)
                    Case "DENSE_RANK" : u.Window(w) = CLng(dense)
                    Case Else
                        ' Window aggregates always cover the whole partition and ignore the OVER
                        ' ORDER BY; in SQL Server that ORDER BY ends the default frame at the
                        ' current row, giving running totals.
                        Dim agg As New FuncExpr With {.Name = w.Name, .Args = w.Args, .Star = w.Star}
                        Dim groupScope As New RowScope With {.Cols = u.Cols, .Values = u.Values, .Parent = u.Parent, .Group = p.Select(Function(i) units(i).Values).ToList()}
                        u.Window(w) = agg.Eval(ctx.WithScope(groupScope))
                End Select
            Next
        Next
    End Sub

    ' ------------------------------------------------------------ FROM
    Private Function EvalSource(ts As TableSource, ctx As Ctx) As RowSet
        If TypeOf ts Is NamedSource Then Return NamedRows(CType(ts, NamedSource), ctx)
        If TypeOf ts Is DerivedSource Then
            Dim d = CType(ts, DerivedSource)
            Dim rs = RunQuery(d.Query, ctx)
            Return New RowSet With {.Cols = rs.Cols.Select(Function(c) c.Clone(If(d.AliasName, ""))).ToList(), .Rows = rs.Rows}
        End If
        Dim j = CType(ts, JoinSource)
        Dim left = EvalSource(j.Left, ctx)
        Dim result As New RowSet()
        result.Cols.AddRange(left.Cols)
        If j.Kind.EndsWith("APPLY") Then
            Dim rightCols As List(Of ColumnInfo) = Nothing
            For Each l In left.Rows
                Dim right = EvalSource(j.Right, ctx.WithScope(New RowScope With {.Cols = left.Cols, .Values = l, .Parent = ctx.Scope}))
                If rightCols Is Nothing Then rightCols = right.Cols : result.Cols.AddRange(rightCols)
                For Each r In right.Rows
                    result.Rows.Add(l.Concat(r).ToArray())
                Next
                If right.Rows.Count = 0 AndAlso j.Kind = "OUTERAPPLY" Then result.Rows.Add(l.Concat(New Object(right.Cols.Count - 1) {}).ToArray())
            Next
            If rightCols Is Nothing Then result.Cols.AddRange(EvalSource(j.Right, ctx.WithScope(New RowScope With {.Cols = left.Cols, .Values = New Object(left.Cols.Count - 1) {}, .Parent = ctx.Scope})).Cols)
            Return result
        End If
        Dim rightSet = EvalSource(j.Right, ctx)
        result.Cols.AddRange(rightSet.Cols)
        Dim matchedRight As New HashSet(Of Integer)
        For Each l In left.Rows
            Dim matched As Boolean = False
            For ri As Integer = 0 To rightSet.Rows.Count - 1
                Dim combined = l.Concat(rightSet.Rows(ri)).ToArray()
                If j.OnExpr Is Nothing OrElse Truthy(j.OnExpr.Eval(ctx.WithScope(New RowScope With {.Cols = result.Cols, .Values = combined, .Parent = ctx.Scope}))) Then
                    result.Rows.Add(combined)
                    matched = True
                    matchedRight.Add(ri)
                End If
            Next
            If Not matched AndAlso (j.Kind = "LEFT" OrElse j.Kind = "FULL") Then result.Rows.Add(l.Concat(New Object(rightSet.Cols.Count - 1) {}).ToArray())
        Next
        If j.Kind = "RIGHT" OrElse j.Kind = "FULL" Then
            For ri As Integer = 0 To rightSet.Rows.Count - 1
                If Not matchedRight.Contains(ri) Then result.Rows.Add(New Object(left.Cols.Count - 1) {}.Concat(rightSet.Rows(ri)).ToArray())
            Next
        End If
        Return result
    End Function

    Private Function NamedRows(n As NamedSource, ctx As Ctx) As RowSet
        Dim aliasName As String = If(n.AliasName, n.Name.Name)
        Dim rs As RowSet
        If n.Args IsNot Nothing AndAlso n.Name.Schema = "" AndAlso n.Name.Name.Equals("fn_listextendedproperty", StringComparison.OrdinalIgnoreCase) Then
            ' fn_listextendedproperty always yields an empty set with no columns here; SQL Server
            ' returns objtype, objname, name and value columns.
            rs = New RowSet()
        ElseIf n.Name.Schema.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse n.Name.Schema.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then
            rs = CatalogView(n.Name.Name, DbOf(n.Name, ctx), ctx)
        Else
            Dim o = ResolveObject(n.Name, ctx)
            If o Is Nothing Then Throw New SqlError(208, 16, "Invalid object name '" & n.Name.ToString() & "'.")
            Select Case o.Kind
                Case "TABLE", "QUEUE"
                    rs = New RowSet With {.Cols = o.Columns, .Rows = o.Rows}
                Case "VIEW", "FUNCTION"
                    Dim m = ModuleOf(o)
                    ' SQL Server can also select from multi-statement table-valued functions,
                    ' which fail here with error 50000.
                    If m.ViewQuery Is Nothing Then Throw New SqlError(50000, 16, "Only inline table-valued functions can be selected from on this server.")
                    Dim inner As New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = NullSink.Instance, .InProc = True, .Db = o.Db}
                    For i As Integer = 0 To m.Params.Count - 1
                        ' Missing arguments become NULL and extra ones are ignored, while SQL
                        ' Server raises an error when the argument count does not match.
                        Dim v As Object = If(n.Args IsNot Nothing AndAlso i < n.Args.Count, n.Args(i).Eval(ctx), Nothing)
                        inner.Vars(m.Params(i).Name) = New Variable With {.Type = m.Params(i).Type, .Value = ConvertTo(v, m.Params(i).Type)}
                    Next
                    rs = RunQuery(m.ViewQuery, inner)
                Case Else
                    Throw New SqlError(208, 16, "Invalid object name '" & n.Name.ToString() & "'.")
            End Select
        End If
        Return New RowSet With {.Cols = rs.Cols.Select(Function(c) c.Clone(aliasName)).ToList(), .Rows = rs.Rows}
    End Function

    ' ------------------------------------------------------------ INSERT / UPDATE / DELETE
    Private Function TargetTable(name As ObjName, ctx As Ctx) As DbObject
        Dim o = ResolveObject(name, ctx)
        If o Is Nothing OrElse o.Kind <> "TABLE" Then Throw New SqlError(208, 16, "Invalid object name '" & name.ToString() & "'.")
        Return o
    End Function

    Private Function RunInsert(s As InsertStmt, ctx As Ctx) As Long
        Dim t = TargetTable(s.Target, ctx)
        Dim colIdx As List(Of Integer)
        If s.Columns IsNot Nothing Then
            colIdx = New List(Of Integer)
            For Each c In s.Columns
                Dim i = t.Columns.FindIndex(Function(x) x.Name.Equals(c, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New SqlError(207, 16, "Invalid column name '" & c & "'.")
                ' No IDENTITY_INSERT setting is consulted, so a listed identity column is always
                ' refused, though SQL Server accepts it after SET IDENTITY_INSERT ON.
                If t.Columns(i).IsIdentity Then Throw New SqlError(544, 16, "Cannot insert explicit value for identity column in table '" & t.Name & "' when IDENTITY_INSERT is set to OFF.")
                colIdx.Add(i)
            Next
        Else
            ' Without a column list, sql_variant columns are skipped like identity columns; SQL
            ' Server expects values for them.
            colIdx = Enumerable.Range(0, t.Columns.Count).Where(Function(i) Not t.Columns(i).IsIdentity AndAlso t.Columns(i).Type.Name <> "sql_variant").ToList()
        End If
        Dim source As New List(Of Object())
        If s.Rows IsNot Nothing Then
            For Each r In s.Rows
                ' Every count mismatch gets error 110 here, including more columns than values,
                ' where SQL Server raises 109.
                If r.Count <> colIdx.Count Then Throw New SqlError(110, 15, "There are fewer columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement.")
                source.Add(r.Select(Function(e) If(e Is Nothing, CObj(DefaultMarker), e.Eval(ctx))).ToArray())
            Next
        ElseIf s.Query IsNot Nothing Then
            source = RunQuery(s.Query, ctx).Rows
        ElseIf s.Exec IsNot Nothing Then
            Dim capture As New CaptureSink()
            RunExec(s.Exec, ctx.WithSink(capture))
            source = capture.Rows
        Else
            source.Add(New Object() {})
            colIdx = New List(Of Integer)
        End If
        For Each src In source
            If src.Length <> colIdx.Count Then Throw New SqlError(213, 16, "Column name or number of supplied values does not match table definition.")
            Dim row(t.Columns.Count - 1) As Object
            For i As Integer = 0 To t.Columns.Count - 1
                Dim c = t.Columns(i)
                Dim k = colIdx.IndexOf(i)
                If k >= 0 AndAlso src(k) IsNot DefaultMarker Then
                    row(i) = ConvertTo(src(k), c.Type)
                ElseIf c.IsIdentity Then
                    t.IdentityCurrent = If(t.IdentityCurrent.HasValue, t.IdentityCurrent.Value + c.IdentityIncrement, c.IdentitySeed)
                    row(i) = ConvertTo(t.IdentityCurrent.Value, c.Type)
                    ctx.Session.LastIdentity = CDec(t.IdentityCurrent.Value)
                ElseIf c.DefaultExpr IsNot Nothing AndAlso c.Type.Name <> "sql_variant" Then
                    row(i) = ConvertTo(c.DefaultExpr.Eval(ctx.WithScope(Nothing)), c.Type)
                End If
                If row(i) Is Nothing AndAlso Not c.Nullable Then
                    Throw New SqlError(515, 16, "Cannot insert the value NULL into column '" & c.Name & "', table '" & t.Db.Name & "." & t.Db.SchemaName(t.SchemaId) & "." & t.Name & "'; column does not allow nulls. INSERT fails.")
                End If
            Next
            ' Apart from nullability, no constraint is checked before the row is added, whereas
            ' SQL Server enforces primary key, unique, check and foreign key constraints.
            t.Rows.Add(row)
            ctx.Session.Log(Sub() t.Rows.Remove(row))
        Next
        Return source.Count
    End Function

    Private Shared ReadOnly DefaultMarker As New Object()

    Private Function MatchingRows(t As DbObject, where As Expr, top As Expr, ctx As Ctx) As List(Of Object())
        Dim cols = t.Columns.Select(Function(c) c.Clone(t.Name)).ToList()
        Dim rows = t.Rows.Where(Function(r) where Is Nothing OrElse Truthy(where.Eval(ctx.WithScope(New RowScope With {.Cols = cols, .Values = r, .Parent = ctx.Scope})))).ToList()
        If top IsNot Nothing Then rows = rows.Take(CInt(ToNumber(top.Eval(ctx), True))).ToList()
        Return rows
    End Function

    Private Function RunUpdate(s As UpdateStmt, ctx As Ctx) As Long
        Dim t = TargetTable(s.Target, ctx)
        Dim cols = t.Columns.Select(Function(c) c.Clone(t.Name)).ToList()
        Dim rows = MatchingRows(t, s.Where, s.Top, ctx)
        For Each row In rows
            Dim scope = ctx.WithScope(New RowScope With {.Cols = cols, .Values = row, .Parent = ctx.Scope})
            Dim newValues As New List(Of KeyValuePair(Of Integer, Object))
            For Each kv In s.Sets
                Dim v = kv.Value.Eval(scope)
                If kv.Key.StartsWith("@") Then
                    Dim var = GetVar(ctx, kv.Key)
                    var.Value = ConvertTo(v, var.Type)
                    Continue For
                End If
                Dim i = t.Columns.FindIndex(Function(x) x.Name.Equals(kv.Key, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New SqlError(207, 16, "Invalid column name '" & kv.Key & "'.")
                If t.Columns(i).IsIdentity Then Throw New SqlError(8102, 16, "Cannot update identity column '" & kv.Key & "'.")
                v = ConvertTo(v, t.Columns(i).Type)
                If v Is Nothing AndAlso Not t.Columns(i).Nullable Then Throw New SqlError(515, 16, "Cannot insert the value NULL into column '" & kv.Key & "', table '" & t.Name & "'; column does not allow nulls. UPDATE fails.")
                newValues.Add(New KeyValuePair(Of Integer, Object)(i, v))
            Next
            Dim old = CType(row.Clone(), Object())
            ctx.Session.Log(Sub() Array.Copy(old, row, old.Length))
            For Each kv In newValues
                row(kv.Key) = kv.Value
            Next
        Next
        Return rows.Count
    End Function

    Private Function RunDelete(s As DeleteStmt, ctx As Ctx) As Long
        Dim t = TargetTable(s.Target, ctx)
        Dim rows = MatchingRows(t, s.Where, s.Top, ctx)
        RemoveRows(t, rows, ctx)
        If s.Truncate Then t.IdentityCurrent = Nothing
        Return rows.Count
    End Function

    Private Sub RemoveRows(t As DbObject, rows As List(Of Object()), ctx As Ctx)
        For Each row In rows
            Dim idx = t.Rows.IndexOf(row)
            t.Rows.RemoveAt(idx)
            ctx.Session.Log(Sub() t.Rows.Insert(Math.Min(idx, t.Rows.Count), row))
        Next
    End Sub

    ' ------------------------------------------------------------ Service Broker RECEIVE
    Private Sub RunReceive(r As ReceiveStmt, ctx As Ctx)
        Dim q = ResolveObject(r.Queue, ctx)
        If q Is Nothing OrElse q.Kind <> "QUEUE" Then Throw New SqlError(208, 16, "Invalid object name '" & r.Queue.ToString() & "'.")
        Dim timeout As Integer = If(r.Timeout Is Nothing, -1, CInt(ToNumber(r.Timeout.Eval(ctx), True)))
        ' Without a TIMEOUT, a WAITFOR wait ends after 60 seconds here, while SQL Server waits
        ' until a message arrives.
        Dim deadline = DateTime.Now.AddMilliseconds(If(timeout < 0, 60000, timeout))
        Dim rows As List(Of Object())
        Do
            ' Every queue row matching WHERE and TOP is taken, from any conversation; without a
            ' WHERE, SQL Server's RECEIVE returns messages of a single conversation group.
            rows = MatchingRows(q, r.Where, r.Top, ctx)
            ' Activation sessions and contexts with InProc set never block here, whereas SQL
            ' Server waits in any context.
            If rows.Count > 0 OrElse Not r.IsWait OrElse ctx.Session.IsActivation OrElse ctx.InProc Then Exit Do
            Dim wait = deadline - DateTime.Now
            If wait <= TimeSpan.Zero Then Exit Do
            Threading.Monitor.Wait(Lock, wait)
        Loop
        RemoveRows(q, rows, ctx)
        Dim cols = q.Columns.Select(Function(c) c.Clone(q.Name)).ToList()
        Dim outRows As New List(Of Object())
        For Each row In rows
            Dim scope = ctx.WithScope(New RowScope With {.Cols = cols, .Values = row, .Parent = ctx.Scope})
            Dim values As New List(Of Object)
            For Each it In r.Items
                If it.IsStar Then values.AddRange(row) Else values.Add(it.Expr.Eval(scope))
            Next
            outRows.Add(values.ToArray())
        Next
        If r.Items.Any(Function(i) i.AssignVar IsNot Nothing) Then
            For Each row In outRows
                For i As Integer = 0 To r.Items.Count - 1
                    Dim v = GetVar(ctx, r.Items(i).AssignVar)
                    v.Value = ConvertTo(row(i), v.Type)
                Next
            Next
            ctx.Session.RowCount = outRows.Count
            Return
        End If
        Dim outCols As New List(Of ColumnInfo)
        For Each it In r.Items
            If it.IsStar Then
                outCols.AddRange(q.Columns.Select(Function(c) c.Clone("")))
            ElseIf TypeOf it.Expr Is ColumnRef Then
                Dim idx As Integer
                Dim sc = CType(it.Expr, ColumnRef).Resolve(New RowScope With {.Cols = cols}, idx)
                outCols.Add(New ColumnInfo With {.Name = If(it.AliasName, CType(it.Expr, ColumnRef).Parts.Last()), .Type = If(sc Is Nothing, SqlType.NVarCharMax, sc.Cols(idx).Type)})
            Else
                ' Expression columns other than column references and CASTs are typed
                ' nvarchar(max) here, unlike SQL Server, which types them from the expression.
                outCols.Add(New ColumnInfo With {.Name = If(it.AliasName, ""), .Type = If(TypeOf it.Expr Is CastExpr, CType(it.Expr, CastExpr).Type, SqlType.NVarCharMax)})
            End If
        Next
        ctx.Sink.ResultSet(outCols, outRows)
        Done(ctx, outRows.Count)
    End Sub
End Class

''' <summary>Keeps the rows of the result sets, as INSERT ... EXEC needs them.</summary>
Public Class CaptureSink
    Inherits NullSink
    Public Rows As New List(Of Object())
    Public Overrides Sub ResultSet(columns As List(Of ColumnInfo), rows As List(Of Object()))
        Me.Rows.AddRange(rows)
    End Sub
End Class

Partial Public Class Ctx
    Public Function WithSink(s As IResultSink) As Ctx
        Dim c As Ctx = CType(MemberwiseClone(), Ctx)
        c.Sink = s
        Return c
    End Function
End Class
