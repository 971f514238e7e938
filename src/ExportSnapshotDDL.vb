' Writes the object scripts of one stored snapshot to .sql files in a folder tree. Export is the
' entry point: it takes the progress callback, creates the root folder if needed and calls
' ExportDDL. ExportDDL first asks exportCount for the progress range, then reads one row per
' object and hands each row to exportObject. exportObject picks a subfolder from the object type,
' unpacks the stored bytes and writes the text. The callback field is set only in Export and is
' used again in ExportDDL, so Export must run first.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Public Class ExportSnapshotDDL
   Private callback As IProgressCallback
   Private snapshotID As Integer
   Private connectionString As String
   Private exportPath As String

   Public Sub New(ByVal snapshotID As Integer, ByVal connectionString As String, ByVal exportPath As String)
      Me.snapshotID = snapshotID
      Me.connectionString = connectionString
      Me.exportPath = exportPath
   End Sub

   ''' <summary>
   ''' An argument that is not an IProgressCallback makes DirectCast throw before the Try, so that
   ''' error reaches the caller. Failures after the cast are shown in a message box and not
   ''' rethrown, and End runs whenever callback is set.
   ''' </summary>
   Public Sub Export(ByVal status As Object)
      callback = DirectCast(status, IProgressCallback)
      Try

         callback.Begin()
         callback.SetText("Exporting")
         If Not Directory.Exists(exportPath) Then
            Directory.CreateDirectory(exportPath)
         End If
         ExportDDL()

      Catch ex As System.Exception
         MessageBox.Show(ex.ToString)
      Finally
         If callback IsNot Nothing Then
            callback.End()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Returns the row total that the stored procedure reports for this snapshot. ExportDDL uses it
   ''' as the upper bound of the progress range, not to limit its loop.
   ''' </summary>
   Private Function exportCount() As Integer
      Dim conn As New SqlConnection(connectionString)
      Dim cmd As New SqlCommand("zzCodeHistory.SnapshotExportCount_Get", conn)
      cmd.CommandType = System.Data.CommandType.StoredProcedure
      cmd.Parameters.AddWithValue("@SnapshotID", snapshotID)

      Using (conn)
         conn.Open()
         exportCount = CInt(cmd.ExecuteScalar())
      End Using
   End Function

   ''' <summary>
   ''' Streams the snapshot rows and exports each one. A row that fails, for example on a null
   ''' column that CStr or DirectCast cannot convert, is reported through SetError and the loop
   ''' moves on.
   ''' </summary>
   Private Sub ExportDDL()
      Dim max As Integer = exportCount()
      Dim numExported As Integer = 0

      callback.Begin(0, max)

      Dim conn As New SqlConnection(connectionString)
      Dim cmd As New SqlCommand("zzCodeHistory.SnapshotExport_Get", conn)
      cmd.CommandType = System.Data.CommandType.StoredProcedure
      cmd.Parameters.AddWithValue("@SnapshotID", snapshotID)

      Using (conn)
         conn.Open()
         Dim rdr As SqlDataReader = cmd.ExecuteReader

         While rdr.Read
            Dim name As String = ""
            Dim schema As String = ""

            Try
               name = CStr(rdr.Item("ObjectName"))
               schema = CStr(rdr.Item("SchemaName"))
               exportObject(CStr(rdr.Item("ObjectType")), schema, name, DirectCast(rdr.Item("DDL"), Byte()))
            Catch ex As Exception
               callback.SetError(ex)
            End Try

            ' Failed rows are counted too, so progress reaches the total even when some objects
            ' were not written. The abort check comes after counting, so an abort stops before
            ' that row's step is reported.
            numExported = numExported + 1
            If callback.IsAborting Then
               Exit While
            End If
            callback.StepTo(numExported)
         End While
      End Using

   End Sub

   ''' <summary>
   ''' Builds exportPath, then a type folder, then name.sql. For example, a PROCEDURE row with
   ''' schema dbo and name GetOrders goes to Stored Procedures, and its file is the cleaned text
   ''' dbo.GetOrders plus .sql. Types not listed below go to Other.
   ''' </summary>
   Private Sub exportObject(ByVal objectType As String, ByVal schemaName As String, ByVal objectName As String, ByVal compressedDDL() As Byte)
      Dim ddl As String

      Dim fullExportPath As String = exportPath
      Select Case objectType
         Case "PROCEDURE"
            fullExportPath = Path.Combine(fullExportPath, "Stored Procedures")
         Case "FUNCTION"
            fullExportPath = Path.Combine(fullExportPath, "Functions")
         Case "TABLE"
            fullExportPath = Path.Combine(fullExportPath, "Tables")
         Case "VIEW"
            fullExportPath = Path.Combine(fullExportPath, "Views")
         Case "SYNONYM"
            fullExportPath = Path.Combine(fullExportPath, "Synonyms")
         Case "AGGREGATE"
            fullExportPath = Path.Combine(fullExportPath, "Aggregates")
         Case "TRIGGER"
            fullExportPath = Path.Combine(fullExportPath, "Database Triggers")
         Case "ASSEMBLY"
            fullExportPath = Path.Combine(fullExportPath, "Assemblies")
         ' All five user kinds share one folder.
         Case "SQL USER", "WINDOWS USER", "GROUP USER", "CERTIFICATE USER", "ASYMMETRIC KEY USER"
            fullExportPath = Path.Combine(fullExportPath, "Security\Users")
         Case "ROLE"
            fullExportPath = Path.Combine(fullExportPath, "Security\Roles")
         Case "SCHEMA"
            fullExportPath = Path.Combine(fullExportPath, "Security\Schemas")
         Case "APPLICATION ROLE"
            fullExportPath = Path.Combine(fullExportPath, "Security\Application Roles")
         Case "TYPE"
            fullExportPath = Path.Combine(fullExportPath, "Types\User-defined Data Types")
         Case "XML SCHEMA COLLECTION"
            fullExportPath = Path.Combine(fullExportPath, "Types\XML Schema Collections")
         Case Else
            fullExportPath = Path.Combine(fullExportPath, "Other")
      End Select

      ddl = Snapshot.UnCompressString(compressedDDL)

      ' Each type subfolder is created on first use, so only folders for types present in the
      ' snapshot appear.
      If Not Directory.Exists(fullExportPath) Then
         Directory.CreateDirectory(fullExportPath)
      End If

      ' An empty schema name gives a file named by the object alone, with no leading dot.
      If schemaName.Length > 0 Then
         fullExportPath = Path.Combine(fullExportPath, Common.CleanFileName(schemaName & "." & objectName) & ".sql")
      Else
         fullExportPath = Path.Combine(fullExportPath, Common.CleanFileName(objectName) & ".sql")
      End If

      ' Any existing file at the path is overwritten, and the text is written as UTF-16
      ' (Encoding.Unicode). When two rows clean to the same name in one folder, only the last one
      ' remains.
      System.IO.File.WriteAllText(fullExportPath, ddl, System.Text.Encoding.Unicode)

   End Sub

End Class
