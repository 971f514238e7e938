' Stand-in for SMO's Microsoft.SqlServer.Management.Common: the server connection, which runs
' scripts (split on GO lines) and queries through System.Data.SqlClient.
Namespace Common
    Public Class ConnectionSettings
        Private _connectionString As String
        Public Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = value
            End Set
        End Property
    End Class

    Public Class ServerConnection
        Inherits ConnectionSettings

        ''' <summary>Takes the connection string of the (unopened) connection; each call opens its own connection.</summary>
        Public Sub New(connection As SqlConnection)
            ConnectionString = connection.ConnectionString
        End Sub

        Public ReadOnly Property ServerInstance As String
            Get
                Return New SqlConnectionStringBuilder(ConnectionString).DataSource
            End Get
        End Property

        Friend Function Open(database As String) As SqlConnection
            Dim b As New SqlConnectionStringBuilder(ConnectionString)
            If database IsNot Nothing Then b.InitialCatalog = database
            Dim cn As New SqlConnection(b.ConnectionString)
            cn.Open()
            Return cn
        End Function

        Public Shared Function SplitBatches(script As String) As IEnumerable(Of String)
            Return Regex.Split(script, "^\s*GO\s*(?:--.*)?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Where(Function(b) b.Trim() <> "")
        End Function

        Public Function ExecuteNonQuery(script As String) As Integer
            Return ExecuteNonQuery(script, Nothing)
        End Function

        Friend Function ExecuteNonQuery(script As String, database As String) As Integer
            Dim total As Integer = 0
            Using cn = Open(database)
                For Each batch In SplitBatches(script)
                    ' CommandTimeout 0 lets every batch run with no time limit in this stub,
                    ' unlike SMO, where commands from ServerConnection use its StatementTimeout,
                    ' which is 600 seconds by default.
                    Using cmd As New SqlCommand(batch, cn) With {.CommandTimeout = 0}
                        total += Math.Max(0, cmd.ExecuteNonQuery())
                    End Using
                Next
            End Using
            Return total
        End Function

        Public Function ExecuteWithResults(sql As String) As DataSet
            Return ExecuteWithResults(sql, Nothing)
        End Function

        Friend Function ExecuteWithResults(sql As String, database As String) As DataSet
            Dim ds As New DataSet()
            Using cn = Open(database), da As New SqlDataAdapter(sql, cn)
                da.SelectCommand.CommandTimeout = 0
                da.Fill(ds)
            End Using
            Return ds
        End Function
    End Class
End Namespace
