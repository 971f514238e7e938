' Stand-in for SQL Server: data types, values, conversions and comparisons of the T-SQL engine.
' NULL is Nothing; values are Integer, Long, Short, Byte, Boolean, Decimal, Double, String, Byte(),
' DateTime, Guid and XmlValue.
Imports System.Globalization

Public Class SqlError
    Inherits Exception
    Public Number As Integer, Severity As Integer, State As Integer = 1
    Public ProcName As String = "", LineNumber As Integer = 1
    Public Sub New(number As Integer, severity As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

Public Interface IResultSink
    Sub ResultSet(columns As List(Of ColumnInfo), rows As List(Of Object()))
    Sub Message(number As Integer, severity As Integer, text As String)
    Sub Done(count As Long, hasCount As Boolean, inProc As Boolean)
    Sub DatabaseChanged(oldName As String, newName As String)
End Interface

Public Class NullSink
    Implements IResultSink
    Public Shared ReadOnly Instance As New NullSink()
    Public Overridable Sub ResultSet(columns As List(Of ColumnInfo), rows As List(Of Object())) Implements IResultSink.ResultSet
    End Sub
    Public Sub Message(number As Integer, severity As Integer, text As String) Implements IResultSink.Message
    End Sub
    Public Sub Done(count As Long, hasCount As Boolean, inProc As Boolean) Implements IResultSink.Done
    End Sub
    Public Sub DatabaseChanged(oldName As String, newName As String) Implements IResultSink.DatabaseChanged
    End Sub
End Class

Public Class ColumnInfo
    Public Name As String
    Public Type As SqlType
    Public Table As String = ""
    Public Nullable As Boolean = True
    Public IsIdentity As Boolean
    Public IdentitySeed As Long = 1, IdentityIncrement As Long = 1
    Public DefaultExpr As Expr
    Public DefaultText As String
    Public Function Clone(Optional table As String = Nothing) As ColumnInfo
        Dim c As ColumnInfo = CType(MemberwiseClone(), ColumnInfo)
        If table IsNot Nothing Then c.Table = table
        Return c
    End Function
End Class

Public Class XmlValue
    Public ReadOnly Text As String
    Public Sub New(text As String)
        Me.Text = text
    End Sub
    Public Overrides Function ToString() As String
        Return Text
    End Function
    Public Function Document() As Xml.XmlDocument
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml("<root__>" & Text & "</root__>")
        Return doc
    End Function
    ' Paths are taken relative to the fragment's root, as SQL Server's xml methods do.
    Public Function SelectNodes(path As String) As Xml.XmlNodeList
        Dim doc = Document()
        Return doc.DocumentElement.SelectNodes(RootPath(path))
    End Function
    Private Shared Function RootPath(path As String) As String
        Return Regex.Replace(path, "(^|[\(\|,\s])/(?!/)", "$1/root__/")
    End Function
End Class

Public Class SqlType
    Public Name As String
    Public Length As Integer ' -1 = max
    Public Precision As Integer
    Public Scale As Integer
    Public IsTable As Boolean

    Public Shared ReadOnly NVarCharMax As SqlType = Parse("nvarchar(max)")
    Public Shared ReadOnly IntType As SqlType = Parse("int")

    Public Shared Function Parse(text As String) As SqlType
        Dim t As New SqlType()
        Dim m = Regex.Match(text.Trim(), "^\[?(\w+)\]?\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?$")
        t.Name = m.Groups(1).Value.ToLowerInvariant()
        If t.Name = "sysname" Then t.Name = "nvarchar" : t.Length = 128 : Return t
        Dim a As String = m.Groups(2).Value
        If a.ToLowerInvariant() = "max" Then
            t.Length = -1
        ElseIf a <> "" Then
            t.Length = CInt(a)
            t.Precision = CInt(a)
        End If
        If m.Groups(3).Value <> "" Then t.Scale = CInt(m.Groups(3).Value)
        Select Case t.Name
            Case "decimal", "numeric"
                If a = "" Then t.Precision = 18
            ' Both money types get precision 19 here; SQL Server reports smallmoney as precision
            ' 10, scale 4.
            Case "money", "smallmoney" : t.Precision = 19 : t.Scale = 4
            Case "nvarchar", "varchar", "nchar", "char", "varbinary", "binary"
                t.Precision = 0
                ' A var type written without a length gets 30 here in every context. SQL Server
                ' gives 30 only inside CAST and CONVERT and gives 1 in declarations, so DECLARE @v
                ' varchar holds one character there but thirty here.
                If a = "" Then t.Length = If(t.Name.Contains("var"), 30, 1)
            Case "text", "ntext", "image", "xml" : t.Length = -1
        End Select
        Return t
    End Function

    Public ReadOnly Property Category As String
        Get
            Select Case Name
                Case "int", "bigint", "smallint", "tinyint" : Return "int"
                Case "bit" : Return "bit"
                Case "float", "real" : Return "float"
                Case "decimal", "numeric", "money", "smallmoney" : Return "decimal"
                Case "datetime", "datetime2", "smalldatetime", "date", "time", "datetimeoffset" : Return "datetime"
                Case "uniqueidentifier" : Return "guid"
                Case "varbinary", "binary", "image", "timestamp", "rowversion" : Return "binary"
                Case "xml" : Return "xml"
                Case Else : Return "string"
            End Select
        End Get
    End Property

    Public ReadOnly Property ByteSize As Integer
        Get
            Select Case Name
                Case "bigint" : Return 8
                Case "smallint" : Return 2
                Case "tinyint" : Return 1
                Case Else : Return 4
            End Select
        End Get
    End Property

    ''' <summary>The type as T-SQL spells it, e.g. nvarchar(50).</summary>
    Public Overrides Function ToString() As String
        Select Case Name
            Case "nvarchar", "varchar", "nchar", "char", "varbinary", "binary"
                Return Name & "(" & If(Length = -1, "max", Length.ToString()) & ")"
            Case "decimal", "numeric"
                Return Name & "(" & Precision & ", " & Scale & ")"
            Case Else
                Return Name
        End Select
    End Function

    ''' <summary>max_length as sys.columns shows it.</summary>
    Public ReadOnly Property MaxLength As Integer
        Get
            Select Case Name
                Case "nvarchar", "nchar" : Return If(Length = -1, -1, Length * 2)
                Case "varchar", "char", "varbinary", "binary" : Return Length
                Case "bigint", "datetime", "float", "money" : Return 8
                Case "smallint" : Return 2
                Case "tinyint", "bit" : Return 1
                Case "uniqueidentifier" : Return 16
                ' Fixed at 17 here for every precision. SQL Server's sys.columns shows 5, 9, 13 or
                ' 17 bytes depending on precision, so decimal(9,2) shows 5 there.
                Case "decimal", "numeric" : Return 17
                Case "xml", "text", "ntext", "image" : Return -1
                Case Else : Return 4
            End Select
        End Get
    End Property

    Public Shared Function OfValue(v As Object) As SqlType
        If TypeOf v Is Integer Then Return Parse("int")
        If TypeOf v Is Long Then Return Parse("bigint")
        If TypeOf v Is Short Then Return Parse("smallint")
        If TypeOf v Is Byte Then Return Parse("tinyint")
        If TypeOf v Is Boolean Then Return Parse("bit")
        If TypeOf v Is Double Then Return Parse("float")
        If TypeOf v Is Decimal Then
            Dim scale As Integer = (Decimal.GetBits(CDec(v))(3) >> 16) And &HFF
            Return Parse("decimal(38," & scale & ")")
        End If
        If TypeOf v Is DateTime Then Return Parse("datetime")
        If TypeOf v Is Guid Then Return Parse("uniqueidentifier")
        If TypeOf v Is Byte() Then Return Parse("varbinary(max)")
        If TypeOf v Is XmlValue Then Return Parse("xml")
        Return Parse("nvarchar(4000)")
    End Function
End Class

Public Module Values
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Function ConvertTo(v As Object, t As SqlType, Optional style As Integer = 0) As Object
        If v Is Nothing Then Return Nothing
        Try
            Select Case t.Name
                Case "int" : Return CInt(ToNumber(v, True))
                Case "bigint" : Return CLng(ToNumber(v, True))
                Case "smallint" : Return CShort(ToNumber(v, True))
                Case "tinyint" : Return CByte(ToNumber(v, True))
                Case "bit"
                    If TypeOf v Is String Then
                        Dim s As String = CStr(v).Trim().ToLowerInvariant()
                        If s = "true" Then Return True
                        If s = "false" Then Return False
                    End If
                    Return CDec(ToNumber(v, False)) <> 0
                Case "float", "real" : Return CDbl(ToNumber(v, False))
                Case "decimal", "numeric", "money", "smallmoney"
                    ' Rounds to the target scale but never checks precision. SQL Server raises
                    ' overflow error 8115 when the integer digits exceed precision minus scale,
                    ' e.g. 1000 converted to decimal(5,2).
                    Return Math.Round(CDec(ToNumber(v, False)), t.Scale, MidpointRounding.AwayFromZero)
                Case "datetime", "datetime2", "smalldatetime", "date", "time", "datetimeoffset"
                    Dim d As DateTime
                    If TypeOf v Is DateTime Then
                        d = CDate(v)
                    ElseIf TypeOf v Is String Then
                        Dim s As String = CStr(v).Trim()
                        If Not DateTime.TryParse(s, Inv, DateTimeStyles.None, d) AndAlso
                           Not DateTime.TryParseExact(s, {"yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss.fff"}, Inv, DateTimeStyles.None, d) Then
                            Throw New SqlError(241, 16, "Conversion failed when converting date and/or time from character string.")
                        End If
                    Else
                        d = New DateTime(1900, 1, 1).AddDays(CDbl(ToNumber(v, False)))
                    End If
                    If t.Name = "date" Then Return d.Date
                    ' Truncates to whole milliseconds for both types. SQL Server rounds datetime
                    ' to steps of .000, .003 or .007 seconds and smalldatetime to the minute.
                    If t.Name = "datetime" OrElse t.Name = "smalldatetime" Then Return New DateTime(d.Ticks - d.Ticks Mod TimeSpan.TicksPerMillisecond)
                    Return d
                Case "uniqueidentifier"
                    If TypeOf v Is Guid Then Return v
                    If TypeOf v Is Byte() Then Return New Guid(CType(v, Byte()))
                    Dim g As Guid
                    If Guid.TryParse(CStr(v), g) Then Return g
                    Throw New SqlError(8169, 16, "Conversion failed when converting from a character string to uniqueidentifier.")
                Case "varbinary", "binary", "image", "timestamp", "rowversion"
                    If TypeOf v Is Byte() Then Return Truncate(CType(v, Byte()), t.Length)
                    ' Every string is encoded in code page 1252 here, or UTF-16 for image, because
                    ' strings carry no varchar/nvarchar mark. SQL Server turns an nvarchar value
                    ' into its UTF-16 bytes, so N'A' gives 0x4100 there but 0x41 here.
                    If TypeOf v Is String Then Return Truncate(If(t.Name = "image", Encoding.Unicode, Encoding.GetEncoding(1252)).GetBytes(CStr(v)), t.Length)
                    If TypeOf v Is XmlValue Then Return Encoding.Unicode.GetBytes(v.ToString())
                    If TypeOf v Is Guid Then Return CType(v, Guid).ToByteArray()
                    If TypeOf v Is Integer Then Dim b = BitConverter.GetBytes(CInt(v)) : Array.Reverse(b) : Return b
                    If TypeOf v Is Long Then Dim b = BitConverter.GetBytes(CLng(v)) : Array.Reverse(b) : Return b
                    Return Encoding.Unicode.GetBytes(ToText(v))
                Case "xml"
                    If TypeOf v Is XmlValue Then Return v
                    Dim s As String
                    If TypeOf v Is Byte() Then s = BytesToText(CType(v, Byte())) Else s = ToText(v)
                    s = Regex.Replace(s.TrimStart(ChrW(&HFEFF)), "^\s*<\?xml[^>]*\?>", "")
                    Call New XmlValue(s).Document()
                    Return New XmlValue(s)
                Case Else
                    Dim s As String
                    If TypeOf v Is Byte() AndAlso t.Name.StartsWith("n") Then
                        s = Encoding.Unicode.GetString(CType(v, Byte()))
                    ElseIf TypeOf v Is Byte() Then
                        s = Encoding.GetEncoding(1252).GetString(CType(v, Byte()))
                    ElseIf TypeOf v Is DateTime AndAlso style <> 0 Then
                        s = FormatDate(CDate(v), style)
                    Else
                        s = ToText(v)
                    End If
                    If t.Length > 0 AndAlso s.Length > t.Length Then s = s.Substring(0, t.Length)
                    If (t.Name = "char" OrElse t.Name = "nchar") AndAlso t.Length > 0 Then s = s.PadRight(t.Length)
                    Return s
            End Select
        Catch ex As SqlError
            Throw
        Catch ex As Xml.XmlException
            Throw New SqlError(9400, 16, "XML parsing: " & ex.Message)
        Catch ex As Exception
            ' Every other failure becomes error 245 here, including an OverflowException from CInt
            ' or CByte. SQL Server reports out-of-range numbers as overflow errors instead, e.g.
            ' 8115 for 3000000000 to int and 220 for 300 to tinyint.
            Throw New SqlError(245, 16, "Conversion failed when converting the value '" & ToText(v) & "' to data type " & t.Name & ".")
        End Try
    End Function

    Private Function Truncate(b As Byte(), length As Integer) As Byte()
        If length > 0 AndAlso b.Length > length Then ReDim Preserve b(length - 1)
        Return b
    End Function

    Public Function BytesToText(b As Byte()) As String
        If b.Length >= 2 AndAlso b(0) = &HFF AndAlso b(1) = &HFE Then Return Encoding.Unicode.GetString(b, 2, b.Length - 2)
        If b.Length >= 2 AndAlso b(1) = 0 Then Return Encoding.Unicode.GetString(b)
        Return Encoding.UTF8.GetString(b)
    End Function

    Private Function FormatDate(d As DateTime, style As Integer) As String
        Select Case style
            Case 101 : Return d.ToString("MM/dd/yyyy", Inv)
            Case 103 : Return d.ToString("dd/MM/yyyy", Inv)
            Case 112 : Return d.ToString("yyyyMMdd", Inv)
            Case 108 : Return d.ToString("HH:mm:ss", Inv)
            Case 120 : Return d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
            Case 126 : Return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv)
            Case Else : Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
        End Select
    End Function

    Public Function ToText(v As Object) As String
        If v Is Nothing Then Return Nothing
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is DateTime Then Return CDate(v).ToString("MMM d yyyy h:mmtt", Inv)
        ' The round-trip format prints every significant digit, so 0.1+0.2 gives
        ' 0.30000000000000004. SQL Server's default float-to-string style keeps at most six
        ' significant digits and gives 0.3.
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
        If TypeOf v Is Decimal Then Return CDec(v).ToString(Inv)
        If TypeOf v Is Guid Then Return v.ToString().ToUpperInvariant()
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        Return Convert.ToString(v, Inv)
    End Function

    Public Function ToNumber(v As Object, integral As Boolean) As Object
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        If TypeOf v Is String Then
            Dim s As String = CStr(v).Trim()
            Dim l As Long
            If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
            If integral Then Throw New FormatException()
            Dim d As Decimal
            If Decimal.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
            Return Double.Parse(s, NumberStyles.Float, Inv)
        End If
        If TypeOf v Is DateTime Then Return (CDate(v) - New DateTime(1900, 1, 1)).TotalDays
        If integral AndAlso (TypeOf v Is Decimal OrElse TypeOf v Is Double) Then Return Math.Truncate(CDec(v))
        Return v
    End Function

    Public Function IsNumeric(v As Object) As Boolean
        Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse
               TypeOf v Is Decimal OrElse TypeOf v Is Double OrElse TypeOf v Is Boolean
    End Function

    ''' <summary>Compares two non-null values as SQL Server does: strings case-insensitively, trailing spaces ignored.</summary>
    Public Function Compare(a As Object, b As Object) As Integer
        If TypeOf a Is XmlValue Then a = a.ToString()
        If TypeOf b Is XmlValue Then b = b.ToString()
        If TypeOf a Is String AndAlso TypeOf b Is String Then
            ' Orders by UTF-16 code units after case folding, not by a collation. 'é' sorts after
            ' 'f' here but before it under SQL Server's Latin1_General collations.
            Return String.Compare(CStr(a).TrimEnd(), CStr(b).TrimEnd(), StringComparison.OrdinalIgnoreCase)
        End If
        If TypeOf a Is DateTime OrElse TypeOf b Is DateTime Then
            Return CDate(ConvertTo(a, SqlType.Parse("datetime2"))).CompareTo(CDate(ConvertTo(b, SqlType.Parse("datetime2"))))
        End If
        If TypeOf a Is Guid OrElse TypeOf b Is Guid Then
            ' Guid.CompareTo orders from the first field onward. SQL Server orders
            ' uniqueidentifier values by their last six bytes first, so the two orders can
            ' disagree.
            Return CType(ConvertTo(a, SqlType.Parse("uniqueidentifier")), Guid).CompareTo(CType(ConvertTo(b, SqlType.Parse("uniqueidentifier")), Guid))
        End If
        If TypeOf a Is Byte() AndAlso TypeOf b Is Byte() Then
            Dim x = CType(a, Byte()), y = CType(b, Byte())
            For i As Integer = 0 To Math.Min(x.Length, y.Length) - 1
                If x(i) <> y(i) Then Return x(i).CompareTo(y(i))
            Next
            Return x.Length.CompareTo(y.Length)
        End If
        If IsNumeric(a) OrElse IsNumeric(b) Then
            Dim x = ToNumber(a, False), y = ToNumber(b, False)
            If TypeOf x Is Double OrElse TypeOf y Is Double Then Return CDbl(x).CompareTo(CDbl(y))
            Return CDec(x).CompareTo(CDec(y))
        End If
        Return String.Compare(ToText(a), ToText(b), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Arithmetic with SQL Server's type precedence; NULL in gives NULL out.</summary>
    Public Function Arith(op As String, a As Object, b As Object) As Object
        If a Is Nothing OrElse b Is Nothing Then Return Nothing
        If op = "+" AndAlso (TypeOf a Is String OrElse TypeOf a Is XmlValue) AndAlso (TypeOf b Is String OrElse TypeOf b Is XmlValue) Then
            Return a.ToString() & b.ToString()
        End If
        If op = "+" AndAlso TypeOf a Is Byte() AndAlso TypeOf b Is Byte() Then
            Return CType(a, Byte()).Concat(CType(b, Byte())).ToArray()
        End If
        If TypeOf a Is DateTime OrElse TypeOf b Is DateTime Then
            Dim d As DateTime = If(TypeOf a Is DateTime, CDate(a), CDate(b))
            Dim n As Double = CDbl(ToNumber(If(TypeOf a Is DateTime, b, a), False))
            Return d.AddDays(If(op = "-", -n, n))
        End If
        Dim x = ToNumber(a, False), y = ToNumber(b, False)
        Try
            If TypeOf x Is Double OrElse TypeOf y Is Double Then
                Dim p As Double = CDbl(x), q As Double = CDbl(y)
                Select Case op
                    Case "+" : Return p + q
                    Case "-" : Return p - q
                    Case "*" : Return p * q
                    Case "/" : If q = 0 Then Throw DivideByZero()
                        Return p / q
                    Case Else : Return p Mod q
                End Select
            End If
            If TypeOf x Is Decimal OrElse TypeOf y Is Decimal Then
                Dim p As Decimal = CDec(x), q As Decimal = CDec(y)
                Select Case op
                    Case "+" : Return p + q
                    Case "-" : Return p - q
                    Case "*" : Return p * q
                    Case "/" : If q = 0 Then Throw DivideByZero()
                        ' The result scale comes from the dividend's scale alone, plus 6 and kept
                        ' between 6 and 20. SQL Server derives it from both operands' declared
                        ' precision and scale as max(6, s1 + p2 + 1).
                        Return Math.Round(p / q, Math.Max(6, Math.Min(20, Scale(p) + 6)))
                    Case Else : Return p Mod q
                End Select
            End If
            Dim bigint As Boolean = TypeOf x Is Long OrElse TypeOf y Is Long
            Dim i As Long = CLng(x), j As Long = CLng(y), r As Long
            Select Case op
                Case "+" : r = i + j
                Case "-" : r = i - j
                Case "*" : r = i * j
                Case "/" : If j = 0 Then Throw DivideByZero()
                    r = i \ j
                Case "%" : If j = 0 Then Throw DivideByZero()
                    r = i Mod j
                Case "&" : r = i And j
                Case "|" : r = i Or j
                Case "^" : r = i Xor j
            End Select
            If bigint Then Return r
            If r > Integer.MaxValue OrElse r < Integer.MinValue Then Throw New SqlError(8115, 16, "Arithmetic overflow error converting expression to data type int.")
            Return CInt(r)
        Catch ex As OverflowException
            Throw New SqlError(8115, 16, "Arithmetic overflow error.")
        End Try
    End Function

    Private Function Scale(d As Decimal) As Integer
        Return (Decimal.GetBits(d)(3) >> 16) And &HFF
    End Function

    Private Function DivideByZero() As SqlError
        Return New SqlError(8134, 16, "Divide by zero error encountered.")
    End Function

    Public Function SqlLike(value As String, pattern As String) As Boolean
        Dim re As New StringBuilder("^")
        Dim i As Integer = 0
        While i < pattern.Length
            Dim c As Char = pattern(i)
            Select Case c
                Case "%"c : re.Append(".*")
                Case "_"c : re.Append(".")
                Case "["c
                    Dim close As Integer = pattern.IndexOf("]"c, i + 1)
                    If close < 0 Then
                        re.Append("\[")
                    Else
                        Dim body As String = pattern.Substring(i + 1, close - i - 1)
                        If body.StartsWith("^") Then body = "^" & body.Substring(1).Replace("\", "\\") Else body = body.Replace("\", "\\")
                        re.Append("[" & body & "]")
                        i = close
                    End If
                Case Else : re.Append(Regex.Escape(c.ToString()))
            End Select
            i += 1
        End While
        re.Append("$")
        Return Regex.IsMatch(value.TrimEnd(), re.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline) OrElse
               Regex.IsMatch(value, re.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    Public Function Truthy(v As Object) As Boolean
        Return v IsNot Nothing AndAlso CBool(v)
    End Function
End Module
