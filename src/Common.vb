Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo

''' <summary>
''' Paths, names and helpers shared by the forms, the tree and the export and snapshot classes.
''' </summary>
Public Module Common

    ''' <summary>
    ''' A snapshot chosen as the other side of a Quick Compare.
    ''' </summary>
    Public Class DDLSnapshotDB
        Public Property SnapshotID As Integer
        Public Property SnapshotName As String
        Public Property DDLConnectionString As String
    End Class

    Public ReadOnly Property DiffMergePath As String
        Get
            Return My.Settings.DiffMergePath
        End Get
    End Property

    Public ReadOnly Property RedgateSQLComparePath As String
        Get
            Return My.Settings.RedGateSQLComparePath
        End Get
    End Property

    ''' <summary>
    ''' The folder for temporary compare files: the TempPath setting, or a folder under the user's
    ''' temp path. It is created when missing.
    ''' </summary>
    Public Function GetAppTempStoragePath() As String
        Dim tempPath As String = My.Settings.TempPath
        If String.IsNullOrEmpty(tempPath) Then tempPath = Path.Combine(Path.GetTempPath(), My.Application.Info.ProductName)
        Directory.CreateDirectory(tempPath)
        Return tempPath
    End Function

    ''' <summary>
    ''' The default export folder: the ExportDefaultPath setting, or a folder in My Documents. It is
    ''' created when missing.
    ''' </summary>
    Public Function GetDefaultExportPath() As String
        Dim exportPath As String = My.Settings.ExportDefaultPath
        If String.IsNullOrEmpty(exportPath) Then exportPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), My.Application.Info.ProductName & " Exports")
        Directory.CreateDirectory(exportPath)
        Return exportPath
    End Function

    ''' <summary>
    ''' Replaces the characters a file name cannot hold with underscores.
    ''' </summary>
    Public Function CleanFileName(ByVal name As String) As String
        For Each c As Char In Path.GetInvalidFileNameChars()
            name = name.Replace(c, "_"c)
        Next
        Return name
    End Function

    ''' <summary>
    ''' Quotes a name as T-SQL's QUOTENAME does: [name] with ] doubled, or 'name' / "name" with the
    ''' quote doubled.
    ''' </summary>
    Public Function QuoteName(ByVal name As String, Optional ByVal quoteChar As String = "[") As String
        Select Case quoteChar
            Case "'", """"
                Return quoteChar & name.Replace(quoteChar, quoteChar & quoteChar) & quoteChar
            Case Else
                Return "[" & name.Replace("]", "]]") & "]"
        End Select
    End Function

    ''' <summary>
    ''' The name the recorded events give a server: its machine name, and its instance for a named
    ''' instance.
    ''' </summary>
    Public Function EventServerName(ByVal server As Server) As String
        If server.InstanceName.Length > 0 Then Return server.NetName & "\" & server.InstanceName
        Return server.NetName
    End Function

    ''' <summary>
    ''' Reads the compressed DDL of a snapshot entry and returns it as text.
    ''' </summary>
    Public Function GetSnapshotDDL(ByVal ddlRef As Integer, ByVal connectionString As String) As String
        Using cn As New SqlConnection(connectionString), cmd As New SqlCommand("zzCodeHistory.SnapshotDDL_Get", cn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = My.Settings.CommandTimeOut
            cmd.Parameters.AddWithValue("@DDLID", ddlRef)
            cn.Open()
            Dim ddl = cmd.ExecuteScalar()
            If ddl Is Nothing OrElse IsDBNull(ddl) Then Return ""
            Return Snapshot.UnCompressString(CType(ddl, Byte()))
        End Using
    End Function

    ''' <summary>
    ''' The items joined into one line with the separator, e.g. "A, B, C".
    ''' </summary>
    Public Function ArrayListToCSV(ByVal items As ArrayList, ByVal separator As String) As String
        Return String.Join(separator, items.Cast(Of Object)().Select(Function(i) i.ToString()))
    End Function

    ''' <summary>
    ''' The SMO object's script as text, its batches joined with GO.
    ''' </summary>
    Public Function GetScript(ByVal smoObject As Object) As String
        Dim batches = CType(smoObject, IScriptable).Script()
        Dim sb As New Text.StringBuilder()
        For Each batch As String In batches
            sb.Append(batch.TrimEnd()).Append(vbCrLf).Append("GO").Append(vbCrLf)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Reads the latest released version from LatestVersionURL. Without network it throws; the
    ''' caller stays silent.
    ''' </summary>
    Public Function GetLatestVersion() As String
        Using client As New Net.WebClient()
            Return client.DownloadString(My.Resources.LatestVersionURL).Trim()
        End Using
    End Function

    ''' <summary>
    ''' Fills the table with the rows of a query or procedure; parameters come as name, value pairs.
    ''' </summary>
    Public Function FillTable(ByVal table As DataTable, ByVal connectionString As String, ByVal sql As String, ByVal commandType As CommandType, ByVal ParamArray parameters As Object()) As DataTable
        Using cn As New SqlConnection(connectionString), cmd As New SqlCommand(sql, cn), da As New SqlDataAdapter(cmd)
            cmd.CommandType = commandType
            cmd.CommandTimeout = My.Settings.CommandTimeOut
            For i As Integer = 0 To parameters.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
            Next
            da.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' The number of objects of each type in a snapshot, for the snapshot report.
    ''' </summary>
    Public Function getSnapshotStatsDT(ByVal snapshotID As Integer, ByVal connectionString As String) As SnapshotStats.SnapshotStatsDataTable
        Return CType(FillTable(New SnapshotStats.SnapshotStatsDataTable(), connectionString, "zzCodeHistory.SnapshotStats_Get", CommandType.StoredProcedure, "@SnapshotID", snapshotID), SnapshotStats.SnapshotStatsDataTable)
    End Function

    ''' <summary>
    ''' The snapshot's own row: name, folder, notes, source database, date and creator.
    ''' </summary>
    Public Function getSnapshotInfoDT(ByVal snapshotID As Integer, ByVal connectionString As String) As SnapshotStats.SnapshotInfoDataTable
        Return CType(FillTable(New SnapshotStats.SnapshotInfoDataTable(), connectionString, "zzCodeHistory.SnapshotInfo_Get", CommandType.StoredProcedure, "@SnapshotID", snapshotID), SnapshotStats.SnapshotInfoDataTable)
    End Function
End Module
