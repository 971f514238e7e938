' Stand-in for the Red Gate SQL Compare command line. Side 1 and side 2 are each a live database
' (/Server /Database /UserName /Password, read through the SMO stand-in) or a scripts folder
' (/Scripts). It compares the objects' scripts and writes the HTML report (/Report), the project
' (/OutputProject, which opens by running this program again) and the script that makes side 2 like
' side 1 (/ScriptFile). /makescripts writes side 1 as a scripts folder, /makesnapshot as a snapshot file.
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

Module Program
    ' The folder each kind of object is written to, as the program's snapshot export names them.
    Private ReadOnly Folders As String() = {"Stored Procedures", "Functions", "Tables", "Views", "Synonyms", "Aggregates", "Database Triggers", "Assemblies",
        "Security\Users", "Security\Roles", "Security\Schemas", "Security\Application Roles", "Types\User-defined Data Types", "Types\XML Schema Collections"}

    Function Main(args As String()) As Integer
        Try
            Dim options = ParseArguments(args)
            ' A project is opened only when its path is the sole argument; the real command line
            ' opens one through /Project, which ParseArguments here stores like any other switch
            ' and nothing then reads.
            If args.Length = 1 AndAlso File.Exists(args(0)) Then options = OpenProject(args(0))
            Dim side1 = ReadSide(options, "1")
            If options.ContainsKey("makescripts") Then Return WriteScripts(side1, options("makescripts"))
            If options.ContainsKey("makesnapshot") Then Return WriteSnapshot(side1, options("makesnapshot"))
            Dim side2 = ReadSide(options, "2")
            Dim results = Compare(side1, side2)
            For Each r In results
                Console.WriteLine(r.Value.PadRight(12) & r.Key)
            Next
            If options.ContainsKey("report") Then File.WriteAllText(options("report"), Report(options, results, options.ContainsKey("include") AndAlso options("include").ToLowerInvariant() = "identical"))
            If options.ContainsKey("scriptfile") Then File.WriteAllText(options("scriptfile"), SyncScript(side1, side2, results))
            If options.ContainsKey("outputproject") Then WriteProject(options("outputproject"), args)
            ' Success gives 0 here even when every object is identical; the real command line
            ' returns 63 when the compared sides are identical.
            Return 0
        Catch ex As IOException When ex.Message.StartsWith("Exists")
            Console.Error.WriteLine(ex.Message)
            Return 74
        Catch ex As ArgumentException
            Console.Error.WriteLine(ex.Message)
            Return 64
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 126
        End Try
    End Function

    ''' <summary>/Name:value switches, names in lower case.</summary>
    Private Function ParseArguments(args As IEnumerable(Of String)) As Dictionary(Of String, String)
        Dim options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each a In args
            If Not a.StartsWith("/") Then Continue For
            Dim colon = a.IndexOf(":"c)
            Dim name = If(colon < 0, a.Substring(1), a.Substring(1, colon - 1)).ToLowerInvariant()
            If options.ContainsKey(name) Then Throw New ArgumentException("Illegal argument duplication: /" & name)
            options(name) = If(colon < 0, "", a.Substring(colon + 1).Trim(""""c))
        Next
        Return options
    End Function

    ''' <summary>The objects of one side: folder\name to script.</summary>
    Private Function ReadSide(options As Dictionary(Of String, String), side As String) As SortedDictionary(Of String, String)
        Dim objects As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If options.ContainsKey("scripts" & side) Then
            Dim root = options("scripts" & side)
            If Not Directory.Exists(root) Then Throw New ArgumentException("Scripts folder not found: " & root)
            For Each f In Directory.GetFiles(root, "*.sql", SearchOption.AllDirectories)
                objects(f.Substring(root.Length).TrimStart(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, "\"c)) = File.ReadAllText(f)
            Next
            Return objects
        End If
        If Not options.ContainsKey("server" & side) OrElse Not options.ContainsKey("database" & side) Then Throw New ArgumentException("Side " & side & " needs /Server" & side & " and /Database" & side & ", or /Scripts" & side & ".")
        Dim builder As New SqlConnectionStringBuilder With {.DataSource = options("server" & side), .InitialCatalog = options("database" & side)}
        If options.ContainsKey("username" & side) Then
            builder.UserID = options("username" & side)
            builder.Password = If(options.ContainsKey("password" & side), options("password" & side), "")
        Else
            builder.IntegratedSecurity = True
        End If
        Dim db = New Server(New ServerConnection(New SqlConnection(builder.ConnectionString))).Databases(options("database" & side))
        If db Is Nothing Then Throw New ArgumentException("Database not found: " & options("database" & side))
        Dim add = Sub(folder As String, items As IEnumerable(Of SqlSmoObject))
                      For Each o In items.Where(Function(x) Not x.IsSystemObject)
                          objects(folder & "\" & If(o.Schema = "", "", o.Schema & ".") & o.Name & ".sql") = String.Join(vbCrLf & "GO" & vbCrLf, o.Script().Cast(Of String)()) & vbCrLf & "GO" & vbCrLf
                      Next
                  End Sub
        add(Folders(0), db.StoredProcedures)
        add(Folders(1), db.UserDefinedFunctions)
        add(Folders(2), db.Tables)
        add(Folders(3), db.Views)
        add(Folders(4), db.Synonyms)
        add(Folders(5), db.UserDefinedAggregates)
        add(Folders(6), db.Triggers)
        add(Folders(7), db.Assemblies)
        add(Folders(8), db.Users)
        add(Folders(9), db.Roles)
        add(Folders(10), db.Schemas)
        add(Folders(11), db.ApplicationRoles)
        add(Folders(12), db.UserDefinedDataTypes)
        add(Folders(13), db.XmlSchemaCollections)
        Return objects
    End Function

    Private Function Normalize(script As String) As String
        Return String.Join(vbLf, script.Replace(vbCrLf, vbLf).Split(ChrW(10)).Select(Function(l) l.TrimEnd()).Where(Function(l) l.Length > 0 AndAlso Not l.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase)))
    End Function

    Private Function Compare(side1 As SortedDictionary(Of String, String), side2 As SortedDictionary(Of String, String)) As SortedDictionary(Of String, String)
        Dim results As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each key In side1.Keys.Union(side2.Keys, StringComparer.OrdinalIgnoreCase)
            If Not side2.ContainsKey(key) Then
                results(key) = "Only in 1"
            ElseIf Not side1.ContainsKey(key) Then
                results(key) = "Only in 2"
            Else
                results(key) = If(Normalize(side1(key)) = Normalize(side2(key)), "Identical", "Different")
            End If
        Next
        Return results
    End Function

    Private Function SideName(options As Dictionary(Of String, String), side As String) As String
        If options.ContainsKey("scripts" & side) Then Return options("scripts" & side)
        Return options("server" & side) & "." & options("database" & side)
    End Function

    Private Function Report(options As Dictionary(Of String, String), results As SortedDictionary(Of String, String), includeIdentical As Boolean) As String
        Dim rows = results.Where(Function(r) includeIdentical OrElse r.Value <> "Identical").Select(
            Function(r) New XElement("tr", New XElement("td", r.Value), New XElement("td", Path.GetDirectoryName(r.Key)), New XElement("td", Path.GetFileNameWithoutExtension(r.Key))))
        Dim html = New XElement("html", New XElement("head", New XElement("title", "SQL Compare report")),
            New XElement("body", New XElement("h2", SideName(options, "1") & " compared with " & SideName(options, "2")),
                New XElement("p", String.Join(", ", {"Identical", "Different", "Only in 1", "Only in 2"}.Select(Function(s) s & ": " & results.Values.Where(Function(v) v = s).Count()))),
                New XElement("table", New XAttribute("border", "1"), New XElement("tr", New XElement("th", "Status"), New XElement("th", "Type"), New XElement("th", "Object")), rows)))
        Return html.ToString()
    End Function

    ''' <summary>Creates what only side 1 has, recreates what differs and drops what only side 2 has.</summary>
    Private Function SyncScript(side1 As SortedDictionary(Of String, String), side2 As SortedDictionary(Of String, String), results As SortedDictionary(Of String, String)) As String
        Dim dropType = New Dictionary(Of String, String) From {{"Stored Procedures", "PROCEDURE"}, {"Functions", "FUNCTION"}, {"Tables", "TABLE"}, {"Views", "VIEW"}, {"Synonyms", "SYNONYM"},
            {"Aggregates", "AGGREGATE"}, {"Assemblies", "ASSEMBLY"}, {"Users", "USER"}, {"Roles", "ROLE"}, {"Schemas", "SCHEMA"}, {"Application Roles", "APPLICATION ROLE"},
            {"User-defined Data Types", "TYPE"}, {"XML Schema Collections", "XML SCHEMA COLLECTION"}, {"Database Triggers", "TRIGGER"}}
        Dim sb As New StringBuilder("-- Synchronization script: makes side 2 like side 1" & vbCrLf)
        ' Objects are scripted in key order, folder then name, and not in the dependency order the
        ' real tool uses, so a script here can create an object before one it depends on.
        For Each r In results.Where(Function(x) x.Value <> "Identical")
            sb.AppendLine("-- " & r.Value & ": " & r.Key)
            Dim kind = Path.GetDirectoryName(r.Key).Split("\"c).Last()
            Dim name = Path.GetFileNameWithoutExtension(r.Key)
            ' Every differing object, tables included, is dropped and recreated from side 1's
            ' script, so the rows of a differing table are not kept; the real tool alters tables
            ' and keeps their data.
            If r.Value <> "Only in 1" AndAlso dropType.ContainsKey(kind) Then
                sb.AppendLine("DROP " & dropType(kind) & " " & String.Join(".", name.Split("."c).Select(Function(p) "[" & p & "]")) & If(kind = "Database Triggers", " ON DATABASE", ""))
                sb.AppendLine("GO")
            End If
            If r.Value <> "Only in 2" Then sb.AppendLine(side1(r.Key).TrimEnd())
        Next
        Return sb.ToString()
    End Function

    ''' <summary>The project keeps the comparison's arguments; it opens by running this program with it.</summary>
    Private Sub WriteProject(projectPath As String, args As String())
        Dim exe = Reflection.Assembly.GetExecutingAssembly().Location
        Dim project = New XElement("project", args.Where(Function(a) Not a.StartsWith("/OutputProject", StringComparison.OrdinalIgnoreCase)).Select(Function(a) New XElement("argument", a)))
        File.WriteAllText(projectPath, "#!/usr/bin/mono " & exe & vbLf & project.ToString())
        Try
            Diagnostics.Process.Start("chmod", "+x """ & projectPath & """").WaitForExit()
        Catch ex As ComponentModel.Win32Exception
        End Try
    End Sub

    Private Function OpenProject(projectPath As String) As Dictionary(Of String, String)
        Dim text = File.ReadAllText(projectPath)
        If text.StartsWith("#!") Then text = text.Substring(text.IndexOf(ChrW(10)) + 1)
        Return ParseArguments(XElement.Parse(text).Elements("argument").Select(Function(e) e.Value))
    End Function

    Private Function WriteScripts(side As SortedDictionary(Of String, String), folder As String) As Integer
        If Directory.Exists(folder) OrElse File.Exists(folder) Then Throw New IOException("Exists: " & folder)
        For Each o In side
            Dim target = Path.Combine(folder, o.Key.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.WriteAllText(target, o.Value)
        Next
        Directory.CreateDirectory(folder)
        Console.WriteLine(side.Count & " objects written to " & folder)
        Return 0
    End Function

    Private Function WriteSnapshot(side As SortedDictionary(Of String, String), snapshotFile As String) As Integer
        If File.Exists(snapshotFile) OrElse Directory.Exists(snapshotFile) Then Throw New IOException("Exists: " & snapshotFile)
        Dim snapshot = New XElement("snapshot", side.Select(Function(o) New XElement("object", New XAttribute("path", o.Key), o.Value)))
        snapshot.Save(snapshotFile)
        Console.WriteLine(side.Count & " objects written to " & snapshotFile)
        Return 0
    End Function
End Module
