' Stand-in for SQL Server: runs parsed T-SQL batches against the in-memory server. One lock guards
' the whole server; a session's batch runs under it from start to end.

Partial Public Class Engine
    Public ReadOnly Lock As New Object()
    Public ServerName As String = Environment.MachineName.ToUpperInvariant()
    Public ReadOnly Databases As New List(Of Database)
    ''' <summary>Server-level DDL triggers and event notifications.</summary>
    Public ReadOnly ServerObjects As New List(Of DbObject)
    Private _nextSpid As Integer = 51
    Private _nextObjectId As Integer = 245575913
    Private _nextDbId As Integer = 1

    Public Sub New()
        For Each n In {"master", "tempdb", "model", "msdb"}
            Dim db = New Database(n, _nextDbId) With {.IsSystem = True}
            _nextDbId += 1
            Databases.Add(db)
        Next
    End Sub

    Public Function NextObjectId() As Integer
        _nextObjectId += 16
        Return _nextObjectId
    End Function

    Public Function FindDatabase(name As String) As Database
        Return Databases.FirstOrDefault(Function(d) String.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function NewSession(login As String) As Session
        SyncLock Lock
            _nextSpid += 1
            ' Every new session starts in master. SQL Server starts it in the login's default
            ' database.
            Return New Session With {.Id = _nextSpid, .Login = login, .Database = Databases(0), .Engine = Me}
        End SyncLock
    End Function

    Public Sub EndSession(s As Session)
        SyncLock Lock
            If s.TranCount > 0 Then Rollback(s)
        End SyncLock
    End Sub

    Public Sub Rollback(s As Session)
        For i As Integer = s.Undo.Count - 1 To 0 Step -1
            s.Undo(i)()
        Next
        s.Undo.Clear()
        s.TranCount = 0
        s.LastTranCommitted = False
    End Sub

    Public Shared Function QuoteName(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ' ------------------------------------------------------------ entry points
    Public Sub Execute(session As Session, sql As String, sink As IResultSink)
        SyncLock Lock
            Dim stmts = New Parser(sql).ParseBatch()
            Dim ctx As New Ctx With {.Engine = Me, .Session = session, .Sink = sink}
            Try
                ' Any SqlError ends the rest of the batch here. SQL Server goes on with the next
                ' statement after most statement-level errors, such as a constraint violation.
                RunList(stmts, ctx)
            Catch r As ReturnSignal
            Catch ex As SqlError
                session.LastError = ex.Number
                If session.TranCount > 0 AndAlso session.Options.Contains("XACT_ABORT") Then Rollback(session)
                Throw
            End Try
        End SyncLock
    End Sub

    Public Function ExecuteRpc(session As Session, procName As String, args As List(Of RpcParam), sink As IResultSink) As Integer
        SyncLock Lock
            Try
                Dim ctx As New Ctx With {.Engine = Me, .Session = session, .Sink = sink, .InProc = True}
                Dim callArgs As New List(Of ExecArg)
                For Each rp In args
                    callArgs.Add(New ExecArg With {.Name = If(rp.Name = "", Nothing, ParamKey(rp.Name)), .Value = New LiteralExpr With {.Value = rp.Value}, .IsOutput = rp.IsOutput, .IsDefault = rp.IsDefault})
                Next
                If procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                    Dim results = RunSpExecuteSql(callArgs, ctx)
                    For i As Integer = 0 To args.Count - 1
                        If args(i).IsOutput AndAlso results.ContainsKey(callArgs(i)) Then args(i).Value = results(callArgs(i))
                    Next
                    Return 0
                End If
                Dim proc = ResolveProc(New Parser(procName).ParseObjNamePublic(), ctx)
                Dim outputs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                Dim status = CallProc(proc, callArgs, ctx, outputs)
                For Each rp In args
                    If rp.IsOutput AndAlso outputs.ContainsKey(ParamKey(rp.Name)) Then rp.Value = outputs(ParamKey(rp.Name))
                Next
                Return status
            Catch ex As SqlError
                If session.TranCount > 0 AndAlso session.Options.Contains("XACT_ABORT") Then Rollback(session)
                Throw
            End Try
        End SyncLock
    End Function

    Private Shared Function ParamKey(name As String) As String
        Return If(name.StartsWith("@"), name, "@" & name)
    End Function

    ' ------------------------------------------------------------ statements
    Public Sub RunList(stmts As IEnumerable(Of Stmt), ctx As Ctx)
        For Each s In stmts
            Try
                RunStmt(s, ctx)
            Catch ex As SqlError
                If ex.LineNumber <= 1 Then ex.LineNumber = s.Line
                If ex.ProcName = "" Then ex.ProcName = ctx.ProcName
                Throw
            End Try
        Next
    End Sub

    Private Sub Done(ctx As Ctx, count As Long, Optional hasCount As Boolean = True)
        ctx.Session.RowCount = count
        ctx.Sink.Done(count, hasCount AndAlso Not ctx.Session.Options.Contains("NOCOUNT"), ctx.InProc)
    End Sub

    Public Sub RunStmt(s As Stmt, ctx As Ctx)
        Select Case True
            Case TypeOf s Is BlockStmt : RunList(CType(s, BlockStmt).Body, ctx)
            Case TypeOf s Is SelectStmt : RunSelect(CType(s, SelectStmt), ctx)
            Case TypeOf s Is InsertStmt : Done(ctx, RunInsert(CType(s, InsertStmt), ctx))
            Case TypeOf s Is UpdateStmt : Done(ctx, RunUpdate(CType(s, UpdateStmt), ctx))
            Case TypeOf s Is DeleteStmt : Done(ctx, RunDelete(CType(s, DeleteStmt), ctx))
            Case TypeOf s Is DeclareStmt
                Dim d = CType(s, DeclareStmt)
                For i As Integer = 0 To d.Names.Count - 1
                    ctx.Vars(d.Names(i)) = New Variable With {.Type = d.Types(i), .Value = If(d.Inits(i) Is Nothing, Nothing, ConvertTo(d.Inits(i).Eval(ctx), d.Types(i)))}
                Next
            Case TypeOf s Is SetVarStmt
                Dim sv = CType(s, SetVarStmt)
                Dim value = sv.Value.Eval(ctx)
                Dim v = GetVar(ctx, sv.Name)
                If sv.Op <> "=" Then value = Arith(sv.Op.Substring(0, 1), v.Value, value)
                v.Value = ConvertTo(value, v.Type)
            Case TypeOf s Is SetOptionStmt
                Dim so = CType(s, SetOptionStmt)
                For Each o In so.Options
                    If so.OnOff = "ON" Then ctx.Session.Options.Add(o) Else ctx.Session.Options.Remove(o)
                Next
            Case TypeOf s Is IfStmt
                Dim i = CType(s, IfStmt)
                If Truthy(i.Cond.Eval(ctx)) Then
                    RunStmt(i.ThenStmt, ctx)
                ElseIf i.ElseStmt IsNot Nothing Then
                    RunStmt(i.ElseStmt, ctx)
                End If
            Case TypeOf s Is WhileStmt
                Dim w = CType(s, WhileStmt)
                While Truthy(w.Cond.Eval(ctx))
                    Try
                        RunStmt(w.Body, ctx)
                    Catch l As LoopSignal
                        If l.IsBreak Then Exit While
                    End Try
                End While
            Case TypeOf s Is SimpleStmt
                RunSimple(CType(s, SimpleStmt).Kind, ctx)
            Case TypeOf s Is ReturnStmt
                Dim r = CType(s, ReturnStmt)
                Throw New ReturnSignal With {.Value = If(r.Value Is Nothing, Nothing, r.Value.Eval(ctx))}
            Case TypeOf s Is PrintStmt
                ctx.Sink.Message(0, 0, If(ToText(CType(s, PrintStmt).Value.Eval(ctx)), ""))
            Case TypeOf s Is RaiseErrorStmt : RunRaiseError(CType(s, RaiseErrorStmt), ctx)
            Case TypeOf s Is TryStmt
                Dim t = CType(s, TryStmt)
                Try
                    RunStmt(t.TryBlock, ctx)
                Catch ex As SqlError
                    ctx.ErrorInfo = ex
                    ctx.Session.LastError = ex.Number
                    RunStmt(t.CatchBlock, ctx)
                End Try
            Case TypeOf s Is ExecStmt : RunExec(CType(s, ExecStmt), ctx)
            Case TypeOf s Is UseStmt
                If ctx.InProc Then Throw New SqlError(154, 15, "a USE database statement is not allowed in a procedure, function or trigger.")
                Dim name = CType(s, UseStmt).Database
                Dim db = FindDatabase(name)
                If db Is Nothing Then Throw New SqlError(911, 16, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
                Dim old = ctx.Session.Database.Name
                ctx.Session.Database = db
                ctx.Sink.DatabaseChanged(old, db.Name)
            Case TypeOf s Is ReceiveStmt : RunReceive(CType(s, ReceiveStmt), ctx)
            Case TypeOf s Is WaitDelayStmt
                Dim text = ToText(CType(s, WaitDelayStmt).Value.Eval(ctx))
                Dim ts As TimeSpan
                ' Delays of a minute or more are skipped outright. Because Monitor.Wait also
                ' returns on any PulseAll of Lock, a wait can end early, whereas SQL Server's
                ' WAITFOR DELAY waits the full time.
                If TimeSpan.TryParse(text, ts) AndAlso ts.TotalSeconds < 60 Then Threading.Monitor.Wait(Lock, ts)
            Case TypeOf s Is DdlStmt : RunDdl(CType(s, DdlStmt), ctx)
            Case Else
                Throw New SqlError(50000, 16, "Statement not supported by this server.")
        End Select
    End Sub

    Private Function GetVar(ctx As Ctx, name As String) As Variable
        Dim v As Variable = Nothing
        If Not ctx.Vars.TryGetValue(name, v) Then Throw New SqlError(137, 15, "Must declare the scalar variable """ & name & """.")
        Return v
    End Function

    Private Sub RunSimple(kind As String, ctx As Ctx)
        Dim s = ctx.Session
        Select Case kind
            Case "BREAK" : Throw New LoopSignal With {.IsBreak = True}
            Case "CONTINUE" : Throw New LoopSignal()
            Case "BEGINTRAN" : s.TranCount += 1
            Case "COMMIT"
                If s.TranCount = 0 Then Throw New SqlError(3902, 16, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                s.TranCount -= 1
                If s.TranCount = 0 Then s.Undo.Clear() : s.LastTranCommitted = True
            Case "ROLLBACK"
                If s.TranCount = 0 Then Throw New SqlError(3903, 16, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                Rollback(s)
        End Select
    End Sub

    Private Sub RunRaiseError(r As RaiseErrorStmt, ctx As Ctx)
        If r.IsThrow Then
            If r.Args.Count = 0 Then
                If ctx.ErrorInfo Is Nothing Then Throw New SqlError(10704, 16, "To rethrow an error, a THROW statement must be used inside a CATCH block.")
                Throw ctx.ErrorInfo
            End If
            ' No range check is made on the error number. SQL Server rejects THROW numbers below
            ' 50000.
            Dim e As New SqlError(CInt(ToNumber(r.Args(0).Eval(ctx), True)), 16, ToText(r.Args(1).Eval(ctx)))
            e.State = CInt(ToNumber(r.Args(2).Eval(ctx), True))
            Throw e
        End If
        Dim msg = r.Args(0).Eval(ctx)
        Dim severity As Integer = CInt(ToNumber(r.Args(1).Eval(ctx), True))
        Dim text As String
        Dim number As Integer = 50000
        ' A numeric message id gets a fixed text here. SQL Server looks the number up in
        ' sys.messages.
        If IsNumeric(msg) Then
            number = CInt(ToNumber(msg, True))
            text = "Error " & number & " was raised."
        Else
            text = FormatMessage(ToText(msg), r.Args.Skip(3).Select(Function(a) a.Eval(ctx)).ToList())
        End If
        If severity <= 10 Then
            ctx.Sink.Message(number, severity, text)
            Return
        End If
        Dim err As New SqlError(number, severity, text)
        If r.Args.Count > 2 Then err.State = CInt(ToNumber(r.Args(2).Eval(ctx), True))
        Throw err
    End Sub

    ''' <summary>RAISERROR's printf-style message: %s, %d, %i, %u with optional width.</summary>
    Private Shared Function FormatMessage(format As String, args As List(Of Object)) As String
        Dim i As Integer = 0
        ' Flags, width and precision are matched but dropped, and %o, %x and %X print the value as
        ' plain text. SQL Server pads to the width and prints those in octal or hexadecimal.
        Return Regex.Replace(format, "%[-+ 0#]*\d*(?:\.\d+)?(?:h|l)?([sdiuoxX%])",
            Function(m)
                If m.Groups(1).Value = "%" Then Return "%"
                Dim v = If(i < args.Count, args(i), Nothing)
                i += 1
                Return If(v Is Nothing, "(null)", ToText(v))
            End Function)
    End Function

    ' ------------------------------------------------------------ EXEC and procedures
    Private Sub RunExec(e As ExecStmt, ctx As Ctx)
        If e.Dynamic IsNot Nothing Then
            Dim sql = ToText(e.Dynamic.Eval(ctx))
            Dim stmts = New Parser(sql).ParseBatch()
            ' A USE inside the dynamic batch changes ctx.Session.Database and stays in effect
            ' after the batch ends. In SQL Server the database context reverts when EXEC(...)
            ' returns.
            Dim inner As New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = ctx.Sink, .InProc = ctx.InProc}
            Try
                RunList(stmts, inner)
            Catch r As ReturnSignal
            End Try
            Return
        End If
        Dim name As ObjName = e.Proc
        If e.ProcVar IsNot Nothing Then name = New Parser(ToText(GetVar(ctx, e.ProcVar).Value)).ParseObjNamePublic()
        If name.Name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim results = RunSpExecuteSql(e.Args, ctx)
            For Each a In e.Args
                If a.IsOutput AndAlso TypeOf a.Value Is VarExpr AndAlso results.ContainsKey(a) Then
                    Dim v = GetVar(ctx, CType(a.Value, VarExpr).Name)
                    v.Value = ConvertTo(results(a), v.Type)
                End If
            Next
            Return
        End If
        Dim proc = ResolveProc(name, ctx)
        Dim args As New List(Of ExecArg)
        For Each a In e.Args
            args.Add(New ExecArg With {.Name = a.Name, .IsOutput = a.IsOutput, .IsDefault = a.IsDefault,
                                       .Value = If(a.Value Is Nothing, Nothing, New LiteralExpr With {.Value = a.Value.Eval(ctx)})})
        Next
        Dim outputs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim status = CallProc(proc, args, ctx, outputs)
        For Each a In e.Args
            If a.IsOutput AndAlso TypeOf a.Value Is VarExpr Then
                Dim key As String = a.Name
                If key Is Nothing Then
                    Dim idx = e.Args.IndexOf(a)
                    Dim defs = ModuleOf(proc).Params
                    If idx < defs.Count Then key = defs(idx).Name
                End If
                If key IsNot Nothing AndAlso outputs.ContainsKey(key) Then
                    Dim v = GetVar(ctx, CType(a.Value, VarExpr).Name)
                    v.Value = ConvertTo(outputs(key), v.Type)
                End If
            End If
        Next
        If e.ReturnVar IsNot Nothing Then GetVar(ctx, e.ReturnVar).Value = status
    End Sub

    ''' <summary>
    ''' sp_executesql: runs the statement with the parameters its declaration list names, each bound
    ''' to an argument by name or else by position; returns each bound argument's value after the run.
    ''' </summary>
    Private Function RunSpExecuteSql(args As List(Of ExecArg), ctx As Ctx) As Dictionary(Of ExecArg, Object)
        Dim vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
        Dim bound As New Dictionary(Of ExecArg, String)
        Dim defs As List(Of ParamDef) = If(args.Count > 1, New Parser(ToText(args(1).Value.Eval(ctx))).ParseParamList(), New List(Of ParamDef))
        For i As Integer = 0 To defs.Count - 1
            Dim d = defs(i)
            Dim a = args.Skip(2).FirstOrDefault(Function(x) x.Name IsNot Nothing AndAlso ParamKey(x.Name).Equals(d.Name, StringComparison.OrdinalIgnoreCase))
            If a Is Nothing AndAlso i + 2 < args.Count AndAlso args(i + 2).Name Is Nothing Then a = args(i + 2)
            If a IsNot Nothing Then bound(a) = d.Name
            vars(d.Name) = New Variable With {.Type = d.Type, .Value = If(a Is Nothing OrElse a.Value Is Nothing, Nothing, ConvertTo(a.Value.Eval(ctx), d.Type))}
        Next
        Dim inner As New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = ctx.Sink, .InProc = True, .Vars = vars}
        Try
            RunList(New Parser(ToText(args(0).Value.Eval(ctx))).ParseBatch(), inner)
        Catch r As ReturnSignal
        End Try
        Return bound.ToDictionary(Function(kv) kv.Key, Function(kv) vars(kv.Value).Value)
    End Function

    Public Function ResolveProc(name As ObjName, ctx As Ctx) As DbObject
        Dim o = ResolveObject(name, ctx, False)
        If o Is Nothing AndAlso name.Name.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) AndAlso name.Db = "" Then
            o = FindDatabase("master").Objects.FirstOrDefault(Function(x) x.Name.Equals(name.Name, StringComparison.OrdinalIgnoreCase))
        End If
        If o Is Nothing OrElse o.Kind <> "PROCEDURE" Then Throw New SqlError(2812, 16, "Could not find stored procedure '" & name.ToString() & "'.")
        Return o
    End Function

    ''' <summary>The module's definition parsed with its body, on first use.</summary>
    Public Function ModuleOf(o As DbObject) As DdlStmt
        If o.Parsed Is Nothing Then
            Dim stmts = New Parser(o.Definition, True).ParseBatch()
            o.Parsed = CType(stmts.First(Function(x) TypeOf x Is DdlStmt), DdlStmt)
        End If
        Return o.Parsed
    End Function

    Public Function CallProc(proc As DbObject, args As List(Of ExecArg), ctx As Ctx, outputs As Dictionary(Of String, Object)) As Integer
        Dim m = ModuleOf(proc)
        Dim inner As New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = ctx.Sink, .InProc = True, .ProcName = proc.Name, .Db = proc.Db, .EventData = ctx.EventData}
        Dim positional As Integer = 0
        Dim supplied As New Dictionary(Of String, ExecArg)(StringComparer.OrdinalIgnoreCase)
        For Each a In args
            ' A positional argument is accepted after named ones. SQL Server rejects that with an
            ' error asking for the @name = value form.
            If a.Name Is Nothing Then
                If positional >= m.Params.Count Then Throw New SqlError(8144, 16, "Procedure or function " & proc.Name & " has too many arguments specified.")
                supplied(m.Params(positional).Name) = a
                positional += 1
            Else
                If Not m.Params.Any(Function(p) p.Name.Equals(a.Name, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New SqlError(8145, 16, a.Name & " is not a parameter for procedure " & proc.Name & ".")
                End If
                supplied(a.Name) = a
            End If
        Next
        For Each p In m.Params
            Dim a As ExecArg = Nothing
            Dim value As Object
            If supplied.TryGetValue(p.Name, a) AndAlso Not a.IsDefault Then
                value = If(a.Value Is Nothing, Nothing, a.Value.Eval(ctx))
            ElseIf p.HasDefault Then
                value = p.DefaultExpr.Eval(inner)
            Else
                Throw New SqlError(201, 16, "Procedure or function '" & proc.Name & "' expects parameter '" & p.Name & "', which was not supplied.")
            End If
            inner.Vars(p.Name) = New Variable With {.Type = p.Type, .Value = ConvertTo(value, p.Type)}
        Next
        Dim status As Integer = 0
        Try
            RunList(m.Body, inner)
        Catch r As ReturnSignal
            If r.Value IsNot Nothing Then status = CInt(ToNumber(r.Value, True))
        End Try
        For Each p In m.Params
            If p.IsOutput Then outputs(p.Name) = inner.Vars(p.Name).Value
        Next
        Return status
    End Function

    ''' <summary>A scalar user-defined function call.</summary>
    Public Function CallFunction(f As DbObject, args As List(Of Object), ctx As Ctx) As Object
        Dim m = ModuleOf(f)
        Dim inner As New Ctx With {.Engine = Me, .Session = ctx.Session, .Sink = NullSink.Instance, .InProc = True, .ProcName = f.Name, .Db = f.Db}
        For i As Integer = 0 To m.Params.Count - 1
            Dim p = m.Params(i)
            ' Missing trailing arguments fall back to the parameter's default or to NULL. SQL
            ' Server requires every argument in a scalar function call, with DEFAULT written out
            ' where the default is wanted.
            Dim v As Object = If(i < args.Count, args(i), If(p.HasDefault, p.DefaultExpr.Eval(inner), Nothing))
            inner.Vars(p.Name) = New Variable With {.Type = p.Type, .Value = ConvertTo(v, p.Type)}
        Next
        Try
            RunList(m.Body, inner)
        Catch r As ReturnSignal
            Return ConvertTo(r.Value, CType(m.Opt("RETURNS"), SqlType))
        End Try
        Return Nothing
    End Function

    ' ------------------------------------------------------------ names
    Public Function DbOf(name As ObjName, ctx As Ctx) As Database
        If name.Db = "" Then Return ctx.CurrentDb
        Dim db = FindDatabase(name.Db)
        If db Is Nothing Then Throw New SqlError(911, 16, "Database '" & name.Db & "' does not exist. Make sure that the name is entered correctly.")
        Return db
    End Function

    Public Function SchemaIdOf(name As ObjName, db As Database, Optional mustExist As Boolean = True) As Integer
        ' An unqualified name is looked up only in dbo. SQL Server tries the user's default schema
        ' first.
        Dim schemaName As String = If(name.Schema = "", "dbo", name.Schema)
        Dim s = db.SchemaByName(schemaName)
        If s Is Nothing Then
            If mustExist Then Throw New SqlError(2760, 16, "The specified schema name """ & schemaName & """ either does not exist or you do not have permission to use it.")
            Return -1
        End If
        Return s.Id
    End Function

    ''' <summary>An object in sys.objects by its one- to three-part name; synonyms are followed when asked.</summary>
    Public Function ResolveObject(name As ObjName, ctx As Ctx, Optional followSynonyms As Boolean = True) As DbObject
        Dim db = DbOf(name, ctx)
        Dim sid = SchemaIdOf(name, db, False)
        If sid < 0 Then Return Nothing
        Dim o = db.FindObject(sid, name.Name)
        If o IsNot Nothing AndAlso followSynonyms AndAlso o.Kind = "SYNONYM" Then
            Dim target = New Parser(o.OptText("BASE")).ParseObjNamePublic()
            If target.Db = "" Then target.Parts.Insert(0, db.Name)
            If target.Schema = "" Then target.Parts.Insert(1, "dbo")
            Return ResolveObject(target, ctx, False)
        End If
        Return o
    End Function
End Class

Partial Public Class Ctx
    Public Db As Database
    Public ReadOnly Property CurrentDb As Database
        Get
            Return If(Db, Session.Database)
        End Get
    End Property
End Class
