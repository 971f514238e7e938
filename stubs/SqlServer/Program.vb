' Stand-in for SQL Server: starts the TDS listener on 127.0.0.1 and runs until stopped.
Module Program
    Sub Main(args As String())
        Dim port As Integer = 1433
        If args.Length > 0 Then port = CInt(args(0))
        Dim server As New TdsServer()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & server.Start(port))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
