' Stand-in for SQL Server Management Studio: "Ssms.exe file.sql -S server -d database -E | -U login
' -P password" runs the file's batches (split on GO lines) and prints what the server sends back.
Module Program
    ''' <summary>
    ''' SSMS only opens the file in a connected query window and runs nothing. This stub executes
    ''' every batch at once and prints the results to the console.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim file As String = Nothing, server As String = "127.0.0.1", database As String = "master"
        Dim login As String = Nothing, password As String = "", integrated As Boolean = False
        Dim i As Integer = 0
        While i < args.Length
            Select Case args(i)
                Case "-S" : i += 1 : server = args(i)
                Case "-d" : i += 1 : database = args(i)
                Case "-U" : i += 1 : login = args(i)
                Case "-P" : i += 1 : password = args(i)
                Case "-E" : integrated = True
                Case "-nosplash"
                Case Else : file = args(i)
            End Select
            i += 1
        End While
        Dim builder As New SqlConnectionStringBuilder With {.DataSource = server, .InitialCatalog = database, .Pooling = False}
        If integrated OrElse login Is Nothing Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = login
            builder.Password = password
        End If
        Console.WriteLine("Server: " & server & "  Database: " & database)
        If file Is Nothing Then Return 0
        Dim failed As Boolean = False
        Try
            Using cn As New SqlConnection(builder.ConnectionString)
                AddHandler cn.InfoMessage, Sub(sender, e) Console.WriteLine(e.Message)
                cn.Open()
                ' Only a bare GO line splits batches here; SSMS also accepts a count such as GO 5,
                ' which here stays inside the batch text.
                For Each batch In Regex.Split(System.IO.File.ReadAllText(file), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim() = "" Then Continue For
                    Try
                        Using cmd As New SqlCommand(batch, cn), rdr = cmd.ExecuteReader()
                            Do
                                If rdr.FieldCount > 0 Then
                                    Dim names As New List(Of String)
                                    For c As Integer = 0 To rdr.FieldCount - 1
                                        names.Add(rdr.GetName(c))
                                    Next
                                    Console.WriteLine(String.Join(vbTab, names))
                                    Dim count As Integer = 0
                                    While rdr.Read()
                                        Dim values As New List(Of String)
                                        For c As Integer = 0 To rdr.FieldCount - 1
                                            values.Add(If(rdr.IsDBNull(c), "NULL", Convert.ToString(rdr.GetValue(c))))
                                        Next
                                        Console.WriteLine(String.Join(vbTab, values))
                                        count += 1
                                    End While
                                    Console.WriteLine("(" & count & " rows affected)")
                                End If
                            Loop While rdr.NextResult()
                            If rdr.RecordsAffected > 0 Then Console.WriteLine("(" & rdr.RecordsAffected & " rows affected)")
                        End Using
                    Catch ex As SqlException
                        failed = True
                        For Each er As SqlError In ex.Errors
                            Console.WriteLine("Msg " & er.Number & ", Level " & er.Class & ", State " & er.State & ", Line " & er.LineNumber)
                            Console.WriteLine(er.Message)
                        Next
                    End Try
                Next
            End Using
        Catch ex As SqlException
            Console.WriteLine(ex.Message)
            Return 1
        End Try
        Return If(failed, 1, 0)
    End Function
End Module
