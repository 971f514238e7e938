' Captures the DDL of one SQL Server database's user objects through SMO and records it as a named
' snapshot, using stored procedures on a second connection. The constructor binds to the database
' and preloads the properties the filters read. CreateSnapshot then opens that second connection
' and a transaction, calls insertSnapshot to get the snapshot ID, and runs one routine per object
' kind in a fixed order. Each routine scripts its objects with Common.GetScript and hands them to
' insertSnapshotEntry, which stores a SHA-256 hash and the compressed UTF-16 script. Progress and
' cancellation go through a shared IProgressCallback field, and all rows commit together only when
' every kind finishes.
Imports ICSharpCode.SharpZipLib
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Sdk.Sfc

Imports System.Security.Cryptography
Imports System.Data.SqlClient

Public Class Snapshot
Public Enum ObjectType2 As Integer
    NotApplicable
    ScalarUDF
    InlineUDF
    TableUDF
    UserDefinedDataType
    UserDefinedTableType
    UserDefinedType
End Enum


''' <summary>
''' SMO database being scripted. It is set once in the constructor and read by every capture
''' routine.
''' </summary>
Dim db As Database
Dim _ddlConnectionString As String
''' <summary>
''' Output of insertSnapshot, sent with every entry row, so insertSnapshot must run before any
''' insertSnapshotEntry call.
''' </summary>
Dim snapshotID As Int32
''' <summary>
''' Machine name, plus "\instance" for a named instance, stored on every entry row.
''' </summary>
Dim serverName As String


Dim dbName As String
Dim callback As IProgressCallback
Dim tran As SqlTransaction
''' <summary>
''' Connection on which all inserts run. CreateSnapshot replaces this initial instance with one
''' opened on the DDL connection string.
''' </summary>
Dim cn As SqlConnection = New SqlConnection
''' <summary>
''' Transaction that every insert command joins. Nothing is kept unless CreateSnapshot reaches
''' Commit.
''' </summary>
Dim t As SqlClient.SqlTransaction

Dim _snapshotName As String
Dim _folder As String
Dim _notes As String

''' <summary>
''' Denominator for the step labels. CreateSnapshot has seventeen labelled steps, one of which
''' depends on the server version.
''' </summary>
Dim totalParts As Integer = 17
Dim currentPart As Integer = 1


Public Sub New( _
       ByRef dbName As String, _
       ByVal serverConnectionString As String, _
       ByVal ddlConnectionString As String, _
       ByVal SnapshotName As String, _
       ByVal Folder As String, _
       ByVal Notes As String)


    ' Metadata comes from the server connection string. The snapshot rows go through the separate
    ' DDL connection string.
    Dim srv As New Server(New ServerConnection(New SqlClient.SqlConnection(serverConnectionString)))
    Dim db As Database
    db = srv.Databases(dbName)



    Me.db = db
    Me._ddlConnectionString = ddlConnectionString
    Me.dbName = dbName

    ' For a named instance, NetName "HOST" and InstanceName "INST" give "HOST\INST". A default
    ' instance has an empty InstanceName and keeps just "HOST".
    Me.serverName = db.Parent.NetName
    If db.Parent.InstanceName.Length > 0 Then
        serverName &= "\" & db.Parent.InstanceName
    End If

    _snapshotName = SnapshotName
    _folder = Folder
    _notes = Notes


    With srv
        ' Asks SMO to load these properties with each collection, so the IsSystemObject and
        ' IsEncrypted tests in the capture loops do not need a round trip per object.
        .SetDefaultInitFields(GetType(StoredProcedure), "IsSystemObject", "IsEncrypted")
    End With

    With srv
        .SetDefaultInitFields(GetType(View), "IsSystemObject", "IsEncrypted")
    End With

    With srv
        .SetDefaultInitFields(GetType(Table), "IsSystemObject")
    End With

    With srv
        .SetDefaultInitFields(GetType(Database), "IsAccessible", "IsSystemObject", "IsDatabaseSnapshot")
    End With

End Sub


''' <summary>
''' Runs the whole capture on one transaction and reports through status. Every step label uses
''' nextPart, and each step's IsAborting check returns before Commit, so a cancelled run stores
''' nothing.
''' </summary>
Public Sub CreateSnapshot(ByVal status As Object)


    currentPart = 0


    ' status must implement IProgressCallback. This conversion happens before the Try, so a wrong
    ' type throws out of this method rather than reaching the error box.
    callback = status

    Try
        callback.Begin()
        callback.SetText("Insert Snapshot" & nextPart())
        'Open new connection and begin transaction


        cn = New SqlConnection(Me._ddlConnectionString)
        ' Leaving this block by Return or by an exception before Commit disposes the connection
        ' with the transaction still uncommitted, so no partial snapshot is kept.
        Using cn
            cn.Open()
            t = cn.BeginTransaction()


            ' Must come first: it creates the parent snapshot row and sets snapshotID for all
            ' later entry rows.
            insertSnapshot()

            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for stored procedures" & nextPart())
            getProcedureSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for views" & nextPart())
            getViewSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for synonyms" & nextPart())
            getSynonymSnapshot()
            If callback.IsAborting Then Return

            callback.SetText("Generating DDL for tables" & nextPart())
            getTableSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for triggers" & nextPart())
            getDatabaseTriggerSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for assemblies" & nextPart())
            getAssemblySnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for functions" & nextPart())
            getFunctionSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for aggregates" & nextPart())
            getAggregateSnapshot()
            If callback.IsAborting Then Return

            callback.SetText("Generating DDL for users" & nextPart())
            getUserSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for database role" & nextPart())
            getRoleSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for application roles" & nextPart())
            getApplicationRoleSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for schemas" & nextPart())
            getSchemaSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for user defined data types" & nextPart())
            getUserDefinedDataTypeSnapshot()
            If callback.IsAborting Then Return

            ' On servers below major version 10 this step and its label are skipped, so the last
            ' label reads "16 of 17" instead of "17 of 17".
            If db.Parent.VersionMajor >= 10 Then
                'user defined table types only apply for SQL  2008 servers
                callback.SetText("Generating DDL for user defined table types" & nextPart())
                getUserDefinedTableTypeSnapshot()
            End If
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for user defined types" & nextPart())
            getUserDefinedTypeSnapshot()
            If callback.IsAborting Then Return


            callback.SetText("Generating DDL for xml schema collations" & nextPart())
            getXMLSchemaCollections()
            If callback.IsAborting Then Return

            ' The only commit. Everything inserted since BeginTransaction becomes visible together
            ' here.
            t.Commit()


        End Using


    Catch threadEx As System.Threading.ThreadAbortException

    Catch intThreadEx As System.Threading.ThreadInterruptedException
    Catch ex As Exception
        ' Any other failure, including SQL errors from the inserts, is shown in a message box and
        ' not rethrown. The transaction is never committed on this path.
        System.Windows.Forms.MessageBox.Show(ex.ToString, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
    Finally

        ' callback is Nothing only when status was Nothing. In that case Begin fails inside the
        ' Try, and End is skipped here.
        If Not callback Is Nothing Then
            callback.End()
        End If

    End Try


End Sub


Private Function nextPart() As String

    ' Incremented before formatting, so the reset to 0 in CreateSnapshot makes the first label "(1
    ' of 17)".
    currentPart = currentPart + 1

    ' For currentPart 3 and totalParts 17 this gives " (3 of 17) ...".
    Return String.Format(" ({0} of {1}) ...", currentPart, totalParts)

End Function

''' <summary>
''' Stores non-system, unencrypted user-defined functions, tagging each with its function kind
''' through ObjectType2.
''' </summary>
Private Sub getFunctionSnapshot()

    Dim prog As Integer = 0
    Dim progAmt As Integer = 0

    Dim count As Integer = 0

    db.UserDefinedFunctions.Refresh()

    ' The first pass counts only non-system, unencrypted functions, matching the loop below,
    ' which steps only for those; the bar therefore ends exactly at progAmt.
    For Each udf As UserDefinedFunction In db.UserDefinedFunctions

        If udf.IsSystemObject = False And udf.IsEncrypted = False Then
            progAmt += 1
        End If
    Next

    callback.Begin(prog, progAmt)

    Dim objType As String = "FUNCTION"
    Dim objType2 As ObjectType2 = ObjectType2.NotApplicable

    ' The second pass applies the same filter as the first, so StepTo ends exactly at progAmt. If
    ' nothing qualifies, progAmt is 0 and the bar starts and ends at zero.
    For Each udf As UserDefinedFunction In db.UserDefinedFunctions

        If callback.IsAborting Then Exit For

        If udf.IsSystemObject = False And udf.IsEncrypted = False Then

            ' objType2 is declared outside the loop. A FunctionType other than these three keeps
            ' the value from the previous function, or NotApplicable for the first one.
            Select Case udf.FunctionType

                Case UserDefinedFunctionType.Inline
                    objType2 = ObjectType2.InlineUDF
                Case UserDefinedFunctionType.Scalar
                    objType2 = ObjectType2.ScalarUDF
                Case UserDefinedFunctionType.Table
                    objType2 = ObjectType2.TableUDF

            End Select


            Dim script As String = Common.GetScript(udf)
            Dim objectName As String = udf.Name
            Dim SchemaName As String = udf.Schema

            insertSnapshotEntry(objType, objType2, SchemaName, objectName, script)


            If callback.IsAborting Then Exit For

            count = count + 1


            callback.StepTo(count)

        End If

    Next


End Sub

''' <summary>
''' Aggregates are not filtered, so the collection Count is the exact progress total.
''' </summary>
Private Sub getAggregateSnapshot()

    db.UserDefinedAggregates.Refresh()

    Dim total As Integer = db.UserDefinedAggregates.Count
    Dim count As Integer

    count = 0

    callback.Begin(0, total)

    Dim objType As String = "AGGREGATE"
    For Each agg As UserDefinedAggregate In db.UserDefinedAggregates

        If callback.IsAborting Then Exit For


        Dim script As String = Common.GetScript(agg)
        Dim objectName As String = agg.Name
        Dim SchemaName As String = agg.Schema

        insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub

Private Sub getAssemblySnapshot()

    db.Assemblies.Refresh()

    Dim prog As Integer = 0
    Dim progAmt As Integer = 0
    Dim count As Integer

    ' First pass counts only non-system assemblies, the same test the storing loop uses.
    For Each assembly As SqlAssembly In db.Assemblies
        If assembly.IsSystemObject = False Then
            progAmt += 1
        End If
    Next

    callback.Begin(prog, progAmt)


    count = 0


    Dim objType As String = "ASSEMBLY"
    For Each assembly As SqlAssembly In db.Assemblies

        If callback.IsAborting Then Exit For

        If assembly.IsSystemObject = False Then
            Dim script As String = Common.GetScript(assembly)
            Dim objectName As String = assembly.Name
            ' Assemblies are not schema-scoped here and are stored with an empty schema name.
            Dim SchemaName As String = ""


            insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)

            If callback.IsAborting Then Exit For

            count = count + 1
            callback.StepTo(count)

        End If

    Next

End Sub


''' <summary>
''' Database-level DDL triggers, counted and stored with the same non-system, unencrypted filter,
''' and with no schema name.
''' </summary>
Private Sub getDatabaseTriggerSnapshot()

    db.Triggers.Refresh()

    Dim prog As Integer = 0
    Dim progAmt As Integer = 0
    Dim count As Integer

    For Each trig As DatabaseDdlTrigger In db.Triggers
        If trig.IsSystemObject = False And trig.IsEncrypted = False Then
            progAmt += 1
        End If
    Next

    callback.Begin(prog, progAmt)
    count = 0


    Dim objType As String = "TRIGGER"
    For Each trig As DatabaseDdlTrigger In db.Triggers

        If trig.IsSystemObject = False And trig.IsEncrypted = False Then


            ' Unlike the other loops, the abort check sits inside the filter, so skipped triggers
            ' are passed over without checking for cancellation.
            If callback.IsAborting Then Exit For

            Dim script As String = Common.GetScript(trig)
            Dim objectName As String = trig.Name
            Dim SchemaName As String = ""


            insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)
            If callback.IsAborting Then Exit For

            count = count + 1
            callback.StepTo(count)


        End If

    Next


End Sub

''' <summary>
''' Stored procedures, filtered to non-system and unencrypted in both the counting pass and the
''' storing pass.
''' </summary>
Private Sub getProcedureSnapshot()

    db.StoredProcedures.Refresh()

    Dim prog As Integer = 0
    Dim progAmt As Integer = 0

    For Each p As StoredProcedure In db.StoredProcedures

        If p.IsSystemObject = False And p.IsEncrypted = False Then
            progAmt += 1
        End If


    Next

    callback.Begin(prog, progAmt)


    Dim count As Integer = 0


    Dim objType As String = "PROCEDURE"
    For Each p As StoredProcedure In db.StoredProcedures

        If callback.IsAborting Then Exit For

        If p.IsSystemObject = False And p.IsEncrypted = False Then

            Dim script As String = Common.GetScript(p)
            Dim objectName As String = p.Name
            Dim SchemaName As String = p.Schema


            insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)

            If callback.IsAborting Then Exit For

            count = count + 1
            callback.StepTo(count)


        End If

    Next

End Sub


''' <summary>
''' Views use the same two-pass filter as procedures. Encrypted views are skipped entirely.
''' </summary>
Private Sub getViewSnapshot()

    db.Views.Refresh()

    Dim prog As Integer = 0
    Dim progAmt As Integer = 0

    For Each v As View In db.Views

        If v.IsSystemObject = False And v.IsEncrypted = False Then

            progAmt += 1
        End If


    Next

    callback.Begin(prog, progAmt)

    Dim count As Integer = 0


    Dim objType As String = "VIEW"
    For Each v As View In db.Views

        If callback.IsAborting Then Exit For

        If v.IsSystemObject = False And v.IsEncrypted = False Then

            Dim script As String = Common.GetScript(v)
            Dim objectName As String = v.Name
            Dim SchemaName As String = v.Schema


            insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)

            If callback.IsAborting Then Exit For

            count = count + 1
            callback.StepTo(count)


        End If

    Next

End Sub


''' <summary>
''' Tables are filtered only on IsSystemObject; SMO was told to preload just that property in the
''' constructor.
''' </summary>
Private Sub getTableSnapshot()

    db.Tables.Refresh()

    Dim prog As Integer = 0
    Dim progAmt As Integer = 0

    For Each v As Table In db.Tables

        If v.IsSystemObject = False Then

            progAmt += 1
        End If


    Next

    callback.Begin(prog, progAmt)

    Dim count As Integer = 0

    Dim objType As String = "TABLE"
    For Each v As Table In db.Tables

        If callback.IsAborting Then Exit For

        If v.IsSystemObject = False Then

            Dim script As String = Common.GetScript(v)
            Dim objectName As String = v.Name
            Dim SchemaName As String = v.Schema


            insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)


            If callback.IsAborting Then Exit For

            count = count + 1
            callback.StepTo(count)


        End If

    Next


End Sub


''' <summary>
''' Besides the synonym's own script, records what it points at: a coarse target kind plus the base
''' server, database, schema and object, using the long insertSnapshotEntry overload.
''' </summary>
Private Sub getSynonymSnapshot()

    db.Synonyms.Refresh()

    Dim total As Integer = db.Synonyms.Count
    Dim count As Integer

    count = 0

    callback.Begin(0, total)

    Dim objType As String = "SYNONYM"
    Dim objType2 As String
    For Each syn As Synonym In db.Synonyms

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript(syn)
        Dim objectName As String = syn.Name
        Dim SchemaName As String = syn.Schema


        ' All SQL and CLR function and aggregate bases become "FUNCTION", and all procedure kinds
        ' become "PROCEDURE". For example, a synonym over a CLR stored procedure is stored with
        ' target type "PROCEDURE", and any base type not listed becomes "UNKNOWN".
        Select Case syn.BaseType
            Case SynonymBaseType.SqlScalarFunction, _
                SynonymBaseType.SqlTableValuedFunction, _
                SynonymBaseType.SqlInlineTableValuedFunction, _
                SynonymBaseType.ClrScalarFunction, _
            SynonymBaseType.ClrTableValuedFunction, _
            SynonymBaseType.ClrAggregateFunction

                objType2 = "FUNCTION"

            Case SynonymBaseType.SqlStoredProcedure, _
                    SynonymBaseType.ExtendedStoredProcedure, _
                    SynonymBaseType.ReplicationFilterProcedure, _
                    SynonymBaseType.ClrStoredProcedure

                objType2 = "PROCEDURE"
            Case SynonymBaseType.Table
                objType2 = "TABLE"

            Case SynonymBaseType.View
                objType2 = "VIEW"

            Case Else
                objType2 = "UNKNOWN"
        End Select


        insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script, objType2, syn.BaseServer, syn.BaseDatabase, syn.BaseSchema, syn.BaseObject)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub


''' <summary>
''' Every database role is stored, with no system filter, so the collection Count matches the number
''' of StepTo calls.
''' </summary>
Private Sub getRoleSnapshot()

    db.Roles.Refresh()

    Dim total As Integer = db.Roles.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "ROLE"
    Dim objType2 As String = ""
    For Each role As DatabaseRole In db.Roles

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript(role)
        Dim objectName As String = role.Name

        ' objType2 is the empty string and fills the SchemaName argument, so role rows carry an
        ' empty schema name.
        insertSnapshotEntry(objType, ObjectType2.NotApplicable, objType2, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub


''' <summary>
''' Users are stored under an ObjectType derived from how they authenticate. The empty objType2 is
''' passed as their schema name.
''' </summary>
Private Sub getUserSnapshot()

    db.Users.Refresh()

    Dim total As Integer = db.Users.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String
    Dim objType2 As String = ""
    For Each dbUser As User In db.Users
        If callback.IsAborting Then Exit For

        ' For example, a user mapped to a Windows group is stored as "GROUP USER". Any LoginType
        ' not matched here falls back to "SQL USER".
        Select Case dbUser.LoginType

            Case LoginType.AsymmetricKey
                objType = "ASYMMETRIC KEY USER"
            Case LoginType.Certificate
                objType = "CERTIFICATE USER"
            Case LoginType.SqlLogin
                objType = "SQL USER"
            Case LoginType.WindowsGroup
                objType = "GROUP USER"
            Case LoginType.WindowsUser
                objType = "WINDOWS USER"
            Case Else
                objType = "SQL USER"
        End Select


        Dim script As String = Common.GetScript(dbUser)
        Dim objectName As String = dbUser.Name


        insertSnapshotEntry(objType, ObjectType2.NotApplicable, objType2, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub


''' <summary>
''' Every schema in the database is stored, with no system filter, under an empty schema name.
''' </summary>
Private Sub getSchemaSnapshot()

    db.Schemas.Refresh()

    Dim total As Integer = db.Schemas.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "SCHEMA"
    Dim objType2 As String = ""
    For Each Schema As Schema In db.Schemas

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript(Schema)
        Dim objectName As String = Schema.Name

        insertSnapshotEntry(objType, ObjectType2.NotApplicable, objType2, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub

''' <summary>
''' Application roles are stored like database roles, with an empty schema name and no filtering.
''' </summary>
Private Sub getApplicationRoleSnapshot()

    db.ApplicationRoles.Refresh()

    Dim total As Integer = db.ApplicationRoles.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "APPLICATION ROLE"
    Dim objType2 As String = ""
    For Each Role As ApplicationRole In db.ApplicationRoles

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript(Role)
        Dim objectName As String = Role.Name

        insertSnapshotEntry(objType, ObjectType2.NotApplicable, objType2, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub


''' <summary>
''' Alias data types share ObjectType "TYPE" with table types and CLR types; only ObjectType2 tells
''' the three kinds apart in the stored rows.
''' </summary>
Private Sub getUserDefinedDataTypeSnapshot()

    db.UserDefinedDataTypes.Refresh()

    Dim total As Integer = db.UserDefinedDataTypes.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "TYPE"

    For Each [type] As UserDefinedDataType In db.UserDefinedDataTypes

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript([type])
        Dim objectName As String = [type].Name
        Dim SchemaName As String = [type].Schema

        insertSnapshotEntry(objType, ObjectType2.UserDefinedDataType, SchemaName, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub

''' <summary>
''' Called only for major version 10 and above, where SMO exposes this collection.
''' </summary>
Private Sub getUserDefinedTableTypeSnapshot()

    db.UserDefinedTableTypes.Refresh()

    Dim total As Integer = db.UserDefinedTableTypes.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "TYPE"

    For Each [type] As UserDefinedTableType In db.UserDefinedTableTypes

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript([type])
        Dim objectName As String = [type].Name
        Dim SchemaName As String = [type].Schema

        insertSnapshotEntry(objType, ObjectType2.UserDefinedTableType, SchemaName, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)
    Next
End Sub

''' <summary>
''' XML schema collections are schema-scoped, so the real schema name is stored.
''' </summary>
Private Sub getXMLSchemaCollections()

    db.XmlSchemaCollections.Refresh()

    Dim total As Integer = db.XmlSchemaCollections.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "XML SCHEMA COLLECTION"

    For Each xmlSchemaCollection As XmlSchemaCollection In db.XmlSchemaCollections

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript(xmlSchemaCollection)
        Dim objectName As String = xmlSchemaCollection.Name
        Dim SchemaName As String = xmlSchemaCollection.Schema

        insertSnapshotEntry(objType, ObjectType2.NotApplicable, SchemaName, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next
End Sub


''' <summary>
''' CLR user-defined types share objType "TYPE" and are marked with ObjectType2.UserDefinedType.
''' </summary>
Private Sub getUserDefinedTypeSnapshot()

    db.UserDefinedTypes.Refresh()

    Dim total As Integer = db.UserDefinedTypes.Count
    Dim count As Integer


    callback.Begin(0, total)

    count = 0

    Dim objType As String = "TYPE"

    For Each [type] As UserDefinedType In db.UserDefinedTypes

        If callback.IsAborting Then Exit For

        Dim script As String = Common.GetScript([type])
        Dim objectName As String = [type].Name
        Dim SchemaName As String = [type].Schema

        insertSnapshotEntry(objType, ObjectType2.UserDefinedType, SchemaName, objectName, script)

        If callback.IsAborting Then Exit For

        count = count + 1
        callback.StepTo(count)

    Next

End Sub


''' <summary>
''' Short form for everything except synonyms. It forwards Nothing for all five target fields.
''' </summary>
Private Sub insertSnapshotEntry( _
                            ByVal ObjectType As String, _
                            ByVal objectSubType As ObjectType2, _
                            ByVal SchemaName As String, _
                            ByVal ObjectName As String, _
                            ByVal script As String)

    insertSnapshotEntry(ObjectType, objectSubType, SchemaName, ObjectName, script, Nothing, Nothing, Nothing, Nothing, Nothing)

End Sub

Private Sub insertSnapshotEntry( _
                            ByVal ObjectType As String, _
                            ByVal objectSubType As ObjectType2, _
                            ByVal SchemaName As String, _
                            ByVal ObjectName As String, _
                            ByVal script As String, _
                            ByVal targetObjectType As String, _
                            ByVal targetServer As String, _
                            ByVal targetDB As String, _
                            ByVal targetSchema As String, _
                            ByVal targetObject As String)

    Dim hash As Byte() = SHA256_Hash(script)

    ' Same encoding as SHA256_Hash and UnCompressString, so UnCompressString of the stored @DDL
    ' returns the original script text.
    Dim scriptBytes() As Byte = Compress(New System.Text.UnicodeEncoding().GetBytes(script))


    Dim cmd As SqlCommand = New SqlClient.SqlCommand("zzCodeHistory.SnapshotObjects_Insert", cn)
    cmd.CommandType = CommandType.StoredProcedure
    ' A timeout of 0 lets the insert wait indefinitely instead of failing after the default 30
    ' seconds.
    cmd.CommandTimeout = 0
    ' SqlClient rejects commands on a connection that has a pending local transaction unless the
    ' command is enlisted in it.
    cmd.Transaction = t
    Dim zip As ZipOutputStream
    With cmd.Parameters
        .AddWithValue("@SnapshotID", snapshotID)
        .AddWithValue("@ObjectType", ObjectType)
        .AddWithValue("@ObjectType2", objectSubType)
        .AddWithValue("@ServerName", serverName)
        .AddWithValue("@DatabaseName", dbName)
        .AddWithValue("@SchemaName", SchemaName)
        .AddWithValue("@ObjectName", ObjectName)
        .AddWithValue("@TargetObjectType", targetObjectType)
        .AddWithValue("@TargetServerName", targetServer)
        .AddWithValue("@TargetDatabaseName", targetDB)
        .AddWithValue("@TargetSchemaName", targetSchema)
        .AddWithValue("@TargetObjectName", targetObject)
        .AddWithValue("@DDLHash", hash)
        .AddWithValue("@DDL", scriptBytes)
    End With


    cmd.ExecuteNonQuery()

    zip = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(New MemoryStream)

End Sub

''' <summary>
''' Creates the parent snapshot row from the name, folder and notes given to the constructor, and
''' reads back the new identifier.
''' </summary>
Private Sub insertSnapshot()

    Dim sourceDbName As String = db.Name

    Dim cmd As SqlCommand = New SqlClient.SqlCommand("zzCodeHistory.Snapshot_Insert", cn)
    cmd.CommandType = CommandType.StoredProcedure
    cmd.CommandTimeout = 0
    cmd.Transaction = t

    Dim snapParam As SqlParameter
    With cmd.Parameters
        .AddWithValue("@Folder", _folder)
        .AddWithValue("@Notes", _notes)
        .AddWithValue("@SnapshotName", _snapshotName)
        .AddWithValue("@SourceDatabaseName", sourceDbName)
        ' Added with an explicit Int type rather than AddWithValue, because there is no input
        ' value to infer the type from.
        snapParam = .Add("@SnapshotID", SqlDbType.Int)
    End With

    snapParam.Direction = ParameterDirection.Output

    cmd.ExecuteNonQuery()

    ' If the procedure leaves the output as DBNull, CInt throws, and CreateSnapshot shows the
    ' error without committing anything.
    snapshotID = CInt(snapParam.Value)

End Sub

''' <summary>
''' Returns the 32-byte SHA-256 digest of the UTF-16 bytes of Txt.
''' </summary>
Protected Shared Function SHA256_Hash(ByVal Txt As String) As Byte()

    Dim sha256 As SHA256Managed = New SHA256Managed
    Dim u As System.Text.UnicodeEncoding = New System.Text.UnicodeEncoding

    Return sha256.ComputeHash(u.GetBytes(Txt))

End Function

'Gets a byte array of the compressed string.
Public Shared Function CompressString(ByVal value As String) As Byte()
    ' UTF-16 little-endian without a byte-order mark, the same byte form as the hash input and the
    ' @DDL column.
    Return Compress(System.Text.Encoding.Unicode.GetBytes(value))
End Function

''' <summary>
''' Inverse of CompressString: inflate, then decode as UTF-16. Input that is not a zlib stream from
''' Compress throws from the inflater.
''' </summary>
Public Shared Function UnCompressString(ByVal value As Byte()) As String
    Return System.Text.Encoding.Unicode.GetString(Decompress(value))
End Function

'****************************
' Compress a byte array
'****************************
Public Shared Function Compress(ByVal bytes() As Byte) As Byte()

    Dim ms As New MemoryStream
    ' Maximum compression, with a 131072-byte (128 KB) working buffer.
    Dim stream As New ICSharpCode.SharpZipLib.Zip.Compression.Streams.DeflaterOutputStream(ms, New ICSharpCode.SharpZipLib.Zip.Compression.Deflater(ICSharpCode.SharpZipLib.Zip.Compression.Deflater.BEST_COMPRESSION), 131072)

    ' The Deflater is created without the no-header flag, so the output is a zlib-wrapped stream,
    ' which InflaterInputStream in Decompress expects by default.
    stream.Write(bytes, 0, bytes.Length)
    ' Closing flushes the final deflate block into ms; without it ToArray could return truncated
    ' data. MemoryStream.ToArray still works after the stream is closed.
    stream.Close()

    Return ms.ToArray
End Function

'****************************
' Decompress a byte array
'****************************
Public Shared Function Decompress(ByVal bytes() As Byte) As Byte()

    Dim stream As New ICSharpCode.SharpZipLib.Zip.Compression.Streams.InflaterInputStream(New MemoryStream(bytes))
    Dim ms As New MemoryStream
    Dim bytesRead As Integer

    ' In Visual Basic the bound is the upper index, so this buffer holds 4097 bytes. buffer.Length
    ' is used consistently, so the size does not affect correctness.
    Dim buffer(4096) As Byte
    Do
        ' A return of 0 marks the end of the inflated data. Any positive count, even less than a
        ' full buffer, is appended and the loop continues.
        bytesRead = stream.Read(buffer, 0, buffer.Length)
        If bytesRead > 0 Then
            ms.Write(buffer, 0, bytesRead)
        Else
            Exit Do
        End If
    Loop

    stream.Close()

    Return ms.ToArray
End Function

End Class
