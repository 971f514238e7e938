' Stand-in for SQL Server: a recursive-descent parser for the T-SQL this stand-in runs. Module
' bodies (procedures, functions, views, triggers) are kept as text and parsed when first used.
Imports System.Globalization

Public Class Parser
    Private ReadOnly _toks As List(Of Token)
    Private _p As Integer
    Private ReadOnly _src As String
    Private ReadOnly _parseBodies As Boolean

    Private Shared ReadOnly StatementWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "USE", "IF", "ELSE", "BEGIN", "END", "DECLARE", "SET",
        "EXEC", "EXECUTE", "PRINT", "RAISERROR", "RETURN", "WHILE", "BREAK", "CONTINUE", "COMMIT", "ROLLBACK", "GRANT", "DENY",
        "REVOKE", "WAITFOR", "RECEIVE", "SAVE", "TRUNCATE", "ENABLE", "DISABLE", "THROW", "GO", "MERGE", "SEND", "CHECKPOINT", "DBCC"}

    Private Shared ReadOnly Reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "JOIN",
        "ON", "AND", "OR", "NOT", "AS", "INTO", "VALUES", "OFFSET", "FETCH", "WITH", "OPTION", "THEN", "WHEN", "CASE", "IS", "IN",
        "LIKE", "BETWEEN", "EXISTS", "NULL", "FOR", "OVER", "TOP", "DISTINCT", "ALL", "ESCAPE", "PERCENT", "DEFAULT", "COLLATE", "BY",
        "OUTPUT", "OUT", "TO", "APPLY", "PIVOT", "UNPIVOT", "TIMEOUT", "READONLY", "WINDOW"}

    Public Sub New(sql As String, Optional parseBodies As Boolean = False)
        _src = sql
        _toks = Lexer.Tokenize(sql)
        _parseBodies = parseBodies
    End Sub

    ' ------------------------------------------------------------ token helpers
    Private Function Peek(Optional k As Integer = 0) As Token
        Return _toks(Math.Min(_p + k, _toks.Count - 1))
    End Function
    Private Function NextTok() As Token
        Dim t = Peek()
        If _p < _toks.Count - 1 Then _p += 1
        Return t
    End Function
    Private Function IsW(ParamArray words As String()) As Boolean
        Return Peek().IsWord(words)
    End Function
    Private Function Accept(ParamArray words As String()) As Boolean
        If Peek().IsWord(words) Then _p += 1 : Return True
        Return False
    End Function
    Private Sub Expect(word As String)
        If Not Accept(word) Then Throw SyntaxError()
    End Sub
    Private Function AcceptOp(op As String) As Boolean
        If Peek().IsOp(op) Then _p += 1 : Return True
        Return False
    End Function
    Private Sub ExpectOp(op As String)
        If Not AcceptOp(op) Then Throw SyntaxError()
    End Sub
    Private Function AtEnd() As Boolean
        Return Peek().Kind = TokKind.EOF
    End Function
    Public Function SyntaxError() As SqlError
        Dim t = Peek()
        Dim e As New SqlError(102, 15, If(t.Kind = TokKind.EOF, "Incorrect syntax near the end of the statement.", "Incorrect syntax near '" & t.Text & "'."))
        e.LineNumber = LineAt(t.Pos)
        Return e
    End Function
    Private Function LineAt(pos As Integer) As Integer
        Dim n As Integer = 1
        For i As Integer = 0 To Math.Min(pos, _src.Length) - 1
            If _src(i) = vbLf Then n += 1
        Next
        Return n
    End Function
    Private Function IsStatementStart() As Boolean
        Dim t = Peek()
        Return t.Kind = TokKind.EOF OrElse t.IsOp(";") OrElse (t.Kind = TokKind.Ident AndAlso StatementWords.Contains(t.Text))
    End Function

    Private Function Ident() As String
        Dim t = Peek()
        If t.Kind = TokKind.Ident OrElse t.Kind = TokKind.QIdent Then _p += 1 : Return t.Text
        Throw SyntaxError()
    End Function

    Private Function ParseObjName() As ObjName
        Dim n As New ObjName()
        n.Parts.Add(Ident())
        While Peek().IsOp(".")
            _p += 1
            If Peek().IsOp(".") Then n.Parts.Add("") : Continue While
            n.Parts.Add(Ident())
        End While
        Return n
    End Function

    Public Function ParseObjNamePublic() As ObjName
        Return ParseObjName()
    End Function

    Private Sub SkipParens()
        ExpectOp("(")
        Dim depth As Integer = 1
        While depth > 0 AndAlso Not AtEnd()
            Dim t = NextTok()
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
        End While
    End Sub

    Private Sub SkipToStatementEnd()
        Dim depth As Integer = 0
        While Not AtEnd()
            If depth = 0 AndAlso IsStatementStart() Then Exit While
            Dim t = NextTok()
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
        End While
    End Sub

    Private Function Finish(Of T As Stmt)(s As T, start As Token) As T
        s.Source = _src
        s.StartPos = start.Pos
        s.EndPos = If(_p > 0, _toks(_p - 1).EndPos, start.EndPos)
        If s.EndPos < s.StartPos Then s.EndPos = s.StartPos
        s.Line = LineAt(start.Pos)
        Return s
    End Function

    ' ------------------------------------------------------------ statements
    Public Function ParseBatch() As List(Of Stmt)
        Dim list As New List(Of Stmt)
        Dim first As Boolean = True
        While Not AtEnd()
            If AcceptOp(";") Then Continue While
            If first AndAlso (Peek().Kind = TokKind.Ident OrElse Peek().Kind = TokKind.QIdent) AndAlso Not StatementWords.Contains(Peek().Text) AndAlso Not IsW("WITH") Then
                Dim start = Peek()
                Dim ex As New ExecStmt()
                ex.Proc = ParseObjName()
                ParseExecArgs(ex)
                list.Add(Finish(ex, start))
            Else
                list.Add(ParseStatement())
            End If
            first = False
        End While
        Return list
    End Function

    Public Function ParseStatement() As Stmt
        While AcceptOp(";")
        End While
        Dim start = Peek()
        If start.IsOp("(") Then Return Finish(New SelectStmt With {.Query = ParseQuery()}, start)
        If start.Kind <> TokKind.Ident Then Throw SyntaxError()
        Select Case start.Text.ToUpperInvariant()
            Case "SELECT"
                Return Finish(New SelectStmt With {.Query = ParseQuery()}, start)
            Case "INSERT" : Return ParseInsert()
            Case "UPDATE" : Return ParseUpdate()
            Case "DELETE" : Return ParseDelete()
            Case "TRUNCATE"
                NextTok() : Expect("TABLE")
                Return Finish(New DeleteStmt With {.Target = ParseObjName(), .Truncate = True}, start)
            Case "DECLARE" : Return ParseDeclare()
            Case "SET" : Return ParseSet()
            Case "IF"
                NextTok()
                Dim s As New IfStmt With {.Cond = ParseExpr()}
                s.ThenStmt = ParseStatement()
                While AcceptOp(";")
                End While
                If Accept("ELSE") Then s.ElseStmt = ParseStatement()
                Return Finish(s, start)
            Case "WHILE"
                NextTok()
                Dim s As New WhileStmt With {.Cond = ParseExpr()}
                s.Body = ParseStatement()
                Return Finish(s, start)
            Case "BEGIN" : Return ParseBegin()
            Case "END"
                ' END CONVERSATION is only parsed and becomes a no-op here, whereas SQL Server
                ' ends the Service Broker conversation.
                If Peek(1).IsWord("CONVERSATION") Then
                    NextTok() : NextTok() : ParseExpr()
                    If Accept("WITH") Then
                        If Accept("CLEANUP") Then
                        Else
                            Expect("ERROR") : ExpectOp("=") : ParseExpr() : Expect("DESCRIPTION") : ExpectOp("=") : ParseExpr()
                        End If
                    End If
                    Return Finish(New SimpleStmt With {.Kind = "NOOP"}, start)
                End If
                Throw SyntaxError()
            Case "RETURN"
                NextTok()
                Dim s As New ReturnStmt()
                If Not IsStatementStart() AndAlso Not Peek().IsOp(")") Then s.Value = ParseExpr()
                Return Finish(s, start)
            Case "BREAK", "CONTINUE"
                NextTok()
                Return Finish(New SimpleStmt With {.Kind = start.Text.ToUpperInvariant()}, start)
            Case "PRINT"
                NextTok()
                Return Finish(New PrintStmt With {.Value = ParseExpr()}, start)
            Case "RAISERROR"
                NextTok()
                Dim s As New RaiseErrorStmt()
                ExpectOp("(")
                Do
                    s.Args.Add(ParseExpr())
                Loop While AcceptOp(",")
                ExpectOp(")")
                ' RAISERROR options such as NOWAIT or LOG are read as identifiers and not kept.
                If Accept("WITH") Then
                    Do
                        Ident()
                    Loop While AcceptOp(",")
                End If
                Return Finish(s, start)
            Case "THROW"
                NextTok()
                Dim s As New RaiseErrorStmt With {.IsThrow = True}
                If Not IsStatementStart() Then
                    Do
                        s.Args.Add(ParseExpr())
                    Loop While AcceptOp(",")
                End If
                Return Finish(s, start)
            Case "EXEC", "EXECUTE" : Return ParseExec()
            Case "USE"
                NextTok()
                Return Finish(New UseStmt With {.Database = Ident()}, start)
            Case "COMMIT", "ROLLBACK", "SAVE"
                NextTok()
                Accept("TRAN", "TRANSACTION", "WORK")
                ' The transaction or savepoint name is read and dropped, so ROLLBACK TRANSACTION
                ' with a savepoint name is not told apart from a full rollback. SAVE TRANSACTION
                ' becomes a no-op, whereas SQL Server records a savepoint there.
                If Peek().Kind = TokKind.Var OrElse (Peek().Kind = TokKind.Ident AndAlso Not StatementWords.Contains(Peek().Text)) Then NextTok()
                Dim kind As String = start.Text.ToUpperInvariant()
                Return Finish(New SimpleStmt With {.Kind = If(kind = "SAVE", "NOOP", kind)}, start)
            Case "WAITFOR"
                NextTok()
                ' WAITFOR TIME builds the same node as WAITFOR DELAY, so the time-of-day meaning
                ' that SQL Server gives it is not kept.
                If Accept("DELAY", "TIME") Then Return Finish(New WaitDelayStmt With {.Value = ParseExpr()}, start)
                ExpectOp("(")
                Dim r = ParseReceive()
                ExpectOp(")")
                r.IsWait = True
                If AcceptOp(",") Then Expect("TIMEOUT") : r.Timeout = ParseExpr()
                Return Finish(r, start)
            Case "RECEIVE" : Return Finish(ParseReceive(), start)
            Case "CREATE", "ALTER", "DROP" : Return ParseDdl()
            Case "ENABLE", "DISABLE"
                NextTok()
                Dim s As New DdlStmt With {.Action = start.Text.ToUpperInvariant(), .Kind = "TRIGGER"}
                Expect("TRIGGER")
                If Accept("ALL") Then
                    s.Opt("ALL") = True
                Else
                    Do
                        s.Names.Add(ParseObjName())
                    Loop While AcceptOp(",")
                End If
                Expect("ON")
                If Accept("DATABASE") Then
                    s.Scope = "DATABASE"
                ElseIf Accept("ALL") Then
                    Expect("SERVER") : s.Scope = "SERVER"
                Else
                    s.OnName = ParseObjName()
                End If
                Return Finish(s, start)
            Case "GRANT", "DENY", "REVOKE"
                NextTok()
                Dim depth As Integer = 0
                ' GRANT, DENY and REVOKE are read up to the principal list and become no-ops here,
                ' whereas SQL Server changes permissions.
                While Not AtEnd() AndAlso Not (depth = 0 AndAlso (IsW("TO") OrElse (IsW("FROM") AndAlso start.IsWord("REVOKE"))))
                    Dim t = NextTok()
                    If t.IsOp("(") Then depth += 1
                    If t.IsOp(")") Then depth -= 1
                End While
                NextTok()
                Do
                    Ident()
                Loop While AcceptOp(",")
                If Accept("WITH") Then Expect("GRANT") : Expect("OPTION")
                Accept("CASCADE")
                If Accept("AS") Then Ident()
                Return Finish(New SimpleStmt With {.Kind = "NOOP"}, start)
            ' These are skipped to the next statement as no-ops: SEND queues no message and DBCC
            ' runs no check here, unlike SQL Server.
            Case "SEND", "CHECKPOINT", "DBCC", "GO"
                NextTok()
                SkipToStatementEnd()
                Return Finish(New SimpleStmt With {.Kind = "NOOP"}, start)
        End Select
        Throw SyntaxError()
    End Function

    Private Function ParseBegin() As Stmt
        Dim start = NextTok()
        If Accept("TRAN", "TRANSACTION") Then
            If Peek().Kind = TokKind.Var OrElse (Peek().Kind = TokKind.Ident AndAlso Not StatementWords.Contains(Peek().Text) AndAlso Not IsW("WITH")) Then NextTok()
            If Accept("WITH") Then Expect("MARK") : If Peek().Kind = TokKind.Str Then NextTok()
            Return Finish(New SimpleStmt With {.Kind = "BEGINTRAN"}, start)
        End If
        ' BEGIN DISTRIBUTED TRANSACTION gives the same node as a local BEGIN TRANSACTION here,
        ' whereas SQL Server starts a distributed transaction.
        If Accept("DISTRIBUTED") Then
            Accept("TRAN", "TRANSACTION")
            Return Finish(New SimpleStmt With {.Kind = "BEGINTRAN"}, start)
        End If
        ' BEGIN DIALOG opens no conversation here; the statement is skipped as a no-op.
        If IsW("DIALOG", "CONVERSATION") Then
            SkipToStatementEnd()
            Return Finish(New SimpleStmt With {.Kind = "NOOP"}, start)
        End If
        If Accept("TRY") Then
            Dim s As New TryStmt With {.TryBlock = ParseBlockUntilEnd("TRY")}
            Expect("BEGIN") : Expect("CATCH")
            s.CatchBlock = ParseBlockUntilEnd("CATCH")
            Return Finish(s, start)
        End If
        Return Finish(ParseBlockUntilEnd(Nothing), start)
    End Function

    Private Function ParseBlockUntilEnd(suffix As String) As BlockStmt
        Dim b As New BlockStmt()
        Dim start = Peek()
        Do
            While AcceptOp(";")
            End While
            If AtEnd() Then Throw SyntaxError()
            If IsW("END") AndAlso Not Peek(1).IsWord("CONVERSATION") Then Exit Do
            b.Body.Add(ParseStatement())
        Loop
        Expect("END")
        If suffix IsNot Nothing Then Expect(suffix)
        Return Finish(b, start)
    End Function

    Private Function ParseDeclare() As Stmt
        Dim start = NextTok()
        Dim s As New DeclareStmt()
        Do
            If Peek().Kind <> TokKind.Var Then Throw SyntaxError()
            s.Names.Add(NextTok().Text)
            Accept("AS")
            ' Cursor and table variables are refused with error 50000 here, though SQL Server
            ' accepts both.
            If IsW("CURSOR", "TABLE") Then Throw New SqlError(50000, 16, "DECLARE " & Peek().Text & " is not supported by this server.")
            s.Types.Add(ParseType())
            s.Inits.Add(If(AcceptOp("="), ParseExpr(), Nothing))
        Loop While AcceptOp(",")
        Return Finish(s, start)
    End Function

    Private Function ParseSet() As Stmt
        Dim start = NextTok()
        If Peek().Kind = TokKind.Var Then
            Dim s As New SetVarStmt With {.Name = NextTok().Text}
            Dim op = NextTok()
            ' With only these operators, SET @v %= 1 and the bitwise compound forms are syntax
            ' errors here, though SQL Server accepts them.
            If Not {"=", "+=", "-=", "*=", "/="}.Contains(op.Text) OrElse op.Kind <> TokKind.Op Then _p -= 1 : Throw SyntaxError()
            s.Op = op.Text
            s.Value = ParseExpr()
            Return Finish(s, start)
        End If
        Dim o As New SetOptionStmt()
        ' SET TRANSACTION ISOLATION LEVEL is read and returns an option statement with no options,
        ' so the level that SQL Server would switch to is not kept.
        If Accept("TRANSACTION") Then
            Expect("ISOLATION") : Expect("LEVEL")
            NextTok()
            If Peek().Kind = TokKind.Ident AndAlso Not StatementWords.Contains(Peek().Text) Then NextTok()
            Return Finish(o, start)
        End If
        Do
            o.Options.Add(Ident().ToUpperInvariant())
        Loop While AcceptOp(",")
        Dim v = NextTok()
        o.OnOff = v.Text.ToUpperInvariant()
        Return Finish(o, start)
    End Function

    Private Function ParseExec() As Stmt
        Dim start = NextTok()
        Dim s As New ExecStmt()
        If Peek().IsOp("(") Then
            NextTok()
            s.Dynamic = ParseExpr()
            ExpectOp(")")
            ' The EXECUTE AS context in EXEC(...) AS LOGIN or USER = ... is read and dropped,
            ' whereas SQL Server runs the string under that context.
            If Accept("AS") Then Ident() : ExpectOp("=") : ParseExpr()
            Return Finish(s, start)
        End If
        If Peek().Kind = TokKind.Var AndAlso Peek(1).IsOp("=") Then
            s.ReturnVar = NextTok().Text
            NextTok()
        End If
        If Peek().Kind = TokKind.Var Then
            s.ProcVar = NextTok().Text
        Else
            s.Proc = ParseObjName()
        End If
        ParseExecArgs(s)
        Return Finish(s, start)
    End Function

    Private Sub ParseExecArgs(s As ExecStmt)
        If IsStatementStart() OrElse Peek().IsOp(")") Then Return
        Do
            Dim a As New ExecArg()
            If Peek().Kind = TokKind.Var AndAlso Peek(1).IsOp("=") Then
                a.Name = NextTok().Text
                NextTok()
            End If
            If Accept("DEFAULT") Then
                a.IsDefault = True
            ElseIf (Peek().Kind = TokKind.Ident OrElse Peek().Kind = TokKind.QIdent) AndAlso Not Peek().IsWord("NULL") AndAlso Not Peek(1).IsOp("(") AndAlso Not Peek(1).IsOp(".") Then
                a.Value = New LiteralExpr With {.Value = NextTok().Text}
            Else
                a.Value = ParseExpr()
            End If
            If Accept("OUTPUT", "OUT") Then a.IsOutput = True
            s.Args.Add(a)
        Loop While AcceptOp(",")
        ' EXEC options such as RECOMPILE or RESULT SETS are read past and not kept, whereas SQL
        ' Server applies them.
        If Accept("WITH") Then
            Do
                Ident()
                If Peek().IsOp("(") Then SkipParens()
            Loop While AcceptOp(",")
        End If
    End Sub

    Private Function ParseReceive() As ReceiveStmt
        Expect("RECEIVE")
        Dim r As New ReceiveStmt()
        If Accept("TOP") Then
            ExpectOp("(") : r.Top = ParseExpr() : ExpectOp(")")
        End If
        Do
            r.Items.Add(ParseSelectItem())
        Loop While AcceptOp(",")
        Expect("FROM")
        r.Queue = ParseObjName()
        ' RECEIVE INTO is refused with error 50000 here, though SQL Server supports it.
        If Accept("INTO") Then Throw New SqlError(50000, 16, "RECEIVE INTO is not supported by this server.")
        If Accept("WHERE") Then r.Where = ParseExpr()
        Return r
    End Function

    Private Function ParseInsert() As Stmt
        Dim start = NextTok()
        Accept("INTO")
        Dim s As New InsertStmt With {.Target = ParseObjName()}
        If Peek().IsOp("(") AndAlso Not Peek(1).IsWord("SELECT") Then
            NextTok()
            s.Columns = New List(Of String)
            Do
                s.Columns.Add(Ident())
            Loop While AcceptOp(",")
            ExpectOp(")")
        End If
        If Accept("VALUES") Then
            s.Rows = New List(Of List(Of Expr))
            Do
                ExpectOp("(")
                Dim row As New List(Of Expr)
                Do
                    If Accept("DEFAULT") Then row.Add(Nothing) Else row.Add(ParseExpr())
                Loop While AcceptOp(",")
                ExpectOp(")")
                s.Rows.Add(row)
            Loop While AcceptOp(",")
        ElseIf IsW("EXEC", "EXECUTE") Then
            s.Exec = CType(ParseExec(), ExecStmt)
        ElseIf Accept("DEFAULT") Then
            Expect("VALUES")
            s.DefaultValues = True
        Else
            s.Query = ParseQuery()
        End If
        Return Finish(s, start)
    End Function

    Private Function ParseTop() As Expr
        If Not Accept("TOP") Then Return Nothing
        If AcceptOp("(") Then
            Dim e = ParseExpr()
            ExpectOp(")")
            Return e
        End If
        Return ParsePrimary()
    End Function

    Private Function ParseUpdate() As Stmt
        Dim start = NextTok()
        Dim s As New UpdateStmt With {.Top = ParseTop(), .Target = ParseObjName()}
        If Accept("WITH") Then SkipParens()
        Expect("SET")
        Do
            Dim target As String
            If Peek().Kind = TokKind.Var Then
                target = NextTok().Text
            Else
                target = ParseObjName().Name
            End If
            Dim op = NextTok()
            ' UPDATE SET takes only =, += and -= here; SQL Server also takes *=, /=, %= and the
            ' bitwise compound operators.
            If op.Kind <> TokKind.Op OrElse Not {"=", "+=", "-="}.Contains(op.Text) Then Throw SyntaxError()
            Dim value = ParseExpr()
            If op.Text <> "=" Then
                Dim cur As Expr = If(target.StartsWith("@"), CType(New VarExpr With {.Name = target}, Expr), New ColumnRef With {.Parts = New List(Of String) From {target}})
                value = New BinaryExpr With {.Op = op.Text.Substring(0, 1), .Left = cur, .Right = value}
            End If
            s.Sets.Add(New KeyValuePair(Of String, Expr)(target, value))
        Loop While AcceptOp(",")
        ' UPDATE ... FROM is refused here, though SQL Server supports it; DELETE ... FROM below is
        ' refused the same way.
        If IsW("FROM") Then Throw New SqlError(50000, 16, "UPDATE ... FROM is not supported by this server.")
        If Accept("WHERE") Then s.Where = ParseExpr()
        Return Finish(s, start)
    End Function

    Private Function ParseDelete() As Stmt
        Dim start = NextTok()
        Dim s As New DeleteStmt With {.Top = ParseTop()}
        Accept("FROM")
        s.Target = ParseObjName()
        If IsW("FROM") Then Throw New SqlError(50000, 16, "DELETE ... FROM is not supported by this server.")
        If Accept("WHERE") Then s.Where = ParseExpr()
        Return Finish(s, start)
    End Function

    ' ------------------------------------------------------------ DDL
    Private Function ReadKind(s As DdlStmt) As String
        Dim w As String = Ident().ToUpperInvariant()
        Select Case w
            Case "PROC" : Return "PROCEDURE"
            Case "APPLICATION" : Expect("ROLE") : Return "APPLICATION ROLE"
            Case "XML"
                If Accept("INDEX") Then Return "XML INDEX"
                Expect("SCHEMA") : Expect("COLLECTION") : Return "XML SCHEMA COLLECTION"
            Case "EVENT"
                If Accept("SESSION") Then Return "EVENT SESSION"
                Expect("NOTIFICATION") : Return "EVENT NOTIFICATION"
            Case "MESSAGE" : Expect("TYPE") : Return "MESSAGE TYPE"
            Case "UNIQUE", "CLUSTERED", "NONCLUSTERED"
                s.Opt(w) = True
                Return ReadKind(s)
            Case "PRIMARY" : Expect("XML") : Expect("INDEX") : Return "XML INDEX"
            Case "FULLTEXT" : Accept("INDEX", "CATALOG") : Return "FULLTEXT"
            Case "OR"
                Expect("ALTER")
                s.Opt("ORCREATE") = True
                s.Action = "ALTER"
                Return ReadKind(s)
            Case Else : Return w
        End Select
    End Function

    Private Function ParseDdl() As Stmt
        Dim start = NextTok()
        Dim s As New DdlStmt With {.Action = start.Text.ToUpperInvariant()}
        s.Kind = ReadKind(s)
        If s.Action = "DROP" Then Return Finish(ParseDrop(s), start)
        Select Case s.Kind
            Case "PROCEDURE"
                s.Name = ParseObjName()
                If Peek().IsOp(";") AndAlso Peek(1).Kind = TokKind.Num Then NextTok() : NextTok()
                Dim paren As Boolean = AcceptOp("(")
                If Peek().Kind = TokKind.Var Then
                    Do
                        s.Params.Add(ParseParamDef())
                    Loop While AcceptOp(",")
                End If
                If paren Then ExpectOp(")")
                SkipModuleOptions(s)
                Accept("FOR") : Accept("REPLICATION")
                Expect("AS")
                Return FinishModule(s, start)
            Case "FUNCTION"
                s.Name = ParseObjName()
                ExpectOp("(")
                If Peek().Kind = TokKind.Var Then
                    Do
                        s.Params.Add(ParseParamDef())
                    Loop While AcceptOp(",")
                End If
                ExpectOp(")")
                Expect("RETURNS")
                If Accept("TABLE") Then
                    s.Opt("TYPE") = "IF"
                ElseIf Peek().Kind = TokKind.Var Then
                    NextTok() : Expect("TABLE") : SkipParens()
                    s.Opt("TYPE") = "TF"
                Else
                    s.Opt("TYPE") = "FN"
                    s.Opt("RETURNS") = ParseType()
                End If
                SkipModuleOptions(s)
                Accept("AS")
                Return FinishModule(s, start)
            Case "VIEW"
                s.Name = ParseObjName()
                If Peek().IsOp("(") Then SkipParens()
                SkipModuleOptions(s)
                Expect("AS")
                Return FinishModule(s, start)
            Case "TRIGGER"
                s.Name = ParseObjName()
                Expect("ON")
                If Accept("DATABASE") Then
                    s.Scope = "DATABASE"
                ElseIf Accept("ALL") Then
                    Expect("SERVER") : s.Scope = "SERVER"
                Else
                    s.OnName = ParseObjName()
                End If
                SkipModuleOptions(s)
                If Accept("INSTEAD") Then
                    Expect("OF") : s.Opt("INSTEAD") = True
                ElseIf Not Accept("FOR", "AFTER") Then
                    Throw SyntaxError()
                End If
                Do
                    s.Items.Add(Ident().ToUpperInvariant())
                Loop While AcceptOp(",")
                If Accept("WITH") Then Expect("APPEND")
                If Accept("NOT") Then Expect("FOR") : Expect("REPLICATION")
                Expect("AS")
                Return FinishModule(s, start)
            Case "TABLE"
                s.Name = ParseObjName()
                If s.Action = "CREATE" Then
                    ExpectOp("(")
                    ParseColumnList(s)
                    ExpectOp(")")
                    If Accept("ON") Then ParseObjName()
                    If Accept("TEXTIMAGE_ON") Then ParseObjName()
                Else
                    ParseAlterTable(s)
                End If
            Case "TYPE"
                s.Name = ParseObjName()
                If Accept("FROM") Then
                    s.Opt("BASETYPE") = ParseType()
                    If Accept("NOT") Then Expect("NULL") : s.Opt("NOTNULL") = True Else Accept("NULL")
                ElseIf Accept("AS") Then
                    Expect("TABLE")
                    ExpectOp("(")
                    ParseColumnList(s)
                    ExpectOp(")")
                    s.Opt("TABLETYPE") = True
                Else
                    Expect("EXTERNAL") : Expect("NAME") : ParseObjName()
                    s.Opt("CLR") = True
                End If
            Case "INDEX", "XML INDEX"
                s.Name = ParseObjName()
                Expect("ON")
                s.OnName = ParseObjName()
                If Peek().IsOp("(") Then
                    NextTok()
                    Do
                        s.KeyColumns.Add(Ident())
                        Accept("ASC", "DESC")
                    Loop While AcceptOp(",")
                    ExpectOp(")")
                End If
                If Accept("INCLUDE") Then SkipParens()
                If Accept("WHERE") Then ParseExpr()
                If s.Action = "ALTER" Then SkipToStatementEnd()
                If Accept("WITH") Then SkipParens()
                If Accept("ON") Then ParseObjName() : If Peek().IsOp("(") Then SkipParens()
            Case "SYNONYM"
                s.Name = ParseObjName()
                Expect("FOR")
                s.OnName = ParseObjName()
            Case "USER", "ROLE", "APPLICATION ROLE", "SCHEMA"
                s.Name = ParseObjName()
                While Not IsStatementStart()
                    If Accept("WITH", "FOR", "FROM") Then Continue While
                    If IsW("DEFAULT_SCHEMA", "PASSWORD", "NAME", "LOGIN", "AUTHORIZATION") AndAlso Not AtEnd() Then
                        Dim key As String = NextTok().Text.ToUpperInvariant()
                        AcceptOp("=")
                        Dim v = NextTok()
                        s.Opt(key) = v.Text
                        Continue While
                    End If
                    If Accept("WITHOUT") Then Expect("LOGIN") : s.Opt("WITHOUT LOGIN") = True : Continue While
                    If Accept("ADD", "DROP") Then Expect("MEMBER") : Ident() : Continue While
                    If Not AcceptOp(",") Then Exit While
                End While
            Case "XML SCHEMA COLLECTION"
                s.Name = ParseObjName()
                If Not Accept("AS") Then Expect("ADD")
                s.Opt("EXPR") = ParseExpr()
            Case "ASSEMBLY"
                s.Name = ParseObjName()
                If Accept("AUTHORIZATION") Then Ident()
                If Accept("FROM") Then s.Opt("EXPR") = ParseExpr()
                SkipToStatementEnd()
            Case "QUEUE", "SERVICE"
                s.Name = ParseObjName()
                Dim depth As Integer = 0
                Dim inActivation As Boolean = False
                While Not AtEnd() AndAlso Not (depth = 0 AndAlso IsStatementStart())
                    Dim t = NextTok()
                    If t.IsOp("(") Then depth += 1
                    If t.IsOp(")") Then depth -= 1 : If depth = 0 Then inActivation = False
                    If t.IsWord("ACTIVATION") Then inActivation = True
                    If t.IsWord("QUEUE") AndAlso s.Kind = "SERVICE" Then s.OnName = ParseObjName()
                    If t.IsWord("PROCEDURE_NAME") Then AcceptOp("=") : s.OnName = ParseObjName()
                    If t.IsWord("STATUS") Then
                        AcceptOp("=")
                        s.Opt(If(inActivation, "ACTIVATION_STATUS", "STATUS")) = NextTok().Text.ToUpperInvariant()
                    End If
                    If (t.IsWord("EXECUTE") OrElse t.IsWord("EXEC")) AndAlso depth > 0 Then Accept("AS") : NextTok()
                    If t.IsWord("DROP") AndAlso inActivation Then s.Opt("ACTIVATION_STATUS") = "OFF"
                End While
            Case "EVENT NOTIFICATION"
                s.Name = ParseObjName()
                Expect("ON")
                If Accept("SERVER") Then
                    s.Scope = "SERVER"
                ElseIf Accept("DATABASE") Then
                    s.Scope = "DATABASE"
                Else
                    Expect("QUEUE") : s.Scope = "QUEUE" : s.OnName = ParseObjName()
                End If
                If Accept("WITH") Then Expect("FAN_IN") : s.Opt("FAN_IN") = True
                Expect("FOR")
                Do
                    s.Items.Add(Ident().ToUpperInvariant())
                Loop While AcceptOp(",")
                Expect("TO") : Expect("SERVICE")
                s.Opt("SERVICE") = NextTok().Text
                ExpectOp(",")
                s.Opt("BROKER") = NextTok().Text
            Case "DATABASE"
                s.Name = ParseObjName()
                Dim textStart As Integer = Peek().Pos
                If s.Action = "ALTER" AndAlso Accept("SET") Then
                    While Not AtEnd() AndAlso Not Peek().IsOp(";") AndAlso (Not IsStatementStart() OrElse IsW("ROLLBACK") AndAlso _toks(_p - 1).IsWord("WITH"))
                        NextTok()
                    End While
                Else
                    SkipToStatementEnd()
                End If
                s.Opt("TEXT") = _src.Substring(textStart, Math.Max(0, _toks(Math.Max(0, _p - 1)).EndPos - textStart)).ToUpperInvariant()
            Case Else
                s.Name = ParseObjName()
                SkipToStatementEnd()
        End Select
        Return Finish(s, start)
    End Function

    Private Function FinishModule(s As DdlStmt, start As Token) As Stmt
        If _parseBodies Then
            s.Body = New List(Of Stmt)
            If s.Kind = "VIEW" OrElse (s.Kind = "FUNCTION" AndAlso CStr(s.Opt("TYPE")) = "IF") Then
                Accept("RETURN")
                s.ViewQuery = ParseQuery()
                If Accept("WITH") Then Expect("CHECK") : Expect("OPTION")
            Else
                While Not AtEnd()
                    If AcceptOp(";") Then Continue While
                    s.Body.Add(ParseStatement())
                End While
            End If
        End If
        _p = _toks.Count - 1
        Finish(s, start)
        s.EndPos = _src.Length
        Return s
    End Function

    Private Sub SkipModuleOptions(s As DdlStmt)
        If Not Accept("WITH") Then Return
        Do
            If Accept("EXECUTE", "EXEC") Then
                ' The EXECUTE AS principal of a module is read and dropped, whereas SQL Server
                ' runs the module under it.
                Expect("AS") : NextTok()
            ElseIf String.Equals(Ident(), "ENCRYPTION", StringComparison.OrdinalIgnoreCase) Then
                s.Opt("ENCRYPTION") = True
            End If
        Loop While AcceptOp(",")
    End Sub

    Private Function ParseParamDef() As ParamDef
        Dim p As New ParamDef With {.Name = NextTok().Text}
        Accept("AS")
        p.Type = ParseType()
        Accept("VARYING")
        If AcceptOp("=") Then
            p.HasDefault = True
            p.DefaultExpr = ParseExpr()
        End If
        If Accept("OUTPUT", "OUT") Then p.IsOutput = True
        Accept("READONLY")
        Return p
    End Function

    Private Function ParseColumnDef() As ColumnInfo
        Dim c As New ColumnInfo With {.Name = Ident()}
        If Accept("AS") Then
            ' Computed columns get sql_variant as their type here, whereas SQL Server derives the
            ' column type from the expression.
            c.Type = SqlType.Parse("sql_variant")
            c.DefaultExpr = ParseExpr()
            Accept("PERSISTED")
            Return c
        End If
        c.Type = ParseType()
        Do
            If Accept("COLLATE") Then
                Ident()
            ElseIf Accept("NULL") Then
                c.Nullable = True
            ElseIf IsW("NOT") AndAlso Peek(1).IsWord("NULL") Then
                NextTok() : NextTok() : c.Nullable = False
            ElseIf Accept("IDENTITY") Then
                c.IsIdentity = True
                c.Nullable = False
                If AcceptOp("(") Then
                    c.IdentitySeed = CLng(ToNumber(ParseExpr().Eval(Nothing), True))
                    ExpectOp(",")
                    c.IdentityIncrement = CLng(ToNumber(ParseExpr().Eval(Nothing), True))
                    ExpectOp(")")
                End If
            ElseIf Accept("CONSTRAINT") Then
                Ident()
            ElseIf Accept("DEFAULT") Then
                Dim st As Integer = Peek().Pos
                c.DefaultExpr = ParseExpr()
                c.DefaultText = _src.Substring(st, _toks(_p - 1).EndPos - st)
            ElseIf Accept("PRIMARY") Then
                Expect("KEY") : Accept("CLUSTERED", "NONCLUSTERED")
                c.Nullable = False
                c.Table = "PK"
                If Accept("WITH") Then SkipParens()
            ElseIf Accept("UNIQUE") Then
                Accept("CLUSTERED", "NONCLUSTERED")
            ElseIf Accept("REFERENCES") Then
                ParseObjName()
                If Peek().IsOp("(") Then SkipParens()
                While Accept("ON")
                    Accept("DELETE", "UPDATE") : If Not Accept("CASCADE") Then Accept("NO", "SET") : Ident()
                End While
            ElseIf Accept("CHECK") Then
                SkipParens()
            ElseIf Accept("ROWGUIDCOL", "SPARSE", "FILESTREAM") Then
            ElseIf IsW("NOT") AndAlso Peek(1).IsWord("FOR") Then
                NextTok() : NextTok() : Expect("REPLICATION")
            Else
                Exit Do
            End If
        Loop
        Return c
    End Function

    ' Column definitions and table constraints, as in CREATE TABLE, CREATE TYPE AS TABLE and ALTER TABLE ADD.
    Private Sub ParseColumnList(s As DdlStmt)
        Do
            If IsW("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then
                If Accept("CONSTRAINT") Then s.Opt("PKNAME") = Ident()
                If Accept("PRIMARY") Then
                    Expect("KEY") : Accept("CLUSTERED", "NONCLUSTERED")
                    ExpectOp("(")
                    Do
                        s.KeyColumns.Add(Ident())
                        Accept("ASC", "DESC")
                    Loop While AcceptOp(",")
                    ExpectOp(")")
                    If Accept("WITH") Then SkipParens()
                    If Accept("ON") Then Ident()
                Else
                    ' Table-level UNIQUE, FOREIGN KEY, CHECK and INDEX definitions are skipped to
                    ' the next comma or closing parenthesis and not stored. Only a PRIMARY KEY and
                    ' its column list are kept.
                    s.Opt.Remove("PKNAME")
                    Dim depth As Integer = 0
                    While Not AtEnd() AndAlso Not (depth = 0 AndAlso (Peek().IsOp(",") OrElse Peek().IsOp(")")))
                        Dim t = NextTok()
                        If t.IsOp("(") Then depth += 1
                        If t.IsOp(")") Then depth -= 1
                    End While
                End If
            Else
                Dim c = ParseColumnDef()
                If c.Table = "PK" Then c.Table = "" : s.KeyColumns.Add(c.Name)
                s.Columns.Add(c)
            End If
        Loop While AcceptOp(",") AndAlso Not Peek().IsOp(")")
    End Sub

    Private Sub ParseAlterTable(s As DdlStmt)
        If Accept("WITH") Then Accept("CHECK", "NOCHECK")
        If Accept("ADD") Then
            ParseColumnList(s)
        ElseIf IsW("DROP") Then
            NextTok()
            If Accept("COLUMN") Then
                Dim names As New List(Of String)
                Do
                    names.Add(Ident())
                Loop While AcceptOp(",")
                s.Opt("DROPCOLUMN") = names
            Else
                ' Dropping anything other than columns, such as a constraint, is skipped with
                ' nothing recorded beyond the table name.
                SkipToStatementEnd()
            End If
        ElseIf IsW("ALTER") AndAlso Peek(1).IsWord("COLUMN") Then
            NextTok() : NextTok()
            s.Opt("ALTERCOLUMN") = ParseColumnDef()
        Else
            ' ENABLE or DISABLE TRIGGER and any other ALTER TABLE form are read past, with nothing
            ' recorded beyond the table name.
            If IsW("ENABLE", "DISABLE") Then NextTok() : Expect("TRIGGER") : Ident()
            SkipToStatementEnd()
        End If
    End Sub

    Private Function ParseDrop(s As DdlStmt) As DdlStmt
        If IsW("IF") AndAlso Peek(1).IsWord("EXISTS") Then NextTok() : NextTok() : s.IfExists = True
        Do
            Dim n = ParseObjName()
            If s.Kind = "INDEX" AndAlso Accept("ON") Then
                s.OnName = ParseObjName()
            ElseIf s.Kind = "INDEX" AndAlso n.Parts.Count > 1 Then
                s.OnName = New ObjName()
                s.OnName.Parts.AddRange(n.Parts.Take(n.Parts.Count - 1))
                n = New ObjName With {.Parts = New List(Of String) From {n.Name}}
            End If
            s.Names.Add(n)
        Loop While AcceptOp(",")
        If s.Kind = "TRIGGER" OrElse s.Kind = "EVENT NOTIFICATION" Then
            If Accept("ON") Then
                If Accept("DATABASE") Then
                    s.Scope = "DATABASE"
                ElseIf Accept("ALL") Then
                    Expect("SERVER") : s.Scope = "SERVER"
                ElseIf Accept("SERVER") Then
                    s.Scope = "SERVER"
                Else
                    Expect("QUEUE") : s.Scope = "QUEUE" : s.OnName = ParseObjName()
                End If
            End If
        End If
        If s.Kind = "DATABASE" OrElse s.Kind = "INDEX" Then
            If Accept("WITH") Then SkipParens()
        End If
        s.Name = s.Names(0)
        Return s
    End Function

    ' ------------------------------------------------------------ types
    Public Function ParseParamList() As List(Of ParamDef)
        Dim list As New List(Of ParamDef)
        While Peek().Kind = TokKind.Var
            list.Add(ParseParamDef())
            If Not AcceptOp(",") Then Exit While
        End While
        Return list
    End Function

    Public Function ParseType() As SqlType
        Dim n = ParseObjName()
        Dim name As String = n.Name
        If name.Equals("double", StringComparison.OrdinalIgnoreCase) AndAlso Accept("PRECISION") Then name = "float"
        If name.Equals("national", StringComparison.OrdinalIgnoreCase) Then name = "n" & Ident()
        If Accept("VARYING") Then name = If(name.ToLowerInvariant().StartsWith("n"), "nvarchar", "varchar")
        If Peek().IsOp("(") Then
            NextTok()
            Dim args As New List(Of String)
            Do
                args.Add(NextTok().Text)
            Loop While AcceptOp(",")
            ExpectOp(")")
            Dim t = SqlType.Parse(name & "(" & String.Join(",", args) & ")")
            Return t
        End If
        Dim r = SqlType.Parse(name)
        If n.Parts.Count > 1 Then r.Name = n.Name.ToLowerInvariant()
        Return r
    End Function

    ' ------------------------------------------------------------ queries
    Public Function ParseQuery() As Query
        Dim q As New Query()
        ' Common table expressions are refused with error 50000 here, though SQL Server supports
        ' them.
        If IsW("WITH") Then Throw New SqlError(50000, 16, "Common table expressions are not supported by this server.")
        q.Specs.Add(ParseQuerySpecOrParen(q))
        ' Only UNION combines query specs here. SQL Server also supports EXCEPT and INTERSECT, but
        ' here they are not combined and the query ends at that word.
        While IsW("UNION")
            NextTok()
            q.UnionAll.Add(Accept("ALL"))
            q.Specs.Add(ParseQuerySpecOrParen(q))
        End While
        If IsW("ORDER") Then
            NextTok() : Expect("BY")
            q.OrderBy = ParseOrderList()
            If Accept("OFFSET") Then
                q.Offset = ParseExpr()
                Accept("ROW", "ROWS")
                If Accept("FETCH") Then
                    Accept("NEXT", "FIRST")
                    q.Fetch = ParseExpr()
                    Accept("ROW", "ROWS")
                    Expect("ONLY")
                End If
            End If
        End If
        If IsW("OPTION") Then NextTok() : SkipParens()
        Return q
    End Function

    Private Function ParseQuerySpecOrParen(q As Query) As QuerySpec
        If AcceptOp("(") Then
            Dim inner = ParseQuery()
            ExpectOp(")")
            If inner.Specs.Count = 1 AndAlso inner.OrderBy.Count = 0 Then Return inner.Specs(0)
            Dim wrap As New QuerySpec()
            wrap.Items.Add(New SelectItem With {.IsStar = True})
            wrap.From = New DerivedSource With {.Query = inner, .AliasName = "_"}
            Return wrap
        End If
        Return ParseQuerySpec()
    End Function

    Private Function ParseOrderList() As List(Of OrderItem)
        Dim list As New List(Of OrderItem)
        Do
            Dim o As New OrderItem With {.Expr = ParseExpr()}
            If Accept("DESC") Then o.Desc = True Else Accept("ASC")
            list.Add(o)
        Loop While AcceptOp(",")
        Return list
    End Function

    Private Function ParseQuerySpec() As QuerySpec
        Expect("SELECT")
        Dim s As New QuerySpec()
        If Accept("DISTINCT") Then s.Distinct = True Else Accept("ALL")
        s.Top = ParseTop()
        If s.Top IsNot Nothing AndAlso Accept("PERCENT") Then s.TopPercent = True
        ' WITH TIES is accepted and dropped without a flag, so nothing tells later steps to keep
        ' rows that tie with the last TOP row, as SQL Server does.
        If s.Top IsNot Nothing Then Accept("WITH") : Accept("TIES")
        Do
            s.Items.Add(ParseSelectItem())
        Loop While AcceptOp(",")
        If Accept("INTO") Then s.Into = ParseObjName()
        If Accept("FROM") Then s.From = ParseTableSource()
        If Accept("WHERE") Then s.Where = ParseExpr()
        If IsW("GROUP") Then
            NextTok() : Expect("BY")
            Do
                s.GroupBy.Add(ParseExpr())
            Loop While AcceptOp(",")
        End If
        If Accept("HAVING") Then s.Having = ParseExpr()
        Return s
    End Function

    Private Function ParseAlias() As String
        If Accept("AS") Then
            Dim t = NextTok()
            If t.Kind = TokKind.Ident OrElse t.Kind = TokKind.QIdent OrElse t.Kind = TokKind.Str Then Return t.Text
            Throw SyntaxError()
        End If
        Dim p = Peek()
        If p.Kind = TokKind.QIdent OrElse p.Kind = TokKind.Str OrElse (p.Kind = TokKind.Ident AndAlso Not Reserved.Contains(p.Text) AndAlso Not StatementWords.Contains(p.Text)) Then
            NextTok()
            Return p.Text
        End If
        Return Nothing
    End Function

    Private Function ParseSelectItem() As SelectItem
        Dim it As New SelectItem()
        If AcceptOp("*") Then it.IsStar = True : Return it
        If (Peek().Kind = TokKind.Ident OrElse Peek().Kind = TokKind.QIdent) AndAlso Peek(1).IsOp(".") AndAlso Peek(2).IsOp("*") Then
            it.IsStar = True
            it.StarQualifier = NextTok().Text
            NextTok() : NextTok()
            Return it
        End If
        ' SELECT assignment takes only = and += here; SQL Server also accepts -=, *= and the other
        ' compound operators.
        If Peek().Kind = TokKind.Var AndAlso Peek(1).Kind = TokKind.Op AndAlso {"=", "+="}.Contains(Peek(1).Text) Then
            it.AssignVar = NextTok().Text
            Dim op = NextTok().Text
            it.Expr = ParseExpr()
            If op = "+=" Then it.Expr = New BinaryExpr With {.Op = "+", .Left = New VarExpr With {.Name = it.AssignVar}, .Right = it.Expr}
            Return it
        End If
        If (Peek().Kind = TokKind.Ident OrElse Peek().Kind = TokKind.QIdent OrElse Peek().Kind = TokKind.Str) AndAlso Peek(1).IsOp("=") Then
            it.AliasName = NextTok().Text
            NextTok()
            it.Expr = ParseExpr()
            Return it
        End If
        it.Expr = ParseExpr()
        it.AliasName = ParseAlias()
        Return it
    End Function

    Private Function ParseTableSource() As TableSource
        Dim left = ParseTablePrimary()
        Do
            Dim kind As String = Nothing
            If AcceptOp(",") Then
                kind = "CROSS"
            ElseIf Accept("JOIN") Then
                kind = "INNER"
            ElseIf Accept("INNER") Then
                Expect("JOIN") : kind = "INNER"
            ElseIf IsW("LEFT", "RIGHT", "FULL") Then
                kind = NextTok().Text.ToUpperInvariant()
                Accept("OUTER") : Expect("JOIN")
            ElseIf Accept("CROSS") Then
                If Accept("APPLY") Then kind = "CROSSAPPLY" Else Expect("JOIN") : kind = "CROSS"
            ElseIf IsW("OUTER") AndAlso Peek(1).IsWord("APPLY") Then
                NextTok() : NextTok() : kind = "OUTERAPPLY"
            Else
                Exit Do
            End If
            Dim j As New JoinSource With {.Left = left, .Kind = kind, .Right = ParseTablePrimary()}
            If kind = "INNER" OrElse kind = "LEFT" OrElse kind = "RIGHT" OrElse kind = "FULL" Then
                Expect("ON")
                j.OnExpr = ParseExpr()
            End If
            left = j
        Loop
        Return left
    End Function

    Private Function ParseTablePrimary() As TableSource
        If Peek().IsOp("(") Then
            If Peek(1).IsWord("SELECT") OrElse Peek(1).IsOp("(") Then
                NextTok()
                Dim d As New DerivedSource With {.Query = ParseQuery()}
                ExpectOp(")")
                d.AliasName = ParseAlias()
                If Peek().IsOp("(") Then SkipParens()
                Return d
            End If
            NextTok()
            Dim inner = ParseTableSource()
            ExpectOp(")")
            Return inner
        End If
        ' Table variables as sources are refused with error 50000 here, though SQL Server accepts
        ' them.
        If Peek().Kind = TokKind.Var Then Throw New SqlError(50000, 16, "Table variables are not supported by this server.")
        Dim n As New NamedSource With {.Name = ParseObjName()}
        If Peek().IsOp("(") Then
            NextTok()
            n.Args = New List(Of Expr)
            If Not Peek().IsOp(")") Then
                Do
                    n.Args.Add(ParseExpr())
                Loop While AcceptOp(",")
            End If
            ExpectOp(")")
        End If
        n.AliasName = ParseAlias()
        If IsW("WITH") AndAlso Peek(1).IsOp("(") Then NextTok() : SkipParens()
        Return n
    End Function

    ' ------------------------------------------------------------ expressions
    Public Function ParseExpr() As Expr
        Dim l = ParseAnd()
        While Accept("OR")
            l = New BinaryExpr With {.Op = "OR", .Left = l, .Right = ParseAnd()}
        End While
        Return l
    End Function

    Private Function ParseAnd() As Expr
        Dim l = ParseNot()
        While Accept("AND")
            l = New BinaryExpr With {.Op = "AND", .Left = l, .Right = ParseNot()}
        End While
        Return l
    End Function

    Private Function ParseNot() As Expr
        If Accept("NOT") Then Return New UnaryExpr With {.Op = "NOT", .Operand = ParseNot()}
        Return ParsePredicate()
    End Function

    Private Function ParsePredicate() As Expr
        If Accept("EXISTS") Then
            ExpectOp("(")
            Dim q = ParseQuery()
            ExpectOp(")")
            Return New ExistsExpr With {.Query = q}
        End If
        Dim l = ParseAdditive()
        Dim t = Peek()
        If t.Kind = TokKind.Op AndAlso {"=", "<>", "!=", "<", ">", "<=", ">=", "!<", "!>"}.Contains(t.Text) Then
            NextTok()
            Return New BinaryExpr With {.Op = t.Text, .Left = l, .Right = ParseAdditive()}
        End If
        If Accept("IS") Then
            Dim neg = Accept("NOT")
            Expect("NULL")
            Return New IsNullExpr With {.Operand = l, .Negate = neg}
        End If
        Dim negate As Boolean = False
        If IsW("NOT") AndAlso Peek(1).IsWord("LIKE", "IN", "BETWEEN") Then NextTok() : negate = True
        If Accept("LIKE") Then
            Dim e As New LikeExpr With {.Operand = l, .Pattern = ParseAdditive(), .Negate = negate}
            ' The ESCAPE character is parsed and thrown away, so the pattern keeps its wildcards.
            ' In SQL Server, the escape character makes the wildcard after it literal.
            If Accept("ESCAPE") Then ParseAdditive()
            Return e
        End If
        If Accept("BETWEEN") Then
            Dim e As New BetweenExpr With {.Operand = l, .Low = ParseAdditive(), .Negate = negate}
            Expect("AND")
            e.High = ParseAdditive()
            Return e
        End If
        If Accept("IN") Then
            ExpectOp("(")
            Dim e As New InExpr With {.Operand = l, .Negate = negate}
            If IsW("SELECT") Then
                e.Query = ParseQuery()
            Else
                e.List = New List(Of Expr)
                Do
                    e.List.Add(ParseExpr())
                Loop While AcceptOp(",")
            End If
            ExpectOp(")")
            Return e
        End If
        Return l
    End Function

    Private Function ParseAdditive() As Expr
        Dim l = ParseMul()
        Do
            Dim t = Peek()
            If t.Kind = TokKind.Op AndAlso {"+", "-", "&", "|", "^"}.Contains(t.Text) Then
                NextTok()
                l = New BinaryExpr With {.Op = t.Text, .Left = l, .Right = ParseMul()}
            Else
                Exit Do
            End If
        Loop
        Return l
    End Function

    Private Function ParseMul() As Expr
        Dim l = ParseUnary()
        Do
            Dim t = Peek()
            If t.Kind = TokKind.Op AndAlso {"*", "/", "%"}.Contains(t.Text) Then
                NextTok()
                l = New BinaryExpr With {.Op = t.Text, .Left = l, .Right = ParseUnary()}
            Else
                Exit Do
            End If
        Loop
        Return l
    End Function

    Private Function ParseUnary() As Expr
        Dim t = Peek()
        If t.Kind = TokKind.Op AndAlso (t.Text = "-" OrElse t.Text = "+" OrElse t.Text = "~") Then
            NextTok()
            Dim operand = ParseUnary()
            If t.Text = "-" AndAlso TypeOf operand Is LiteralExpr AndAlso IsNumeric(CType(operand, LiteralExpr).Value) Then
                Return New LiteralExpr With {.Value = Arith("-", 0, CType(operand, LiteralExpr).Value)}
            End If
            Return New UnaryExpr With {.Op = t.Text, .Operand = operand}
        End If
        Dim e = ParsePrimary()
        Do
            If Peek().IsOp(".") AndAlso Peek(1).Kind = TokKind.Ident AndAlso Peek(2).IsOp("(") Then
                NextTok()
                Dim m As New XmlMethodExpr With {.Target = e, .Method = NextTok().Text}
                NextTok()
                If Not Peek().IsOp(")") Then
                    Do
                        m.Args.Add(ParseExpr())
                    Loop While AcceptOp(",")
                End If
                ExpectOp(")")
                e = m
            ElseIf Accept("COLLATE") Then
                Ident()
            Else
                Exit Do
            End If
        Loop
        Return e
    End Function

    Private Function ParsePrimary() As Expr
        Dim t = Peek()
        Select Case t.Kind
            Case TokKind.Num
                NextTok()
                If t.Text.Contains("e") OrElse t.Text.Contains("E") Then Return New LiteralExpr With {.Value = Double.Parse(t.Text, CultureInfo.InvariantCulture)}
                If t.Text.Contains(".") Then Return New LiteralExpr With {.Value = Decimal.Parse(t.Text, CultureInfo.InvariantCulture)}
                Dim l As Long
                If Long.TryParse(t.Text, l) Then
                    ' Integer literals above int range become Long here, or Decimal past the Long
                    ' range. SQL Server types every such constant as numeric, so 2147483648 is
                    ' numeric(10,0) there but a Long here.
                    If l <= Integer.MaxValue Then Return New LiteralExpr With {.Value = CInt(l)}
                    Return New LiteralExpr With {.Value = l}
                End If
                Return New LiteralExpr With {.Value = Decimal.Parse(t.Text, CultureInfo.InvariantCulture)}
            Case TokKind.Str
                NextTok()
                Return New LiteralExpr With {.Value = t.Text}
            Case TokKind.Bin
                NextTok()
                Dim hex As String = t.Text
                If hex.Length Mod 2 = 1 Then hex = "0" & hex
                Dim b(hex.Length \ 2 - 1) As Byte
                For i As Integer = 0 To b.Length - 1
                    b(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
                Next
                Return New LiteralExpr With {.Value = b}
            Case TokKind.Var
                NextTok()
                If t.Text.StartsWith("@@") Then Return New FuncExpr With {.Name = t.Text.ToUpperInvariant()}
                Return New VarExpr With {.Name = t.Text}
            Case TokKind.Op
                If t.Text = "(" Then
                    NextTok()
                    If IsW("SELECT") Then
                        Dim q = ParseQuery()
                        ExpectOp(")")
                        Return New SubqueryExpr With {.Query = q}
                    End If
                    Dim e = ParseExpr()
                    ExpectOp(")")
                    Return e
                End If
                Throw SyntaxError()
            Case TokKind.Ident, TokKind.QIdent
                If t.Kind = TokKind.Ident Then
                    Select Case t.Text.ToUpperInvariant()
                        Case "NULL" : NextTok() : Return New LiteralExpr With {.Value = Nothing}
                        Case "CASE" : Return ParseCase()
                        Case "CAST", "TRY_CAST"
                            If Peek(1).IsOp("(") Then
                                NextTok() : NextTok()
                                Dim c As New CastExpr With {.Operand = ParseExpr(), .IsTry = t.Text.ToUpperInvariant() = "TRY_CAST"}
                                Expect("AS")
                                c.Type = ParseType()
                                ExpectOp(")")
                                Return c
                            End If
                        Case "CONVERT", "TRY_CONVERT"
                            If Peek(1).IsOp("(") Then
                                NextTok() : NextTok()
                                Dim c As New CastExpr With {.Type = ParseType(), .IsTry = t.Text.ToUpperInvariant() = "TRY_CONVERT"}
                                ExpectOp(",")
                                c.Operand = ParseExpr()
                                If AcceptOp(",") Then c.Style = ParseExpr()
                                ExpectOp(")")
                                Return c
                            End If
                        Case "CURRENT_TIMESTAMP", "CURRENT_USER", "SESSION_USER", "SYSTEM_USER", "USER"
                            If Not Peek(1).IsOp("(") Then NextTok() : Return New FuncExpr With {.Name = t.Text.ToUpperInvariant()}
                    End Select
                    If (Reserved.Contains(t.Text) OrElse StatementWords.Contains(t.Text)) AndAlso Not Peek(1).IsOp("(") Then Throw SyntaxError()
                End If
                Dim parts As New List(Of String)
                parts.Add(NextTok().Text)
                While Peek().IsOp(".") AndAlso (Peek(1).Kind = TokKind.Ident OrElse Peek(1).Kind = TokKind.QIdent)
                    If Peek(2).IsOp("(") AndAlso Peek(1).IsWord("value", "query", "exist", "nodes", "modify") Then Exit While
                    NextTok()
                    parts.Add(NextTok().Text)
                End While
                If Peek().IsOp("(") Then Return ParseFunction(parts)
                Return New ColumnRef With {.Parts = parts}
        End Select
        Throw SyntaxError()
    End Function

    Private Function ParseFunction(parts As List(Of String)) As Expr
        NextTok()
        Dim f As New FuncExpr With {.Name = parts(parts.Count - 1)}
        If parts.Count > 1 Then f.Schema = parts(parts.Count - 2)
        If AcceptOp("*") Then
            f.Star = True
        ElseIf Not Peek().IsOp(")") Then
            If Accept("DISTINCT") Then f.Distinct = True Else Accept("ALL")
            Do
                f.Args.Add(ParseExpr())
            Loop While AcceptOp(",")
        End If
        ExpectOp(")")
        If Accept("OVER") Then
            ExpectOp("(")
            f.OverOrder = New List(Of OrderItem)
            If IsW("PARTITION") Then
                NextTok() : Expect("BY")
                f.PartitionBy = New List(Of Expr)
                Do
                    f.PartitionBy.Add(ParseExpr())
                Loop While AcceptOp(",")
            End If
            If IsW("ORDER") Then
                NextTok() : Expect("BY")
                f.OverOrder = ParseOrderList()
            End If
            ' An OVER clause with a ROWS or RANGE frame fails here with a syntax error at that
            ' word, whereas SQL Server accepts window frames.
            ExpectOp(")")
        End If
        Return f
    End Function

    Private Function ParseCase() As Expr
        Expect("CASE")
        Dim c As New CaseExpr()
        If Not IsW("WHEN") Then c.Operand = ParseExpr()
        While Accept("WHEN")
            c.Whens.Add(ParseExpr())
            Expect("THEN")
            c.Thens.Add(ParseExpr())
        End While
        If Accept("ELSE") Then c.ElseExpr = ParseExpr()
        Expect("END")
        Return c
    End Function
End Class
