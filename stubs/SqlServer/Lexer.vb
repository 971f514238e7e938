' Stand-in for SQL Server: splits T-SQL text into tokens, keeping each token's place in the text.
Public Enum TokKind
    Ident
    QIdent
    Var
    Num
    Str
    Bin
    Op
    EOF
End Enum

Public Class Token
    Public Kind As TokKind
    Public Text As String
    Public Pos As Integer
    Public EndPos As Integer
    Public IsUnicode As Boolean

    Public Function IsWord(ParamArray words As String()) As Boolean
        If Kind <> TokKind.Ident Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsOp(op As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = op
    End Function

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

Public Module Lexer
    ''' <summary>
    ''' Only these two-character operators are joined; SQL Server also has the compound assignments
    ''' %=, &amp;=, |= and ^=, which split into two operator tokens here.
    ''' </summary>
    Private ReadOnly Ops As String() = {"<=", ">=", "<>", "!=", "!<", "!>", "+=", "-=", "*=", "/=", "::"}

    Public Function Tokenize(sql As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i As Integer = 0
        Dim n As Integer = sql.Length
        While i < n
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth As Integer = 0
                Do
                    If i + 1 < n AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then depth += 1 : i += 2 : Continue Do
                    If i + 1 < n AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then depth -= 1 : i += 2 : If depth = 0 Then Exit Do Else Continue Do
                    If i >= n Then Exit Do
                    i += 1
                Loop
                Continue While
            End If
            Dim t As New Token With {.Pos = i}
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then
                i += 1
                t.IsUnicode = True
                c = "'"c
            End If
            If c = "'"c Then
                Dim sb As New StringBuilder()
                i += 1
                Do
                    If i >= n Then Throw New SqlError(105, 15, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue Do
                        i += 1 : Exit Do
                    End If
                    sb.Append(sql(i)) : i += 1
                Loop
                t.Kind = TokKind.Str : t.Text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                Dim close As Char = If(c = "["c, "]"c, """"c)
                Dim sb As New StringBuilder()
                i += 1
                Do
                    If i >= n Then Throw New SqlError(105, 15, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                    If sql(i) = close Then
                        If i + 1 < n AndAlso sql(i + 1) = close Then sb.Append(close) : i += 2 : Continue Do
                        i += 1 : Exit Do
                    End If
                    sb.Append(sql(i)) : i += 1
                Loop
                t.Kind = TokKind.QIdent : t.Text = sb.ToString()
            ElseIf c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                Dim s As Integer = i + 2
                i = s
                While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                t.Kind = TokKind.Bin : t.Text = sql.Substring(s, i - s)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s As Integer = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                t.Kind = TokKind.Num : t.Text = sql.Substring(s, i - s)
            ElseIf c = "@"c OrElse c = "#"c OrElse Char.IsLetter(c) OrElse c = "_"c Then
                Dim s As Integer = i
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c) : i += 1 : End While
                t.Text = sql.Substring(s, i - s)
                t.Kind = If(c = "@"c, TokKind.Var, TokKind.Ident)
            Else
                t.Kind = TokKind.Op
                t.Text = c.ToString()
                If i + 1 < n AndAlso Ops.Contains(sql.Substring(i, 2)) Then t.Text = sql.Substring(i, 2)
                i += t.Text.Length
            End If
            t.EndPos = i
            list.Add(t)
        End While
        list.Add(New Token With {.Kind = TokKind.EOF, .Text = "", .Pos = n, .EndPos = n})
        Return list
    End Function
End Module
