' Scripts the user-created objects of one SQL Server database through SMO into .sql files, one
' file per object, in a folder for each object kind under a chosen export path. A caller builds
' ExportDDL with a connection string, database name, target folder and an ExportOptions set of
' flags, then runs Export with a progress callback. Export walks the enabled categories in a fixed
' order, and each private export method sizes the progress range, scripts each object with
' Common.GetScript and saves it through writeFile. The callback field is shared state that Export
' assigns and every export method reads, so those methods depend on Export having set it first.
' The abort flag is polled between categories and inside every loop.
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient
Imports System.IO

Public Class ExportDDL
    ''' <summary>
    ''' Database looked up by name on the server; every export method reads its object collections
    ''' from here.
    ''' </summary>
    Dim db As Database
    Dim exportPath As String
    Dim callback As IProgressCallback
    ''' <summary>
    ''' Every flag in a new ExportOptions is True, but the constructor replaces this instance with
    ''' the caller's options.
    ''' </summary>
    Dim options As ExportOptions = New ExportOptions
    Public Sub New(serverConnectionString As String, dbName As String, exportPath As String, options As ExportOptions)
        ' The SqlConnection is wrapped in an SMO ServerConnection so the Server object uses that
        ' connection string.
        Dim serverConnection = New Microsoft.SqlServer.Management.Common.ServerConnection(New SqlConnection(serverConnectionString))
        Dim server = New Server(serverConnection)
        db = server.Databases(dbName)
        Me.exportPath = exportPath
        Me.options = options
    End Sub

    ''' <summary>
    ''' Categories run in this order: procedures, functions, views, tables, database triggers,
    ''' assemblies, aggregates, synonyms, users, database roles, application roles, schemas, types.
    ''' The Object parameter matches the one-argument delegate shape used to start work on another
    ''' thread, which is why the callback arrives untyped.
    ''' </summary>
    Sub Export(ByVal status As Object)
        ' This cast sits before the Try, so a status that is not an IProgressCallback throws
        ' InvalidCastException without End being called. A status of Nothing casts to Nothing, and
        ' the Begin call below then throws inside the Try.
        callback = DirectCast(status, IProgressCallback)
        Try
            ' The parameterless Begin opens the whole run; the End in Finally closes it on every
            ' path once the Try is entered.
            callback.Begin()
            If options.StoredProcedures Then
                callback.SetText("Exporting Stored Procedures...")
                exportStoredProcedures()
            End If
            ' Exit Sub inside the Try still runs Finally, so an abort between categories still
            ' ends the callback.
            If callback.IsAborting Then Exit Sub
            If options.Functions Then
                callback.SetText("Exporting Functions...")
                exportFunctions()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Views Then
                callback.SetText("Exporting Views...")
                exportViews()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Tables Then
                callback.SetText("Exporting Tables...")
                exportTables()
            End If
            If callback.IsAborting Then Exit Sub
            If options.DatabaseTriggers Then
                callback.SetText("Exporting Database Triggers...")
                exportDBTriggers()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Assemblies Then
                callback.SetText("Exporting Assemblies...")
                exportAssemblies()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Aggregates Then
                callback.SetText("Exporting Aggregates...")
                exportAggregates()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Synonyms Then
                callback.SetText("Exporting Synonyms...")
                exportSynonyms()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Users Then
                callback.SetText("Exporting users...")
                exportUsers()
            End If
            If callback.IsAborting Then Exit Sub
            If options.DatabaseRoles Then
                callback.SetText("Exporting database roles...")
                exportRoles()
            End If
            If callback.IsAborting Then Exit Sub
            If options.ApplicationRoles Then
                callback.SetText("Exporting application roles...")
                exportApplicationRoles()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Schemas Then
                callback.SetText("Exporting schemas...")
                exportSchemas()
            End If
            If callback.IsAborting Then Exit Sub
            If options.Types Then
                callback.SetText("Exporting types...")
                exportTypes()
            End If
        Catch ex As Exception
            ' An exception raised while the user is aborting is swallowed, so a cancelled run ends
            ' quietly. Any other exception, or one thrown before the callback was set, is passed
            ' on to the caller.
            If Not callback Is Nothing AndAlso callback.IsAborting Then
                'User aborted - ignore exception
            Else
                Throw ex
            End If
        Finally
            If Not callback Is Nothing Then callback.End()
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes. The first pass counts non-system procedures to set the progress range,
    ''' and the second pass scripts and writes them.
    ''' </summary>
    Private Sub exportStoredProcedures()
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Stored Procedures")

        IO.Directory.CreateDirectory(path)
        ' Progress is reset to an empty range while the count pass runs, then resized at the next
        ' Begin.
        callback.Begin(count, total)

        For Each sp As StoredProcedure In db.StoredProcedures
            If Not sp.IsSystemObject Then
                publishable += 1
            End If
        Next

        ' The count pass includes encrypted procedures, but the write loop skips them. The final
        ' count can therefore stop below this range.
        callback.Begin(count, publishable)

        For Each sp As StoredProcedure In db.StoredProcedures
            If callback.IsAborting Then Exit For

            ' Encrypted and system procedures are left out of the export.
            If Not sp.IsEncrypted And Not sp.IsSystemObject Then
                Dim scriptText = Common.GetScript(sp)
                ' The file name is schema plus name; for example, dbo and GetOrders give
                ' "dbo.GetOrders.sql", which writeFile then passes through Common.CleanFileName.
                writeFile(sp.Schema & "." & sp.Name & ".sql", path, scriptText)

                ' An abort noticed here keeps the file just written but does not count it in the
                ' progress.
                If callback.IsAborting Then Exit For
                count += 1
                callback.StepTo(count)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike the procedure export, both passes apply the same encrypted and system filter. The
    ''' progress range therefore matches the number of files written.
    ''' </summary>
    Private Sub exportFunctions()
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Functions")

        IO.Directory.CreateDirectory(path)
        callback.Begin(count, total)


        For Each udf As UserDefinedFunction In db.UserDefinedFunctions
            If Not udf.IsEncrypted And Not udf.IsSystemObject Then
                publishable += 1
            End If
        Next
        callback.Begin(count, publishable)
        For Each udf As UserDefinedFunction In db.UserDefinedFunctions
            If callback.IsAborting Then Exit For
            If Not udf.IsEncrypted And Not udf.IsSystemObject Then
                Dim scriptText = Common.GetScript(udf)
                writeFile(udf.Schema & "." & udf.Name & ".sql", path, scriptText)
                If callback.IsAborting Then Exit For
                count += 1
                callback.StepTo(count)
            End If
        Next
    End Sub
    ''' <summary>
    ''' There is no empty-range Begin here; the range is set only after counting.
    ''' </summary>
    Private Sub exportViews()
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Views")

        IO.Directory.CreateDirectory(path)

        For Each view As View In db.Views
            If Not view.IsEncrypted And Not view.IsSystemObject Then
                publishable += 1
            End If
        Next
        callback.Begin(count, publishable)
        For Each view As View In db.Views
            If callback.IsAborting Then Exit For
            If Not view.IsEncrypted And Not view.IsSystemObject Then
                Dim scriptText = Common.GetScript(view)
                writeFile(view.Schema & "." & view.Name & ".sql", path, scriptText)
                If callback.IsAborting Then Exit For
                count += 1
                callback.StepTo(count)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Tables are filtered only on IsSystemObject; no encryption check applies to them.
    ''' </summary>
    Private Sub exportTables()
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Tables")

        IO.Directory.CreateDirectory(path)

        For Each table As Table In db.Tables
            If Not table.IsSystemObject Then
                publishable += 1
            End If
        Next
        callback.Begin(count, publishable)
        For Each table As Table In db.Tables
            If callback.IsAborting Then Exit For
            If Not table.IsSystemObject Then
                Dim scriptText = Common.GetScript(table)
                writeFile(table.Schema & "." & table.Name & ".sql", path, scriptText)
                If callback.IsAborting Then Exit For
                count += 1
                callback.StepTo(count)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Database DDL triggers are not schema-scoped, so each file is named by the trigger name
    ''' alone. This loop checks for abort only after each write, not before scripting.
    ''' </summary>
    Private Sub exportDBTriggers()
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Database Triggers")

        IO.Directory.CreateDirectory(path)

        For Each trigger As DatabaseDdlTrigger In db.Triggers
            If Not trigger.IsEncrypted And Not trigger.IsSystemObject Then
                publishable += 1
            End If
        Next
        callback.Begin(count, publishable)
        For Each trigger As DatabaseDdlTrigger In db.Triggers
            If Not trigger.IsEncrypted And Not trigger.IsSystemObject Then
                Dim scriptText = Common.GetScript(trigger)
                writeFile(trigger.Name & ".sql", path, scriptText)
                If callback.IsAborting Then Exit For
                count += 1
                callback.StepTo(count)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Assemblies are named without a schema prefix, and only system assemblies are skipped.
    ''' </summary>
    Private Sub exportAssemblies()
        Dim count As Integer = 0
        Dim total As Integer = 0
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Assemblies")

        IO.Directory.CreateDirectory(path)

        For Each assembly As SqlAssembly In db.Assemblies
            If Not assembly.IsSystemObject Then
                publishable += 1
            End If
        Next
        callback.Begin(count, publishable)
        For Each assembly As SqlAssembly In db.Assemblies
            If callback.IsAborting Then Exit For
            If Not assembly.IsSystemObject Then
                Dim scriptText = Common.GetScript(assembly)
                writeFile(assembly.Name & ".sql", path, scriptText)
                If callback.IsAborting Then Exit For
                count += 1
                callback.StepTo(count)
            End If
        Next
    End Sub
    ''' <summary>
    ''' No filtering is done, so the range is the full collection count and every aggregate is
    ''' written.
    ''' </summary>
    Private Sub exportAggregates()
        Dim count As Integer = 0
        Dim total As Integer = db.UserDefinedAggregates.Count
        Dim publishable As Integer = 0
        Dim path = System.IO.Path.Combine(exportPath, "Aggregates")

        IO.Directory.CreateDirectory(path)

        callback.Begin(count, total)
        For Each aggregate As UserDefinedAggregate In db.UserDefinedAggregates
            If callback.IsAborting Then Exit For
            Dim scriptText = Common.GetScript(aggregate)
            writeFile(aggregate.Schema & "." & aggregate.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit For
            count += 1
            callback.StepTo(count)
        Next
    End Sub
    ''' <summary>
    ''' Progress begins before the folder is created; every synonym in the collection is scripted
    ''' without filtering.
    ''' </summary>
    Private Sub exportSynonyms()
        Dim count As Integer = 0
        Dim total As Integer = db.Synonyms.Count
        Dim publishable As Integer = 0

        callback.Begin(count, total)

        Dim path = System.IO.Path.Combine(exportPath, "Synonyms")
        IO.Directory.CreateDirectory(path)

        For Each synonym As Synonym In db.Synonyms
            If callback.IsAborting Then Exit For
            Dim scriptText = Common.GetScript(synonym)
            writeFile(synonym.Schema & "." & synonym.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit For
            count += 1
            callback.StepTo(count)
        Next
    End Sub
    ''' <summary>
    ''' No system filter is applied, so every role in db.Roles is scripted, named by role name
    ''' alone.
    ''' </summary>
    Private Sub exportRoles()
        Dim count As Integer = 0
        Dim total As Integer = db.Roles.Count
        Dim publishable As Integer = 0

        callback.Begin(count, total)

        ' The nested "Security\Roles" path is created in one call, because
        ' Directory.CreateDirectory creates any missing parent folders.
        Dim path = System.IO.Path.Combine(exportPath, "Security\Roles")
        IO.Directory.CreateDirectory(path)

        For Each role As DatabaseRole In db.Roles
            If callback.IsAborting Then Exit For

            Dim scriptText = Common.GetScript(role)
            writeFile(role.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit For
            count += 1
            callback.StepTo(count)
        Next
    End Sub
    ''' <summary>
    ''' Every schema in the collection is written to Security\Schemas, named by schema name alone,
    ''' with no filter.
    ''' </summary>
    Private Sub exportSchemas()
        Dim count As Integer = 0
        Dim total As Integer = db.Schemas.Count
        Dim publishable As Integer = 0

        callback.Begin(count, total)

        Dim path = System.IO.Path.Combine(exportPath, "Security\Schemas")
        IO.Directory.CreateDirectory(path)

        For Each schema As Schema In db.Schemas
            If callback.IsAborting Then Exit For

            Dim scriptText = Common.GetScript(schema)
            writeFile(schema.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit For
            count += 1
            callback.StepTo(count)
        Next
    End Sub
    ''' <summary>
    ''' Every user in db.Users is scripted with no filter, one file per user name under
    ''' Security\Users.
    ''' </summary>
    Private Sub exportUsers()
        Dim count As Integer = 0
        Dim total As Integer = db.Users.Count
        Dim publishable As Integer = 0

        callback.Begin(count, total)

        Dim path = System.IO.Path.Combine(exportPath, "Security\Users")
        IO.Directory.CreateDirectory(path)

        For Each user As User In db.Users
            If callback.IsAborting Then Exit For

            Dim scriptText = Common.GetScript(user)
            writeFile(user.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit For
            count += 1
            callback.StepTo(count)
        Next
    End Sub


    ''' <summary>
    ''' Application roles follow the same unfiltered pattern, written under Security\Application
    ''' Roles.
    ''' </summary>
    Private Sub exportApplicationRoles()
        Dim count As Integer = 0
        Dim total As Integer = db.ApplicationRoles.Count
        Dim publishable As Integer = 0

        callback.Begin(count, total)

        Dim path = System.IO.Path.Combine(exportPath, "Security\Application Roles")
        IO.Directory.CreateDirectory(path)

        For Each applicationrole As ApplicationRole In db.ApplicationRoles
            If callback.IsAborting Then Exit For

            Dim scriptText = Common.GetScript(applicationrole)
            writeFile(applicationrole.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit For
            count += 1
            callback.StepTo(count)
        Next
    End Sub
    ''' <summary>
    ''' Four type kinds share one progress range. Data types, table types and CLR types are written
    ''' into one folder, and XML schema collections into a second folder.
    ''' </summary>
    Private Sub exportTypes()
        Dim count As Integer = 0
        Dim path As String
        ' Table types count only on servers with major version 10 or higher, matching the guard on
        ' the loop below. For example, 2 data types, 1 table type, 0 CLR types and 3 XML
        ' collections give a total of 6, and the steps run from 1 to 6.
        Dim total As Integer = db.UserDefinedTypes.Count + If(db.Parent.VersionMajor >= 10, db.UserDefinedTableTypes.Count, 0) + db.UserDefinedDataTypes.Count + db.XmlSchemaCollections.Count
        Dim publishable As Integer = 0

        path = System.IO.Path.Combine(exportPath, "Types\User-defined Data Types")
        IO.Directory.CreateDirectory(path)

        callback.Begin(count, total)

        For Each datatype As UserDefinedDataType In db.UserDefinedDataTypes
            If callback.IsAborting Then Exit For

            Dim scriptText = Common.GetScript(datatype)
            writeFile(datatype.Schema & "." & datatype.Name & ".sql", path, scriptText)
            ' From here on, an abort leaves the whole method. The later type kinds are then
            ' skipped rather than only the current loop.
            If callback.IsAborting Then Exit Sub
            count += 1
            callback.StepTo(count)
        Next

        ' UserDefinedTableTypes is read only when the server reports major version 10 or higher.
        If db.Parent.VersionMajor >= 10 Then
            For Each tabletype As UserDefinedTableType In db.UserDefinedTableTypes
                If callback.IsAborting Then Exit Sub

                Dim scriptText = Common.GetScript(tabletype)
                writeFile(tabletype.Schema & "." & tabletype.Name & ".sql", path, scriptText)
                If callback.IsAborting Then Exit Sub
                count += 1
                callback.StepTo(count)
            Next
        End If

        For Each clrdatatype As UserDefinedType In db.UserDefinedTypes
            If callback.IsAborting Then Exit Sub

            Dim scriptText = Common.GetScript(clrdatatype)
            writeFile(clrdatatype.Schema & "." & clrdatatype.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit Sub
            count += 1
            callback.StepTo(count)
        Next

        ' The path variable is reassigned, so XML schema collections are written to their own
        ' folder and not with the other types.
        path = System.IO.Path.Combine(exportPath, "Types\XML Schema Collections")
        IO.Directory.CreateDirectory(path)

        For Each xmlSchemaCollection As XmlSchemaCollection In db.XmlSchemaCollections
            If callback.IsAborting Then Exit Sub

            Dim scriptText = Common.GetScript(xmlSchemaCollection)
            writeFile(xmlSchemaCollection.Schema & "." & xmlSchemaCollection.Name & ".sql", path, scriptText)
            If callback.IsAborting Then Exit Sub
            count += 1
            callback.StepTo(count)
        Next

    End Sub

    ''' <summary>
    ''' Only the file name is cleaned; the folder is used as given. WriteAllText replaces any
    ''' existing file and writes UTF-16 text with a byte-order mark.
    ''' </summary>
    Private Sub writeFile(fileName As String, folder As String, text As String)
        Dim path = System.IO.Path.Combine(folder, Common.CleanFileName(fileName))
        IO.File.WriteAllText(path, text, System.Text.Encoding.Unicode)
    End Sub

End Class

''' <summary>
''' Each flag turns one category on in Export, and all default to True. Field order here has no
''' effect, because Export fixes the order in which categories run.
''' </summary>
Public Class ExportOptions
    Public StoredProcedures As Boolean = True
    Public Synonyms As Boolean = True
    Public Functions As Boolean = True
    Public Tables As Boolean = True
    Public DatabaseTriggers As Boolean = True
    Public Assemblies As Boolean = True
    Public Aggregates As Boolean = True
    Public Views As Boolean = True
    Public Users As Boolean = True
    Public Schemas As Boolean = True
    Public DatabaseRoles As Boolean = True
    Public ApplicationRoles As Boolean = True
    Public Types As Boolean = True
End Class
