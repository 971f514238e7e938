' Stand-in for SQL Server: the built-in scalar functions and @@ variables, and calls of scalar
' user-defined functions.

Public Module Functions
    Private Function Arg(f As FuncExpr, ctx As Ctx, i As Integer) As Object
        If i >= f.Args.Count Then Return Nothing
        Return f.Args(i).Eval(ctx)
    End Function

    Private Function Str(f As FuncExpr, ctx As Ctx, i As Integer) As String
        Return ToText(Arg(f, ctx, i))
    End Function

    Private Function Int(f As FuncExpr, ctx As Ctx, i As Integer) As Integer?
        Dim v = Arg(f, ctx, i)
        If v Is Nothing Then Return Nothing
        Return CInt(ToNumber(v, True))
    End Function

    Private Function DatePartName(f As FuncExpr, ctx As Ctx) As String
        If TypeOf f.Args(0) Is ColumnRef Then Return CType(f.Args(0), ColumnRef).Parts.Last().ToLowerInvariant()
        Return Str(f, ctx, 0).ToLowerInvariant()
    End Function

    Public Function [Call](f As FuncExpr, ctx As Ctx) As Object
        Dim e = ctx.Engine
        Dim s = ctx.Session
        Dim name As String = f.Name.ToUpperInvariant()
        If f.Schema IsNot Nothing Then
            Dim n As New ObjName()
            n.Parts.Add(f.Schema)
            n.Parts.Add(f.Name)
            Dim o = e.ResolveObject(n, ctx)
            If o Is Nothing OrElse o.Kind <> "FUNCTION" Then Throw New SqlError(4121, 16, "Cannot find either column """ & f.Schema & """ or the user-defined function or aggregate """ & f.Schema & "." & f.Name & """, or the name is ambiguous.")
            Return e.CallFunction(o, f.Args.Select(Function(a) a.Eval(ctx)).ToList(), ctx)
        End If
        Select Case name
            Case "@@ROWCOUNT" : Return CInt(s.RowCount)
            Case "@@SERVERNAME" : Return e.ServerName
            Case "@@SERVICENAME" : Return "MSSQLSERVER"
            Case "@@SPID" : Return CShort(s.Id)
            Case "@@TRANCOUNT" : Return s.TranCount
            Case "@@IDENTITY" : Return s.LastIdentity
            Case "@@ERROR" : Return s.LastError
            Case "@@VERSION" : Return "Microsoft SQL Server 2019 (RTM) - 15.0.2000.5 (stand-in)"
            Case "@@LANGUAGE" : Return "us_english"
            ' @@NESTLEVEL is only ever 0 or 1 here. SQL Server counts each nested module call.
            Case "@@NESTLEVEL" : Return If(ctx.InProc, 1, 0)
            ' @@PROCID is a fixed 0 in this stub. SQL Server returns the object ID of the running
            ' module.
            Case "@@PROCID" : Return 0
            Case "@@MICROSOFTVERSION" : Return 251658240
            Case "GETDATE", "CURRENT_TIMESTAMP", "SYSDATETIME" : Return DateTime.Now
            Case "GETUTCDATE", "SYSUTCDATETIME" : Return DateTime.UtcNow
            ' NEWSEQUENTIALID gives a random GUID here. SQL Server gives one greater than the last
            ' and allows it only in a DEFAULT constraint.
            Case "NEWID", "NEWSEQUENTIALID" : Return Guid.NewGuid()
            ' SCOPE_IDENTITY equals @@IDENTITY here. SQL Server limits it to the current scope, so
            ' identities made by triggers differ.
            Case "SCOPE_IDENTITY" : Return s.LastIdentity
            Case "IDENT_CURRENT"
                Dim o = e.ResolveObject(New Parser(Str(f, ctx, 0)).ParseObjNamePublic(), ctx)
                Return If(o Is Nothing OrElse Not o.IdentityCurrent.HasValue, Nothing, CObj(CDec(o.IdentityCurrent.Value)))
            Case "EVENTDATA" : Return ctx.EventData
            Case "ISNULL"
                Return If(Arg(f, ctx, 0), Arg(f, ctx, 1))
            Case "COALESCE"
                For Each a In f.Args
                    Dim v = a.Eval(ctx)
                    If v IsNot Nothing Then Return v
                Next
                Return Nothing
            Case "NULLIF"
                Dim a = Arg(f, ctx, 0), b = Arg(f, ctx, 1)
                If a IsNot Nothing AndAlso b IsNot Nothing AndAlso Compare(a, b) = 0 Then Return Nothing
                Return a
            Case "IIF" : Return If(Truthy(Arg(f, ctx, 0)), Arg(f, ctx, 1), Arg(f, ctx, 2))
            Case "LEN"
                Dim v = Str(f, ctx, 0)
                Return If(v Is Nothing, Nothing, CObj(v.TrimEnd(" "c).Length))
            Case "DATALENGTH"
                Dim v = Arg(f, ctx, 0)
                If v Is Nothing Then Return Nothing
                If TypeOf v Is Byte() Then Return CType(v, Byte()).Length
                ' Every string counts two bytes per character here. SQL Server counts varchar data
                ' by its actual bytes.
                If TypeOf v Is String OrElse TypeOf v Is XmlValue Then Return v.ToString().Length * 2
                Return SqlType.OfValue(v).MaxLength
            Case "UPPER", "LOWER", "LTRIM", "RTRIM", "TRIM", "REVERSE"
                Dim v = Str(f, ctx, 0)
                If v Is Nothing Then Return Nothing
                Select Case name
                    Case "UPPER" : Return v.ToUpperInvariant()
                    Case "LOWER" : Return v.ToLowerInvariant()
                    Case "LTRIM" : Return v.TrimStart(" "c)
                    Case "RTRIM" : Return v.TrimEnd(" "c)
                    Case "TRIM" : Return v.Trim(" "c)
                    Case Else : Return New String(v.Reverse().ToArray())
                End Select
            Case "LEFT", "RIGHT"
                Dim v = Str(f, ctx, 0)
                Dim n = Int(f, ctx, 1)
                If v Is Nothing OrElse Not n.HasValue Then Return Nothing
                Dim k = Math.Min(Math.Max(n.Value, 0), v.Length)
                Return If(name = "LEFT", v.Substring(0, k), v.Substring(v.Length - k))
            Case "SUBSTRING"
                Dim v = Arg(f, ctx, 0)
                Dim start = Int(f, ctx, 1), length = Int(f, ctx, 2)
                If v Is Nothing OrElse Not start.HasValue OrElse Not length.HasValue Then Return Nothing
                Dim first As Integer = Math.Max(start.Value, 1)
                Dim last As Integer = start.Value + length.Value - 1
                If TypeOf v Is Byte() Then
                    Dim b = CType(v, Byte())
                    last = Math.Min(last, b.Length)
                    Return b.Skip(first - 1).Take(Math.Max(0, last - first + 1)).ToArray()
                End If
                Dim t = ToText(v)
                last = Math.Min(last, t.Length)
                If last < first Then Return ""
                Return t.Substring(first - 1, last - first + 1)
            Case "REPLACE"
                Dim v = Str(f, ctx, 0), a = Str(f, ctx, 1), b = Str(f, ctx, 2)
                If v Is Nothing OrElse a Is Nothing OrElse b Is Nothing Then Return Nothing
                If a = "" Then Return v
                Return Regex.Replace(v, Regex.Escape(a), b.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Case "CHARINDEX"
                Dim find = Str(f, ctx, 0), v = Str(f, ctx, 1)
                If find Is Nothing OrElse v Is Nothing Then Return Nothing
                Dim start = If(Int(f, ctx, 2), 1)
                If start < 1 Then start = 1
                If start > v.Length Then Return 0
                Return v.IndexOf(find, start - 1, StringComparison.OrdinalIgnoreCase) + 1
            Case "PATINDEX"
                Dim pattern = Str(f, ctx, 0), v = Str(f, ctx, 1)
                If pattern Is Nothing OrElse v Is Nothing Then Return Nothing
                For i As Integer = 0 To v.Length - 1
                    For j As Integer = i + 1 To v.Length
                        ' Trimming % from both ends lets any pattern match anywhere. In SQL
                        ' Server, PATINDEX('abc','xabc') is 0, but this gives 2, found at i = 1.
                        If Values.SqlLike(v.Substring(i, j - i), pattern.Trim("%"c)) Then Return i + 1
                    Next
                Next
                Return 0
            Case "REPLICATE"
                Dim v = Str(f, ctx, 0), n = Int(f, ctx, 1)
                If v Is Nothing OrElse Not n.HasValue Then Return Nothing
                Return String.Concat(Enumerable.Repeat(v, Math.Max(0, n.Value)))
            Case "SPACE" : Return New String(" "c, Math.Max(0, If(Int(f, ctx, 0), 0)))
            Case "STUFF"
                Dim v = Str(f, ctx, 0), start = Int(f, ctx, 1), length = Int(f, ctx, 2), ins = Str(f, ctx, 3)
                If v Is Nothing OrElse Not start.HasValue OrElse start.Value < 1 OrElse start.Value > v.Length Then Return Nothing
                Return v.Substring(0, start.Value - 1) & If(ins, "") & v.Substring(Math.Min(v.Length, start.Value - 1 + length.Value))
            Case "CONCAT"
                Return String.Concat(f.Args.Select(Function(a) If(ToText(a.Eval(ctx)), "")))
            Case "QUOTENAME"
                Dim v = Str(f, ctx, 0)
                If v Is Nothing OrElse v.Length > 128 Then Return Nothing
                Dim q = If(f.Args.Count > 1, Str(f, ctx, 1), "[")
                Select Case q
                    Case "'" : Return "'" & v.Replace("'", "''") & "'"
                    Case """" : Return """" & v.Replace("""", """""") & """"
                    ' Any other quote character falls back to brackets. SQL Server returns NULL
                    ' for characters it does not accept.
                    Case Else : Return "[" & v.Replace("]", "]]") & "]"
                End Select
            Case "CHAR", "NCHAR"
                Dim n = Int(f, ctx, 0)
                ' CHAR takes any code point here. SQL Server's CHAR returns NULL outside 0 to 255.
                Return If(n.HasValue, CObj(ChrW(n.Value).ToString()), Nothing)
            Case "ASCII", "UNICODE"
                Dim v = Str(f, ctx, 0)
                Return If(String.IsNullOrEmpty(v), Nothing, CObj(AscW(v(0))))
            Case "STR"
                Dim v = Arg(f, ctx, 0)
                If v Is Nothing Then Return Nothing
                Dim width = If(Int(f, ctx, 1), 10), decimals = If(Int(f, ctx, 2), 0)
                ' SQL Server returns asterisks when the number does not fit the width. Here the
                ' text just grows past the width.
                Return Math.Round(CDec(ToNumber(v, False)), decimals).ToString("F" & decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(width)
            Case "ABS", "FLOOR", "CEILING", "SIGN"
                Dim v = Arg(f, ctx, 0)
                If v Is Nothing Then Return Nothing
                Dim d = ToNumber(v, False)
                If TypeOf d Is Double Then
                    Dim x = CDbl(d)
                    Return If(name = "ABS", Math.Abs(x), If(name = "FLOOR", Math.Floor(x), If(name = "CEILING", Math.Ceiling(x), Math.Sign(x))))
                End If
                Dim m = CDec(d)
                Dim r = If(name = "ABS", Math.Abs(m), If(name = "FLOOR", Math.Floor(m), If(name = "CEILING", Math.Ceiling(m), CDec(Math.Sign(m)))))
                Return If(TypeOf v Is Decimal, CObj(r), ConvertTo(r, SqlType.OfValue(v)))
            Case "ROUND"
                Dim v = Arg(f, ctx, 0)
                If v Is Nothing Then Return Nothing
                Dim digits = If(Int(f, ctx, 1), 0)
                ' A third ROUND argument asking for truncation is ignored. A negative length on
                ' float rounds to whole units here, not to tens as in SQL Server.
                If TypeOf v Is Double Then Return Math.Round(CDbl(v), Math.Max(0, digits), MidpointRounding.AwayFromZero)
                Dim factor = CDec(Math.Pow(10, digits))
                Return ConvertTo(Math.Round(CDec(ToNumber(v, False)) * factor, MidpointRounding.AwayFromZero) / factor, SqlType.OfValue(v))
            Case "POWER" : Return Math.Pow(CDbl(ToNumber(Arg(f, ctx, 0), False)), CDbl(ToNumber(Arg(f, ctx, 1), False)))
            Case "SQRT" : Return Math.Sqrt(CDbl(ToNumber(Arg(f, ctx, 0), False)))
            ' Any seed argument is ignored, so RAND(5) is not repeatable as it is in SQL Server.
            Case "RAND" : Return New Random().NextDouble()
            Case "ISNUMERIC"
                Dim v = Arg(f, ctx, 0)
                Dim d As Double
                Return If(v IsNot Nothing AndAlso (IsNumeric(v) OrElse Double.TryParse(ToText(v), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d)), 1, 0)
            Case "ISDATE"
                Try
                    Return If(ConvertTo(Arg(f, ctx, 0), SqlType.Parse("datetime")) IsNot Nothing, 1, 0)
                Catch ex As SqlError
                    Return 0
                End Try
            Case "YEAR", "MONTH", "DAY"
                Dim v = Arg(f, ctx, 0)
                If v Is Nothing Then Return Nothing
                Dim d = CDate(ConvertTo(v, SqlType.Parse("datetime2")))
                Return If(name = "YEAR", d.Year, If(name = "MONTH", d.Month, d.Day))
            Case "DATEADD"
                Dim n = Arg(f, ctx, 1), v = Arg(f, ctx, 2)
                If n Is Nothing OrElse v Is Nothing Then Return Nothing
                Dim d = CDate(ConvertTo(v, SqlType.Parse("datetime2")))
                Dim k = CInt(ToNumber(n, True))
                Select Case DatePartName(f, ctx)
                    Case "year", "yy", "yyyy" : Return d.AddYears(k)
                    Case "quarter", "qq", "q" : Return d.AddMonths(3 * k)
                    Case "month", "mm", "m" : Return d.AddMonths(k)
                    Case "week", "wk", "ww" : Return d.AddDays(7 * k)
                    Case "hour", "hh" : Return d.AddHours(k)
                    Case "minute", "mi", "n" : Return d.AddMinutes(k)
                    Case "second", "ss", "s" : Return d.AddSeconds(k)
                    Case "millisecond", "ms" : Return d.AddMilliseconds(k)
                    ' Microsecond, nanosecond and other unlisted parts add days here. SQL Server
                    ' adds those units.
                    Case Else : Return d.AddDays(k)
                End Select
            Case "DATEDIFF"
                Dim a = Arg(f, ctx, 1), b = Arg(f, ctx, 2)
                If a Is Nothing OrElse b Is Nothing Then Return Nothing
                Dim d1 = CDate(ConvertTo(a, SqlType.Parse("datetime2"))), d2 = CDate(ConvertTo(b, SqlType.Parse("datetime2")))
                Select Case DatePartName(f, ctx)
                    Case "year", "yy", "yyyy" : Return d2.Year - d1.Year
                    Case "month", "mm", "m" : Return (d2.Year - d1.Year) * 12 + d2.Month - d1.Month
                    Case "hour", "hh" : Return CInt(Math.Floor((d2 - d1.Date.AddHours(d1.Hour)).TotalHours))
                    Case "minute", "mi", "n" : Return CInt(Math.Floor((New DateTime(d2.Ticks - d2.Ticks Mod TimeSpan.TicksPerMinute) - New DateTime(d1.Ticks - d1.Ticks Mod TimeSpan.TicksPerMinute)).TotalMinutes))
                    Case "second", "ss", "s" : Return CInt(Math.Floor((New DateTime(d2.Ticks - d2.Ticks Mod TimeSpan.TicksPerSecond) - New DateTime(d1.Ticks - d1.Ticks Mod TimeSpan.TicksPerSecond)).TotalSeconds))
                    Case "millisecond", "ms" : Return CInt((d2 - d1).TotalMilliseconds)
                    ' Quarter, week and other unlisted parts count day boundaries here. SQL Server
                    ' counts boundaries of the named part.
                    Case Else : Return CInt((d2.Date - d1.Date).TotalDays)
                End Select
            Case "DATEPART", "DATENAME"
                Dim v = Arg(f, ctx, 1)
                If v Is Nothing Then Return Nothing
                Dim d = CDate(ConvertTo(v, SqlType.Parse("datetime2")))
                Dim r As Integer
                Select Case DatePartName(f, ctx)
                    Case "year", "yy", "yyyy" : r = d.Year
                    Case "month", "mm", "m" : r = d.Month
                    Case "hour", "hh" : r = d.Hour
                    Case "minute", "mi", "n" : r = d.Minute
                    Case "second", "ss", "s" : r = d.Second
                    Case "weekday", "dw" : r = CInt(d.DayOfWeek) + 1
                    Case "dayofyear", "dy" : r = d.DayOfYear
                    ' Quarter, week and millisecond give the day of the month here, unlike SQL
                    ' Server.
                    Case Else : r = d.Day
                End Select
                ' DATENAME gives digits for month and weekday here. SQL Server gives their names.
                Return If(name = "DATENAME", CObj(r.ToString()), r)
            Case "DB_ID"
                If f.Args.Count = 0 Then Return ctx.CurrentDb.Id
                Dim db = e.FindDatabase(Str(f, ctx, 0))
                Return If(db Is Nothing, Nothing, CObj(db.Id))
            Case "DB_NAME"
                If f.Args.Count = 0 Then Return ctx.CurrentDb.Name
                Dim id = Int(f, ctx, 0)
                Dim db = e.Databases.FirstOrDefault(Function(x) id.HasValue AndAlso x.Id = id.Value)
                Return If(db Is Nothing, Nothing, db.Name)
            Case "OBJECT_ID"
                Dim text = Str(f, ctx, 0)
                If text Is Nothing Then Return Nothing
                Dim o = e.ResolveObject(New Parser(text).ParseObjNamePublic(), ctx, False)
                If o Is Nothing Then Return Nothing
                Dim type = Str(f, ctx, 1)
                If type IsNot Nothing AndAlso Not o.TypeCode.Equals(type.Trim(), StringComparison.OrdinalIgnoreCase) Then Return Nothing
                Return o.Id
            Case "OBJECT_NAME", "OBJECT_SCHEMA_NAME"
                Dim id = Int(f, ctx, 0)
                Dim db = ctx.CurrentDb
                If f.Args.Count > 1 Then db = e.Databases.FirstOrDefault(Function(x) x.Id = Int(f, ctx, 1))
                If db Is Nothing OrElse Not id.HasValue Then Return Nothing
                Dim o = db.ObjectById(id.Value)
                If o Is Nothing Then Return Nothing
                Return If(name = "OBJECT_NAME", o.Name, db.SchemaName(o.SchemaId))
            Case "SCHEMA_NAME"
                If f.Args.Count = 0 Then Return "dbo"
                Dim id = Int(f, ctx, 0)
                Return If(id.HasValue, ctx.CurrentDb.SchemaName(id.Value), Nothing)
            Case "SCHEMA_ID"
                If f.Args.Count = 0 Then Return 1
                Dim sc = ctx.CurrentDb.SchemaByName(Str(f, ctx, 0))
                Return If(sc Is Nothing, Nothing, CObj(sc.Id))
            Case "USER_NAME"
                If f.Args.Count = 0 Then Return "dbo"
                Dim id = Int(f, ctx, 0)
                Return If(id.HasValue, ctx.CurrentDb.PrincipalName(id.Value), Nothing)
            Case "USER_ID", "DATABASE_PRINCIPAL_ID" : Return 1
            Case "CURRENT_USER", "USER", "SESSION_USER" : Return "dbo"
            Case "SUSER_SNAME", "SUSER_NAME", "SYSTEM_USER", "ORIGINAL_LOGIN" : Return s.Login
            ' This is a one-byte constant, not the login's security identifier that SQL Server
            ' returns.
            Case "SUSER_SID", "SUSER_ID" : Return New Byte() {1}
            Case "HOST_NAME" : Return Environment.MachineName
            ' This is always empty. SQL Server returns the application name the client sent.
            Case "APP_NAME" : Return ""
            ' These permission checks always report 1. SQL Server checks the caller's actual
            ' memberships and rights.
            Case "IS_SRVROLEMEMBER", "IS_MEMBER", "HAS_DBACCESS", "HAS_PERMS_BY_NAME", "IS_ROLEMEMBER" : Return 1
            Case "SERVERPROPERTY"
                Select Case Str(f, ctx, 0).ToUpperInvariant()
                    Case "MACHINENAME", "SERVERNAME", "COMPUTERNAMEPHYSICALNETBIOS" : Return e.ServerName
                    Case "INSTANCENAME" : Return Nothing
                    Case "PRODUCTVERSION" : Return "15.0.2000.5"
                    Case "PRODUCTLEVEL" : Return "RTM"
                    Case "EDITION" : Return "Developer Edition (64-bit)"
                    Case "ENGINEEDITION" : Return 3
                    Case "COLLATION" : Return "SQL_Latin1_General_CP1_CI_AS"
                    Case "ISINTEGRATEDSECURITYONLY", "ISCLUSTERED", "ISSINGLEUSER", "ISFULLTEXTINSTALLED" : Return 0
                    Case Else : Return Nothing
                End Select
            Case "DATABASEPROPERTYEX"
                Dim db = e.FindDatabase(Str(f, ctx, 0))
                If db Is Nothing Then Return Nothing
                Select Case Str(f, ctx, 1).ToUpperInvariant()
                    Case "COLLATION" : Return db.Collation
                    Case "STATUS" : Return "ONLINE"
                    Case "RECOVERY" : Return db.Recovery
                    Case "UPDATEABILITY" : Return "READ_WRITE"
                    Case "USERACCESS" : Return "MULTI_USER"
                    Case Else : Return Nothing
                End Select
            Case "XML_SCHEMA_NAMESPACE"
                Dim sc = ctx.CurrentDb.SchemaByName(Str(f, ctx, 0))
                Dim x = ctx.CurrentDb.Items.FirstOrDefault(Function(i) i.Kind = "XML SCHEMA COLLECTION" AndAlso sc IsNot Nothing AndAlso i.SchemaId = sc.Id AndAlso i.Name.Equals(Str(f, ctx, 1), StringComparison.OrdinalIgnoreCase))
                Return If(x Is Nothing, Nothing, New XmlValue(x.Definition))
            Case "ERROR_MESSAGE" : Return If(ctx.ErrorInfo Is Nothing, Nothing, ctx.ErrorInfo.Message)
            Case "ERROR_NUMBER" : Return If(ctx.ErrorInfo Is Nothing, Nothing, CObj(ctx.ErrorInfo.Number))
            Case "ERROR_SEVERITY" : Return If(ctx.ErrorInfo Is Nothing, Nothing, CObj(ctx.ErrorInfo.Severity))
            Case "ERROR_STATE" : Return If(ctx.ErrorInfo Is Nothing, Nothing, CObj(ctx.ErrorInfo.State))
            Case "ERROR_LINE" : Return If(ctx.ErrorInfo Is Nothing, Nothing, CObj(ctx.ErrorInfo.LineNumber))
            Case "ERROR_PROCEDURE" : Return If(ctx.ErrorInfo Is Nothing, Nothing, ctx.ErrorInfo.ProcName)
            ' XACT_STATE is never -1 here. SQL Server gives -1 for an uncommittable transaction.
            Case "XACT_STATE" : Return If(s.TranCount > 0, 1, 0)
        End Select
        Dim udf = e.ResolveObject(New ObjName With {.Parts = New List(Of String) From {f.Name}}, ctx)
        If udf IsNot Nothing AndAlso udf.Kind = "FUNCTION" Then Return e.CallFunction(udf, f.Args.Select(Function(a) a.Eval(ctx)).ToList(), ctx)
        Throw New SqlError(195, 15, "'" & f.Name & "' is not a recognized built-in function name.")
    End Function
End Module
