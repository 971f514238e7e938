Imports SQLCodeHistoryTool
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

''' <summary>
''' Export of a live database, Quick Compare, and Red Gate SQL Compare.
''' </summary>
Public Class ExportCompareTests
    Private ReadOnly server As New TestServer()
    Private ReadOnly form As New DDLHistoryTool()
    Private ReadOnly tree As SQLTree
    Private ReadOnly serverName As String
    Private ReadOnly diffArgs As String = Path.GetTempFileName()

    ''' <summary>
    ''' xUnit builds a new instance for every test, so all of this setup runs once per test: two
    ''' databases, the wizard step, the fake diff tool and the open form.
    ''' </summary>
    Public Sub New()
        AppSettings.Reset()
        AppSettings.SchemaFolders = False
        ' Shop and Shop2 get the same table, procedure and user. Only the GetOrders body altered
        ' below differs, so database compares find that one difference and reporter matches.
        For Each db In {"Shop", "Shop2"}
            server.Run("CREATE DATABASE " & db)
            server.Run("CREATE TABLE dbo.Orders (OrderID int NOT NULL, Amount int NULL)
GO
CREATE PROCEDURE dbo.GetOrders AS SELECT OrderID FROM dbo.Orders
GO
CREATE USER reporter WITHOUT LOGIN", db)
        Next
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT OrderID, Amount FROM dbo.Orders", "Shop2")
        Using wizard As New SetupWizard(New Server(New ServerConnection(New SqlConnection(server.ConnectionString()))))
            ' The wizard's create-database step runs here, ahead of Snapshot, which queries
            ' zzCodeHistory.Snapshot.
            Answering(Sub() Click(wizard, "bttnCreateDatabase_Click"))
        End Using
        File.Delete(diffArgs)
        Dim script = Path.GetTempFileName()
        ' The script writes each argument on its own line, so two export folders give a two-line
        ' file. Tests poll for exactly two lines instead of opening a real diff viewer; chmod and
        ' /bin/sh must exist on the test machine.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > '" & diffArgs & "'" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        AppSettings.DiffMergePath = script
        serverName = "127.0.0.1," & server.Port
        form.Show()
        tree = Field(Of SQLTree)(form, "SqlTree1")
        tree.AddConnection(server.ConnectionString())
    End Sub

    Private Shared ReadOnly SqlComparePath As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(ExportCompareTests).Assembly.Location), "..", "..", "..", "..", "stubs", "SqlCompare", "bin", "Debug", "net48", "SqlCompare.exe"))

    ''' <summary>Clicks the Quick Compare item of the selected node that starts with the text; the progress windows close by themselves.</summary>
    Private Function QuickCompare(node As SQLTreeNode, item As String, Optional cancelExport As Boolean = False) As List(Of String)
        SelectNode(tree, node)
        ' The drop-down opening handler is raised before the items are read. First throws if no
        ' item text starts with the given prefix.
        Click(tree, "mnuQuickCompare_DropDownOpening")
        Dim menu = Field(Of ToolStripMenuItem)(tree, "mnuQuickCompare")
        Dim target = menu.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text.StartsWith(item))
        ' Each dialog other than Progress is accepted with OK, and a Progress window is cancelled
        ' only when cancelExport is set. Lines starting with Exporting are dropped, so an empty
        ' result means nothing else came back.
        Return Answering(Sub() target.PerformClick(), onDialog:=
            Sub(f)
                If Not TypeOf f Is Progress Then
                    f.DialogResult = DialogResult.OK
                ElseIf cancelExport Then
                    Click(f, "bttnCancel_Click")
                End If
            End Sub).Where(Function(t) Not t.StartsWith("Exporting")).ToList()
    End Function

    Private Function Snapshot() As Integer
        SelectNode(tree, Expand(tree, serverName, "Shop"))
        Answering(Sub() Click(form, "tsbDDLSnapshot_Click"), onDialog:=Sub(f) Click(f, "bttnCreate_Click"))
        ' Waits, with 30 passed to Pump as the limit, until no Progress form is open, so the
        ' snapshot is written before its ID is read.
        Pump(Function() Not Application.OpenForms.OfType(Of Progress)().Any(), 30)
        Return CInt(server.Scalar("SELECT MAX(SnapshotID) FROM zzCodeHistory.Snapshot", "zzCodeHistory"))
    End Function

    <Fact>
    Public Sub ExportDialog_RefusesEmptyNamesAndMissingFolders()
        Using dialog As New ExportConfig()
            dialog.ExportPath = Path.GetTempPath()
            dialog.ExportFolder = ""
            ' ExportPath is valid at first, so only the empty name can fail; the second click then
            ' fails on the path alone.
            Assert.Equal({"Please enter a name for the export"}, Answering(Sub() Click(dialog, "bttnExport_Click")))
            dialog.ExportFolder = "good"
            dialog.ExportPath = "/nonexistent/folder"
            Assert.Equal({"Please select a valid directory for the export"}, Answering(Sub() Click(dialog, "bttnExport_Click")))
            ' DialogResult staying None shows that neither refused click closed the dialog.
            Assert.Equal(DialogResult.None, dialog.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub ExportLiveDatabase_WritesEachObjectIntoItsTypeFolder()
        server.Run("CREATE VIEW dbo.Hidden WITH ENCRYPTION AS SELECT OrderID FROM dbo.Orders
GO
CREATE FUNCTION dbo.HiddenCount () RETURNS int WITH ENCRYPTION AS BEGIN RETURN 1 END", "Shop")
        SelectNode(tree, Expand(tree, serverName, "Shop"))
        Dim exportRoot = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(exportRoot)
        ' The dialog is given a fresh folder under the temp path and accepted, so files land in
        ' exportRoot/live, grouped by type folder.
        Answering(Sub() Click(form, "tsbExport_Click"), onDialog:=
            Sub(f)
                CType(f, ExportConfig).ExportPath = exportRoot
                CType(f, ExportConfig).ExportFolder = "live"
                f.DialogResult = DialogResult.OK
            End Sub)
        ' The export runs behind a Progress window, so the files are checked only after that
        ' window has closed.
        Pump(Function() Not Application.OpenForms.OfType(Of Progress)().Any(), 30)
        Assert.Contains("CREATE PROCEDURE dbo.GetOrders", File.ReadAllText(Path.Combine(exportRoot, "live", "Stored Procedures", "dbo.GetOrders.sql")))
        Assert.Contains("CREATE TABLE [dbo].[Orders]", File.ReadAllText(Path.Combine(exportRoot, "live", "Tables", "dbo.Orders.sql")))
        Assert.True(File.Exists(Path.Combine(exportRoot, "live", "Security", "Users", "reporter.sql")))
        ' Encrypted views and functions have no script to export.
        Assert.Empty(Directory.GetFiles(Path.Combine(exportRoot, "live", "Views"), "dbo.Hidden*"))
        ' HiddenCount is the only function in Shop, so the whole Functions folder must stay empty.
        Assert.Empty(Directory.GetFiles(Path.Combine(exportRoot, "live", "Functions")))
    End Sub

    <Fact>
    Public Sub QuickCompareDatabases_HandsBothExportsToDiffMergeAndReportsTheSameDatabase()
        ' The first line of diffArgs is the Shop export folder, whose name ends in _Shop. The
        ' second line is Shop2's export, which holds the altered procedure.
        Assert.Empty(QuickCompare(Expand(tree, serverName, "Shop"), serverName & ".Shop2"))
        Pump(Function() File.Exists(diffArgs) AndAlso File.ReadAllLines(diffArgs).Length = 2)
        Dim folders = File.ReadAllLines(diffArgs)
        Assert.EndsWith("_Shop", folders(0))
        Assert.Contains("SELECT OrderID, Amount", File.ReadAllText(Path.Combine(folders(1), "Stored Procedures", "dbo.GetOrders.sql")))

        Assert.Equal({"Nothing to compare - same database"}, QuickCompare(Expand(tree, serverName, "Shop"), serverName & ".Shop"))
    End Sub

    <Fact>
    Public Sub QuickCompareDatabaseWithSnapshot_ExportsTheSnapshot()
        ' The snapshot is taken of Shop, whose GetOrders still lacks Amount. It is compared from
        ' the Shop2 node, so the second folder holds the original body.
        Snapshot()
        Assert.Empty(QuickCompare(Expand(tree, serverName, "Shop2"), "Snapshot: "))
        Pump(Function() File.Exists(diffArgs) AndAlso File.ReadAllLines(diffArgs).Length = 2)
        Dim snapshotFolder = File.ReadAllLines(diffArgs)(1)
        Assert.Contains("Snapshot_Shop", snapshotFolder)
        Assert.Contains("SELECT OrderID FROM dbo.Orders", File.ReadAllText(Path.Combine(snapshotFolder, "Stored Procedures", "dbo.GetOrders.sql")))
    End Sub

    <Fact>
    Public Sub QuickCompareObject_PutsTheOtherScriptInTheSecondPaneAndReportsSameCode()
        ' With AutoLaunchDiffMerge off, this test reads the second code pane and the label instead
        ' of diffArgs.
        AppSettings.AutoLaunchDiffMerge = False
        Dim proc = Expand(tree, serverName, "Shop", "Programmability", "Stored Procedures", "dbo.GetOrders")
        Assert.Empty(QuickCompare(proc, serverName & ".Shop2"))
        Assert.Contains("SELECT OrderID, Amount", Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode2").Text)
        Assert.Equal(serverName & ".Shop2.dbo.GetOrders" & vbCrLf & "LIVE", Field(Of Label)(form, "lblClipboard").Text)

        Dim users = Expand(tree, serverName, "Shop", "Security", "Users")
        Dim reporter = users.Nodes.Cast(Of SQLTreeNode)().First(Function(n) n.Text = "reporter")
        ' reporter was created the same way in both databases, so the compare reports identical
        ' code.
        Assert.Equal({"The DDL code is the same in both databases."}, QuickCompare(reporter, serverName & ".Shop2"))
    End Sub

    <Fact>
    Public Sub RedGateQuickCompare_ShowsTheReportAndOpensTheProjectAndSyncScript()
        AppSettings.RedGateSQLCompareEnabled = True
        AppSettings.RedGateSQLComparePath = SqlComparePath
        ' With RedGateSQLCompareEnabled and the SqlCompare.exe stub path set, the same database
        ' compare is expected to show pnlRedGate and leave a project path in redgateProject.
        Assert.Empty(QuickCompare(Expand(tree, serverName, "Shop"), serverName & ".Shop2"))
        Assert.True(Field(Of Panel)(form, "pnlRedGate").Visible)
        Dim project = Field(Of String)(form, "redgateProject")
        ' Whitespace between tags is removed before matching, so the report's line breaks and
        ' indentation do not matter; the row must mark GetOrders as Different.
        Assert.Contains("<td>Different</td><td>Stored Procedures</td><td>dbo.GetOrders</td>", Text.RegularExpressions.Regex.Replace(File.ReadAllText(Path.ChangeExtension(project, ".html")), ">\s+<", "><"))
        Dim sync = Answering(Sub() Click(form, "bttnSyncScript_Click")).Single()
        Assert.Contains("DROP PROCEDURE [dbo].[GetOrders]", sync)
        ' The sync script drops the procedure and recreates it with Shop's body, the one without
        ' Amount.
        Assert.Contains("CREATE PROCEDURE dbo.GetOrders AS SELECT OrderID FROM dbo.Orders", sync)
        ' The report is deleted so that its reappearance shows the open-project button wrote it
        ' again; Pump waits for that.
        File.Delete(Path.ChangeExtension(project, ".html"))
        Click(form, "bttnOpenRedGateProject_Click")
        Pump(Function() File.Exists(Path.ChangeExtension(project, ".html")))

        Snapshot()
        ' Cancelling the Progress window during the snapshot export makes the compare return
        ' Cancelled.
        Assert.Equal({"Cancelled"}, QuickCompare(Expand(tree, serverName, "Shop2"), "Snapshot: ", cancelExport:=True))
    End Sub

    <Fact>
    Public Sub RedGateExport_WritesAScriptsFolderAndASnapshotAndRefusesExistingNames()
        AppSettings.RedGateSQLComparePath = SqlComparePath
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Using dialog As New RedGate_Export() With {.ServerName = serverName, .DatabaseName = "Shop", .UserName = "sa", .Password = "secret"}
            dialog.Show()
            Field(Of TextBox)(dialog, "txtFolder").Text = folder
            Field(Of TextBox)(dialog, "txtName").Text = "scripts"
            Field(Of RadioButton)(dialog, "optScriptsFolder").Checked = True
            Assert.Empty(Answering(Sub() Click(dialog, "bttnOK_Click")))
            Assert.True(File.Exists(Path.Combine(folder, "scripts", "Stored Procedures", "dbo.GetOrders.sql")))
            ' A second export under the same name into the same folder is refused.
            Assert.Equal({"The export name already exists in the specified path"}, Answering(Sub() Click(dialog, "bttnOK_Click")))

            Field(Of RadioButton)(dialog, "optSnapshot").Checked = True
            ' The snapshot option writes scripts.snp next to the scripts folder. The existing
            ' folder of that name does not block it, but repeating the snapshot export is refused.
            Assert.Empty(Answering(Sub() Click(dialog, "bttnOK_Click")))
            Assert.Contains("dbo.GetOrders", File.ReadAllText(Path.Combine(folder, "scripts.snp")))
            Assert.Equal({"The export name already exists in the specified path"}, Answering(Sub() Click(dialog, "bttnOK_Click")))
        End Using
    End Sub
End Class
