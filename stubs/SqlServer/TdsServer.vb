' Stand-in for SQL Server: the TDS 7.4 side (MS-TDS) of the listener. Each connection gets its own
' thread and Session; requests are PRELOGIN, LOGIN7, SQL batches, RPC, transaction manager requests
' and attention. All state lives in memory in the Engine.
Imports System.Net
Imports System.Net.Sockets

Public Class TdsServer
    Private _listener As TcpListener
    Public ReadOnly Engine As New Engine()

    ''' <summary>Listens on 127.0.0.1 (port 0 takes a free one) and returns the port.</summary>
    Public Function Start(port As Integer) As Integer
        _listener = New TcpListener(IPAddress.Loopback, port)
        _listener.Start()
        Dim t As New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
        Return CType(_listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Public Sub [Stop]()
        _listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim client As TcpClient = _listener.AcceptTcpClient()
                Dim conn As New TdsConnection(Me.Engine, client)
                Dim t As New Threading.Thread(AddressOf conn.Run) With {.IsBackground = True}
                t.Start()
            Loop
        Catch ex As Exception
        End Try
    End Sub
End Class

Public Class TdsConnection
    Implements IResultSink

    Private ReadOnly _engine As Engine
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private _packetSize As Integer = 4096
    Private _out As New MemoryStream()
    Private _session As Session
    Private _loginDatabase As String = "master"

    Public Sub New(engine As Engine, client As TcpClient)
        _engine = engine
        _client = client
        _stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim msg As Byte() = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                If (status And &H8) <> 0 AndAlso _session IsNot Nothing Then _session.Reset(_loginDatabase)
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(msg)
                    Case &H1 : SqlBatch(msg)
                    Case &H3 : Rpc(msg)
                    Case &HE : TransactionRequest(msg)
                    ' One thread reads and runs requests in turn, so an attention is only read
                    ' after the earlier request has finished and its reply was sent. Nothing is
                    ' cancelled and this only acknowledges it, whereas SQL Server stops the
                    ' running batch.
                    Case &H6 : WriteDone(&H20, 0, 0, &HFD) : Flush()
                End Select
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            If _session IsNot Nothing Then _engine.EndSession(_session)
            _client.Close()
        End Try
    End Sub

    ' ---------------------------------------------------------------- packets
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim data As New MemoryStream()
        Dim first As Boolean = True
        Do
            Dim header(7) As Byte
            If Not ReadFully(header, 8) Then Return Nothing
            Dim len As Integer = header(2) * 256 + header(3)
            Dim body(len - 9) As Byte
            If len > 8 AndAlso Not ReadFully(body, len - 8) Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            data.Write(body, 0, len - 8)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return data.ToArray()
    End Function

    Private Function ReadFully(buffer As Byte(), count As Integer) As Boolean
        Dim read As Integer = 0
        While read < count
            Dim n As Integer = _stream.Read(buffer, read, count - read)
            If n <= 0 Then Return False
            read += n
        End While
        Return True
    End Function

    Private Sub Flush()
        Dim data As Byte() = _out.ToArray()
        _out = New MemoryStream()
        Dim offset As Integer = 0, packetId As Integer = 1
        Do
            Dim chunk As Integer = Math.Min(_packetSize - 8, data.Length - offset)
            Dim last As Boolean = offset + chunk >= data.Length
            Dim packet(chunk + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((chunk + 8) \ 256)
            packet(3) = CByte((chunk + 8) Mod 256)
            ' Header bytes 4 and 5 stay zero here, whereas SQL Server puts the session's SPID
            ' there in the packets it sends.
            packet(6) = CByte(packetId Mod 256)
            Array.Copy(data, offset, packet, 8, chunk)
            _stream.Write(packet, 0, packet.Length)
            offset += chunk
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    ' ---------------------------------------------------------------- writers
    Private Sub B(ParamArray values As Byte())
        _out.Write(values, 0, values.Length)
    End Sub
    Private Sub W16(v As Integer)
        B(CByte(v And &HFF), CByte((v >> 8) And &HFF))
    End Sub
    Private Sub W32(v As Integer)
        _out.Write(BitConverter.GetBytes(v), 0, 4)
    End Sub
    Private Sub W64(v As Long)
        _out.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub
    Private Sub BVarChar(s As String)
        s = If(s, "")
        B(CByte(s.Length))
        Dim bytes = Encoding.Unicode.GetBytes(s)
        _out.Write(bytes, 0, bytes.Length)
    End Sub
    Private Sub USVarChar(s As String)
        W16(s.Length)
        Dim bytes = Encoding.Unicode.GetBytes(s)
        _out.Write(bytes, 0, bytes.Length)
    End Sub

    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Dim len As Integer = 3 + 2 * (newValue.Length + oldValue.Length)
        B(&HE3) : W16(len) : B(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub
    Private Sub EnvChangeBytes(type As Byte, newValue As Byte(), oldValue As Byte())
        B(&HE3) : W16(3 + newValue.Length + oldValue.Length) : B(type)
        B(CByte(newValue.Length)) : _out.Write(newValue, 0, newValue.Length)
        B(CByte(oldValue.Length)) : _out.Write(oldValue, 0, oldValue.Length)
    End Sub

    Private Sub WriteMessageToken(token As Byte, number As Integer, state As Integer, severity As Integer, text As String, proc As String, line As Integer)
        Dim serverName As String = _engine.ServerName
        Dim len As Integer = 4 + 1 + 1 + 2 + 2 * text.Length + 1 + 2 * serverName.Length + 1 + 2 * If(proc, "").Length + 4
        B(token) : W16(len) : W32(number) : B(CByte(state)) : B(CByte(severity))
        USVarChar(text) : BVarChar(serverName) : BVarChar(proc) : W32(line)
    End Sub

    Private Sub WriteDone(status As Integer, curCmd As Integer, count As Long, token As Byte)
        B(token) : W16(status) : W16(curCmd) : W64(count)
    End Sub

    ' ---------------------------------------------------------------- PRELOGIN / LOGIN7
    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator
        Dim options As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            B(CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length))
            offset += options(i).Length
        Next
        B(&HFF)
        For Each o In options
            _out.Write(o, 0, o.Length)
        Next
        Flush()
    End Sub

    Private Shared Function LoginString(msg As Byte(), at As Integer) As String
        Dim offset As Integer = BitConverter.ToUInt16(msg, at)
        Dim length As Integer = BitConverter.ToUInt16(msg, at + 2)
        Return Encoding.Unicode.GetString(msg, offset, length * 2)
    End Function

    Private Sub Login(msg As Byte())
        _packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(msg, 8)))
        Dim optionFlags3 As Byte = msg(27)
        ' Only the user name and database are read. The password is never checked and any user
        ' name gets a session, unlike SQL Server, which rejects unknown logins and wrong
        ' passwords.
        Dim user As String = LoginString(msg, 40)
        Dim database As String = LoginString(msg, 68)
        If database = "" Then database = "master"
        _session = _engine.NewSession(user)
        Try
            _engine.Execute(_session, "USE " & Engine.QuoteName(database), NullSink.Instance)
        Catch ex As SqlError
            WriteMessageToken(&HAA, 4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.", "", 1)
            WriteMessageToken(&HAA, 18456, 1, 14, "Login failed for user '" & user & "'.", "", 1)
            WriteDone(2, 0, 0, &HFD)
            Flush()
            Return
        End Try
        _loginDatabase = _session.Database.Name
        EnvChange(1, _loginDatabase, "master")
        WriteMessageToken(&HAB, 5701, 2, 0, "Changed database context to '" & _loginDatabase & "'.", "", 1)
        EnvChangeBytes(7, Collation, New Byte() {})
        EnvChange(2, "us_english", "")
        WriteMessageToken(&HAB, 5703, 1, 0, "Changed language setting to us_english.", "", 1)
        Dim progName As String = "Microsoft SQL Server"
        B(&HAD) : W16(1 + 4 + 1 + 2 * progName.Length + 4) : B(1) : B(&H74, 0, 0, 4) : BVarChar(progName) : B(15, 0, 7, &HD0)
        EnvChange(4, _packetSize.ToString(), "4096")
        If (optionFlags3 And &H10) <> 0 Then B(&HAE, &HFF)
        WriteDone(0, 0, 0, &HFD)
        Flush()
    End Sub

    ' ---------------------------------------------------------------- requests
    Private Shared Function SkipHeaders(msg As Byte()) As Integer
        If msg.Length >= 4 Then
            Dim total As Integer = BitConverter.ToInt32(msg, 0)
            If total >= 4 AndAlso total <= msg.Length AndAlso total < 1024 Then Return total
        End If
        Return 0
    End Function

    Private Sub SqlBatch(msg As Byte())
        Dim start As Integer = SkipHeaders(msg)
        ' Any ALL_HEADERS block is skipped unread, so a transaction descriptor sent with the batch
        ' has no effect here, unlike in SQL Server.
        Dim sql As String = Encoding.Unicode.GetString(msg, start, msg.Length - start)
        RunRequest(Sub() _engine.Execute(_session, sql, Me), &HFD)
    End Sub

    Private Sub RunRequest(action As Action, finalToken As Byte)
        Dim tranBefore As Integer = _session.TranCount
        Dim failed As Boolean = False
        _doneCount = 0
        Try
            action()
        Catch ex As SqlError
            SendError(ex)
            failed = True
        Catch ex As Exception
            SendError(New SqlError(50000, 16, ex.GetType().Name & ": " & ex.Message))
            failed = True
        End Try
        TranEnvChanges(tranBefore)
        WriteDone(If(failed, 2, 0), 0, 0, finalToken)
        Flush()
    End Sub

    Private Sub TranEnvChanges(tranBefore As Integer)
        Dim descriptor As Byte() = BitConverter.GetBytes(CLng(_session.Id))
        If tranBefore = 0 AndAlso _session.TranCount > 0 Then EnvChangeBytes(8, descriptor, New Byte() {})
        If tranBefore > 0 AndAlso _session.TranCount = 0 Then
            EnvChangeBytes(CByte(If(_session.LastTranCommitted, 9, 10)), New Byte() {}, descriptor)
        End If
    End Sub

    Private Sub SendError(ex As SqlError)
        WriteMessageToken(&HAA, ex.Number, ex.State, ex.Severity, ex.Message, ex.ProcName, ex.LineNumber)
    End Sub

    Private Sub TransactionRequest(msg As Byte())
        Dim p As Integer = SkipHeaders(msg)
        Dim request As Integer = BitConverter.ToUInt16(msg, p)
        RunRequest(Sub()
                       ' Only begin, commit and rollback are acted on. The isolation level and
                       ' name in a begin request and the begin-new flag of commit or rollback are
                       ' ignored. Any other request type just gets a DONE, where SQL Server
                       ' handles or rejects it.
                       Select Case request
                           Case 5 : _engine.Execute(_session, "BEGIN TRANSACTION", NullSink.Instance)
                           Case 7 : _engine.Execute(_session, "COMMIT TRANSACTION", NullSink.Instance)
                           Case 8 : _engine.Execute(_session, "ROLLBACK TRANSACTION", NullSink.Instance)
                       End Select
                   End Sub, &HFD)
    End Sub

    ' RPC: a named procedure, or sp_executesql (ProcID 10) with its statement and parameters.
    Private Sub Rpc(msg As Byte())
        Dim p As Integer = SkipHeaders(msg)
        Dim nameLen As Integer = BitConverter.ToUInt16(msg, p) : p += 2
        Dim procName As String
        If nameLen = &HFFFF Then
            Dim procId As Integer = BitConverter.ToUInt16(msg, p) : p += 2
            ' Only procedure id 10 is mapped to a name. SQL Server also maps the other well-known
            ' ids, such as those for sp_prepare and sp_execute, to their procedures.
            procName = If(procId = 10, "sp_executesql", "sp_proc" & procId)
        Else
            procName = Encoding.Unicode.GetString(msg, p, nameLen * 2) : p += nameLen * 2
        End If
        p += 2
        Dim args As New List(Of RpcParam)
        ' Parsing stops at the first batch separator, so only the first RPC in a message runs,
        ' whereas SQL Server executes each RPC of a batch in turn.
        While p < msg.Length AndAlso msg(p) <> &H80 AndAlso msg(p) <> &HFF
            Dim rp As New RpcParam()
            Dim n As Integer = msg(p) : p += 1
            rp.Name = Encoding.Unicode.GetString(msg, p, n * 2) : p += n * 2
            Dim status As Byte = msg(p) : p += 1
            rp.IsOutput = (status And 1) <> 0
            rp.TypeInfo = ReadTypeInfo(msg, p)
            rp.Value = ReadValue(msg, p, rp.TypeInfo)
            rp.IsDefault = (status And 2) <> 0
            args.Add(rp)
        End While
        RunRequest(Sub()
                       Dim returnStatus As Integer = _engine.ExecuteRpc(_session, procName, args, Me)
                       B(&H79) : W32(returnStatus)
                       Dim ordinal As Integer = 0
                       For Each rp In args
                           If rp.IsOutput Then
                               Dim name As String = If(rp.Name.StartsWith("@"), rp.Name, "@" & rp.Name)
                               B(&HAC) : W16(ordinal) : BVarChar(name) : B(1) : W32(0) : W16(1)
                               WriteTypeInfo(rp.TypeInfo)
                               WriteValue(rp.TypeInfo, rp.Value)
                           End If
                           ordinal += 1
                       Next
                   End Sub, &HFE)
    End Sub

    ' ---------------------------------------------------------------- TYPE_INFO and values
    Private Shared Function ReadTypeInfo(msg As Byte(), ByRef p As Integer) As TdsType
        Dim t As New TdsType With {.Code = msg(p)}
        p += 1
        Select Case t.Code
            Case &H30 : t.Code = &H26 : t.Length = 1
            Case &H34 : t.Code = &H26 : t.Length = 2
            Case &H38 : t.Code = &H26 : t.Length = 4
            Case &H7F : t.Code = &H26 : t.Length = 8
            Case &H32 : t.Code = &H68 : t.Length = 1
            Case &H3E : t.Code = &H6D : t.Length = 8
            Case &H3D : t.Code = &H6F : t.Length = 8
            Case &H26, &H68, &H6D, &H6F, &H24, &H6E
                t.Length = msg(p) : p += 1
            Case &H6A, &H6C
                t.Length = msg(p) : t.Precision = msg(p + 1) : t.Scale = msg(p + 2) : p += 3
            Case &HE7, &HEF, &HA7, &HAF
                ' The five collation bytes are skipped, and varchar values are later decoded with
                ' code page 1252 whatever collation the client sent, while SQL Server uses that
                ' collation's code page.
                t.Length = BitConverter.ToUInt16(msg, p) : p += 2 + 5
            Case &HA5, &HAD
                t.Length = BitConverter.ToUInt16(msg, p) : p += 2
            Case &HF1
                If msg(p) <> 0 Then Throw New SqlError(8000, 16, "XML schema collections are not supported on parameters.")
                p += 1 : t.Length = &HFFFF
            Case &H28 : t.Length = 3
            Case &H2A, &H29, &H2B : t.Scale = msg(p) : p += 1
            Case &H63, &H23, &H22
                t.Length = BitConverter.ToInt32(msg, p) : p += 4
                If t.Code <> &H22 Then p += 5
            Case Else
                Throw New SqlError(8000, 16, "The incoming parameter type 0x" & Hex(t.Code) & " is not supported by this server.")
        End Select
        Return t
    End Function

    Private Shared Function ReadPlp(msg As Byte(), ByRef p As Integer) As Byte()
        Dim total As Long = BitConverter.ToInt64(msg, p) : p += 8
        If total = -1 Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim chunk As Integer = BitConverter.ToInt32(msg, p) : p += 4
            If chunk = 0 Then Exit Do
            data.Write(msg, p, chunk) : p += chunk
        Loop
        Return data.ToArray()
    End Function

    Private Shared Function ReadValue(msg As Byte(), ByRef p As Integer, t As TdsType) As Object
        Select Case t.Code
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD, &HF1
                Dim bytes As Byte()
                If t.Length = &HFFFF Then
                    bytes = ReadPlp(msg, p)
                Else
                    Dim n As Integer = BitConverter.ToUInt16(msg, p) : p += 2
                    If n = &HFFFF Then Return Nothing
                    bytes = New Byte(n - 1) {}
                    Array.Copy(msg, p, bytes, 0, n) : p += n
                End If
                If bytes Is Nothing Then Return Nothing
                Select Case t.Code
                    Case &HA5, &HAD : Return bytes
                    Case &HA7, &HAF : Return Encoding.GetEncoding(1252).GetString(bytes)
                    Case &HF1 : Return New XmlValue(Encoding.Unicode.GetString(bytes).TrimStart(ChrW(&HFEFF)))
                    Case Else : Return Encoding.Unicode.GetString(bytes)
                End Select
            Case &H63, &H23, &H22
                Dim ptrLen As Integer = msg(p) : p += 1
                p += ptrLen + If(ptrLen > 0, 8, 0)
                Dim n As Integer = BitConverter.ToInt32(msg, p) : p += 4
                If n = -1 Then Return Nothing
                Dim bytes(n - 1) As Byte
                Array.Copy(msg, p, bytes, 0, n) : p += n
                If t.Code = &H22 Then Return bytes
                Return If(t.Code = &H63, Encoding.Unicode.GetString(bytes), Encoding.GetEncoding(1252).GetString(bytes))
        End Select
        Dim len As Integer = msg(p) : p += 1
        If len = 0 Then Return Nothing
        Dim at As Integer = p
        p += len
        Select Case t.Code
            Case &H26
                Select Case len
                    Case 1 : Return msg(at)
                    Case 2 : Return BitConverter.ToInt16(msg, at)
                    Case 4 : Return BitConverter.ToInt32(msg, at)
                    Case Else : Return BitConverter.ToInt64(msg, at)
                End Select
            Case &H68 : Return msg(at) <> 0
            Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(msg, at)), BitConverter.ToDouble(msg, at))
            Case &H6E
                Dim raw As Long = If(len = 4, BitConverter.ToInt32(msg, at), (CLng(BitConverter.ToInt32(msg, at)) << 32) Or BitConverter.ToUInt32(msg, at + 4))
                Return CDec(raw) / 10000D
            Case &H6F
                If len = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(msg, at)).AddMinutes(BitConverter.ToUInt16(msg, at + 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(msg, at)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(msg, at + 4) * 10.0 / 3.0))
            Case &H24
                Dim g(15) As Byte
                Array.Copy(msg, at, g, 0, 16)
                Return New Guid(g)
            Case &H6A, &H6C
                Dim mag(15) As Byte
                Array.Copy(msg, at + 1, mag, 0, len - 1)
                Dim d As New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), msg(at) = 0, CByte(t.Scale))
                Return d
            Case &H28
                Return New DateTime(1, 1, 1).AddDays(msg(at) + msg(at + 1) * 256 + msg(at + 2) * 65536)
            ' ReadTypeInfo accepts datetimeoffset (0x2B), but it has no case here, so a non-null
            ' one ends in the unsupported-value error below, while SQL Server accepts it.
            Case &H2A, &H29
                Dim timeLen As Integer = If(t.Scale <= 2, 3, If(t.Scale <= 4, 4, 5))
                Dim ticks As Long = 0
                For i As Integer = timeLen - 1 To 0 Step -1
                    ticks = ticks * 256 + msg(at + i)
                Next
                ticks *= CLng(Math.Pow(10, 7 - t.Scale))
                Dim days As Integer = msg(at + timeLen) + msg(at + timeLen + 1) * 256 + msg(at + timeLen + 2) * 65536
                Return New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
        End Select
        Throw New SqlError(8000, 16, "Unsupported parameter value.")
    End Function

    Private Sub WriteTypeInfo(t As TdsType)
        B(t.Code)
        Select Case t.Code
            Case &H26, &H68, &H6D, &H6F, &H24 : B(CByte(t.Length))
            Case &H6A, &H6C : B(17, CByte(t.Precision), CByte(t.Scale))
            Case &HE7, &HEF, &HA7, &HAF : W16(t.Length) : _out.Write(Collation, 0, 5)
            Case &HA5, &HAD : W16(t.Length)
        End Select
    End Sub

    Private Sub WriteBytesValue(t As TdsType, bytes As Byte())
        If t.Length = &HFFFF Then
            If bytes Is Nothing Then W64(-1) : Return
            W64(bytes.Length)
            If bytes.Length > 0 Then W32(bytes.Length) : _out.Write(bytes, 0, bytes.Length)
            W32(0)
        Else
            If bytes Is Nothing Then W16(&HFFFF) : Return
            W16(bytes.Length) : _out.Write(bytes, 0, bytes.Length)
        End If
    End Sub

    Private Sub WriteValue(t As TdsType, value As Object)
        Select Case t.Code
            Case &HE7, &HEF
                WriteBytesValue(t, If(value Is Nothing, Nothing, Encoding.Unicode.GetBytes(CStr(Values.ConvertTo(value, SqlType.NVarCharMax)))))
                Return
            Case &HA7, &HAF
                WriteBytesValue(t, If(value Is Nothing, Nothing, Encoding.GetEncoding(1252).GetBytes(CStr(Values.ConvertTo(value, SqlType.NVarCharMax)))))
                Return
            Case &HA5, &HAD
                WriteBytesValue(t, If(value Is Nothing, Nothing, CType(Values.ConvertTo(value, SqlType.Parse("varbinary(max)")), Byte())))
                Return
        End Select
        If value Is Nothing Then B(0) : Return
        Select Case t.Code
            Case &H26
                Dim v As Long = CLng(Values.ConvertTo(value, SqlType.Parse("bigint")))
                Select Case t.Length
                    Case 1 : B(1, CByte(v))
                    Case 2 : B(2) : W16(CInt(v))
                    Case 4 : B(4) : W32(CInt(v))
                    Case Else : B(8) : W64(v)
                End Select
            Case &H68 : B(1, CByte(If(CBool(Values.ConvertTo(value, SqlType.Parse("bit"))), 1, 0)))
            Case &H6D : B(8) : _out.Write(BitConverter.GetBytes(CDbl(Values.ConvertTo(value, SqlType.Parse("float")))), 0, 8)
            Case &H6F
                Dim d As DateTime = CDate(Values.ConvertTo(value, SqlType.Parse("datetime")))
                Dim days As Integer = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                B(8) : W32(days) : W32(CInt(Math.Round((d - d.Date).TotalMilliseconds * 0.3)))
            Case &H24 : B(16) : _out.Write(CType(Values.ConvertTo(value, SqlType.Parse("uniqueidentifier")), Guid).ToByteArray(), 0, 16)
            Case &H6A, &H6C
                Dim d As Decimal = Math.Round(CDec(Values.ConvertTo(value, SqlType.Parse("decimal(38,10)"))), t.Scale)
                Dim scaled As Decimal = Math.Abs(d)
                For i As Integer = 1 To t.Scale
                    scaled *= 10D
                Next
                Dim bits As Integer() = Decimal.GetBits(Decimal.Truncate(scaled))
                B(17, CByte(If(d < 0, 0, 1)))
                W32(bits(0)) : W32(bits(1)) : W32(bits(2)) : W32(0)
        End Select
    End Sub

    Private Shared Function TdsTypeFor(t As SqlType, maxLength As Integer) As TdsType
        Select Case t.Category
            Case "int" : Return New TdsType With {.Code = &H26, .Length = t.ByteSize}
            Case "bit" : Return New TdsType With {.Code = &H68, .Length = 1}
            Case "float" : Return New TdsType With {.Code = &H6D, .Length = 8}
            Case "decimal" : Return New TdsType With {.Code = &H6A, .Length = 17, .Precision = t.Precision, .Scale = t.Scale}
            Case "datetime" : Return New TdsType With {.Code = &H6F, .Length = 8}
            Case "guid" : Return New TdsType With {.Code = &H24, .Length = 16}
            Case "binary"
                Return New TdsType With {.Code = &HA5, .Length = If(t.Length = -1 OrElse maxLength > 8000, &HFFFF, 8000)}
            Case Else
                Return New TdsType With {.Code = &HE7, .Length = If(t.Length = -1 OrElse maxLength > 4000, &HFFFF, 8000)}
        End Select
    End Function

    ' ---------------------------------------------------------------- IResultSink
    Private _doneCount As Integer

    Public Sub ResultSet(columns As List(Of ColumnInfo), rows As List(Of Object())) Implements IResultSink.ResultSet
        Dim types As New List(Of TdsType)
        B(&H81) : W16(columns.Count)
        For i As Integer = 0 To columns.Count - 1
            Dim maxLength As Integer = 0
            For Each r In rows
                If TypeOf r(i) Is String Then maxLength = Math.Max(maxLength, CStr(r(i)).Length)
                If TypeOf r(i) Is XmlValue Then maxLength = 100000
                If TypeOf r(i) Is Byte() Then maxLength = Math.Max(maxLength, CType(r(i), Byte()).Length)
            Next
            ' The wire type comes from a coarse category and, for text and binary, from the
            ' longest value in the rows, and every column is flagged nullable. SQL Server
            ' describes columns by their declared type, length and nullability.
            Dim t As TdsType = TdsTypeFor(columns(i).Type, maxLength)
            types.Add(t)
            W32(0) : W16(If(columns(i).IsIdentity, &H11, 1))
            WriteTypeInfo(t)
            BVarChar(columns(i).Name)
        Next
        For Each r In rows
            B(&HD1)
            For i As Integer = 0 To columns.Count - 1
                WriteValue(types(i), r(i))
            Next
        Next
    End Sub

    Public Sub Message(number As Integer, severity As Integer, text As String) Implements IResultSink.Message
        WriteMessageToken(&HAB, number, 1, severity, text, "", 1)
    End Sub

    Public Sub Done(count As Long, hasCount As Boolean, inProc As Boolean) Implements IResultSink.Done
        WriteDone(If(hasCount, &H10, 0) Or 1, &HC1, count, CByte(If(inProc, &HFF, &HFD)))
    End Sub

    Public Sub DatabaseChanged(oldName As String, newName As String) Implements IResultSink.DatabaseChanged
        EnvChange(1, newName, oldName)
        WriteMessageToken(&HAB, 5701, 2, 0, "Changed database context to '" & newName & "'.", "", 1)
    End Sub
End Class

Public Class TdsType
    Public Code As Byte
    Public Length As Integer
    Public Precision As Integer
    Public Scale As Integer
End Class

Public Class RpcParam
    Public Name As String
    Public IsOutput As Boolean
    Public IsDefault As Boolean
    Public TypeInfo As TdsType
    Public Value As Object
End Class
