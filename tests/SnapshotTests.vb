Imports SQLCodeHistoryTool
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

''' <summary>
''' DDL snapshots: create, browse, report, history, edit and export.
''' </summary>
Public Class SnapshotTests
    Private ReadOnly server As New TestServer()
    Private ReadOnly form As New DDLHistoryTool()
    Private ReadOnly tree As SQLTree
    Private ReadOnly serverName As String

    ''' <summary>
    ''' The constructor creates a schema and one object each of many kinds, including a database
    ''' trigger, then installs the history database. No event notification is set up, so these tests
    ''' rely only on snapshots.
    ''' </summary>
    Public Sub New()
        AppSettings.Reset()
        server.Run("CREATE DATABASE Shop
GO
USE Shop
GO
CREATE SCHEMA sales
GO
CREATE TABLE sales.Orders (OrderID int IDENTITY(1,1) PRIMARY KEY, Amount decimal(10,2) NULL)
GO
CREATE VIEW sales.BigOrders AS SELECT OrderID FROM sales.Orders WHERE Amount > 100
GO
CREATE PROCEDURE dbo.GetOrders AS SELECT OrderID FROM sales.Orders
GO
CREATE FUNCTION dbo.Twice (@x int) RETURNS int AS BEGIN RETURN @x * 2 END
GO
CREATE FUNCTION dbo.OrdersOver (@amount decimal(10,2)) RETURNS TABLE AS RETURN (SELECT OrderID FROM sales.Orders WHERE Amount > @amount)
GO
CREATE SYNONYM dbo.Ord FOR sales.Orders
GO
CREATE USER reporter WITHOUT LOGIN
GO
CREATE ROLE readers
GO
CREATE TYPE dbo.Phone FROM varchar(20) NOT NULL
GO
CREATE TRIGGER NoDrops ON DATABASE FOR DROP_TABLE AS PRINT 'no'")
        Using wizard As New SetupWizard(New Server(New ServerConnection(New SqlConnection(server.ConnectionString()))))
            Answering(Sub() Click(wizard, "bttnCreateDatabase_Click"))
        End Using
        serverName = "127.0.0.1," & server.Port
        form.Show()
        tree = Field(Of SQLTree)(form, "SqlTree1")
        tree.AddConnection(server.ConnectionString())
    End Sub

    ''' <summary>
    ''' The snapshot dialog gets the name and the folder "Releases", then the helper waits until the
    ''' Progress form has closed. Returning MAX(SnapshotID) picks the newest snapshot when a name is
    ''' used twice.
    ''' </summary>
    Private Function Snapshot(name As String) As Integer
        SelectNode(tree, Expand(tree, serverName, "Shop"))
        Answering(Sub() Click(form, "tsbDDLSnapshot_Click"), onDialog:=
            Sub(f)
                CType(f, DDLSnapshot).SnapshotName = name
                CType(f, DDLSnapshot).Folder = "Releases"
                Click(f, "bttnCreate_Click")
            End Sub)
        Pump(Function() Not Application.OpenForms.OfType(Of Progress)().Any(), 30)
        Return CInt(server.Scalar("SELECT MAX(SnapshotID) FROM zzCodeHistory.Snapshot WHERE SnapshotName = '" & name & "'", "zzCodeHistory"))
    End Function

    ''' <summary>
    ''' Collapsing the folder and putting back a single placeholder makes Expand reload its children
    ''' from the database. This picks up snapshots made, renamed or moved after the folder was first
    ''' opened.
    ''' </summary>
    Private Function SnapshotNode(name As String) As SQLTreeNode
        Dim folder = Expand(tree, serverName, "DDL Snapshots")
        folder.Collapse()
        folder.Nodes.Clear()
        folder.Nodes.Add(New SQLTreeNode("", SQLTreeNode.NodeTypes.NullPlaceHolder, Nothing))
        Return Expand(tree, serverName, "DDL Snapshots", "Releases", name)
    End Function

    Private Function Code(pane As String) As String
        Return Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, pane).Text
    End Function

    <Fact>
    Public Sub CreateSnapshot_StoresEveryObjectAndCancelLeavesNoSnapshot()
        Dim id = Snapshot("First")
        Dim types = server.Scalar("SELECT COUNT(DISTINCT ObjectType) FROM zzCodeHistory.SnapshotObjects WHERE SnapshotID = " & id, "zzCodeHistory")
        ' Ten distinct ObjectType values are expected from the objects made in the constructor.
        Assert.Equal(10, types)
        ' A synonym is stored with the type and name of its target as well as its own.
        Assert.Equal(1, server.Scalar("SELECT COUNT(*) FROM zzCodeHistory.SnapshotObjects WHERE ObjectType = 'SYNONYM' AND TargetObjectType = 'TABLE' AND TargetObjectName = 'Orders'", "zzCodeHistory"))

        ' The Progress form is cancelled before CreateSnapshot runs, so that run stores nothing.
        ' Only First remains, making the total one.
        Dim progress As New Progress()
        Click(progress, "bttnCancel_Click")
        Call New SQLCodeHistoryTool.Snapshot("Shop", server.ConnectionString(), server.ConnectionString("zzCodeHistory"), "Cancelled", "Releases", "").CreateSnapshot(progress)
        Assert.Equal(0, server.Scalar("SELECT COUNT(*) FROM zzCodeHistory.Snapshot WHERE SnapshotName = 'Cancelled'", "zzCodeHistory"))
        Assert.Equal(1, server.Scalar("SELECT COUNT(*) FROM zzCodeHistory.Snapshot", "zzCodeHistory"))
    End Sub

    <Fact>
    Public Sub CreateSnapshot_LeavesOutEncryptedViewsAndProcedures()
        server.Run("CREATE VIEW dbo.vSecret WITH ENCRYPTION AS SELECT OrderID FROM sales.Orders
GO
CREATE PROCEDURE dbo.SecretProc WITH ENCRYPTION AS SELECT 1", "Shop")
        Dim id = Snapshot("First")
        Assert.Equal(2, server.Scalar("SELECT COUNT(*) FROM zzCodeHistory.SnapshotObjects WHERE SnapshotID = " & id & " AND ObjectName IN ('BigOrders', 'GetOrders')", "zzCodeHistory"))
        ' This count has no SnapshotID condition, so the encrypted objects must be absent from
        ' every snapshot.
        Assert.Equal(0, server.Scalar("SELECT COUNT(*) FROM zzCodeHistory.SnapshotObjects WHERE ObjectName IN ('vSecret', 'SecretProc')", "zzCodeHistory"))
    End Sub

    <Fact>
    Public Sub SnapshotTree_ShowsFoldersObjectsWithStoredDDLAndTheReport()
        ' A minimum of one object per schema folder puts a "dbo" folder under Stored Procedures,
        ' which the path below walks through. Adding sales.Totals makes two procedures in the
        ' report: GetOrders and Totals.
        AppSettings.SchemaFolderMinObjectCount = 1
        server.Run("CREATE PROCEDURE sales.Totals AS SELECT 1", "Shop")
        Snapshot("First")
        ' The ALTER comes after the snapshot, so the stored DDL shown later is still the original
        ' text. That shows the snapshot tree reads stored text, not the live object.
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", "Shop")
        Dim snapshotDb = SnapshotNode("First")
        Assert.Equal("Shop", snapshotDb.DDLSnapshotSourceDatabaseName)
        SelectNode(tree, snapshotDb)
        Assert.True(Field(Of Microsoft.Reporting.WinForms.ReportViewer)(form, "ReportViewer1").Visible)
        ' The report's first data source is a DataTable with one row per ObjectType and its
        ' ObjectCount.
        Dim stats = CType(Field(Of Microsoft.Reporting.WinForms.ReportViewer)(form, "ReportViewer1").LocalReport.DataSources(0).Value, DataTable)
        Assert.Contains(stats.Rows.Cast(Of DataRow)(), Function(r) CStr(r("ObjectType")) = "PROCEDURE" AndAlso CInt(r("ObjectCount")) = 2)

        SelectNode(tree, Expand(tree, serverName, "DDL Snapshots", "Releases", "First", "Programmability", "Stored Procedures", "dbo", "GetOrders"))
        Assert.Contains("CREATE PROCEDURE dbo.GetOrders AS SELECT OrderID FROM sales.Orders", Code("txtCode1"))
        Assert.StartsWith(serverName & ".Shop.dbo.GetOrders" & vbCrLf & "SNAPSHOT | First | ", Field(Of Label)(form, "lblTSQL").Text)
    End Sub

    <Fact>
    Public Sub SnapshotHistory_ListsTheObjectsSnapshotsAndShowsTheirDDL()
        Snapshot("First")
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", "Shop")
        ' The two snapshots sit either side of an ALTER, so each stores a different body for
        ' GetOrders.
        Snapshot("Second")
        SelectNode(tree, Expand(tree, serverName, "Shop", "Programmability", "Stored Procedures", "dbo.GetOrders"))
        Dim grid = Field(Of DataGridView)(form, "gvSnapshotHistory")
        ' Selecting the live procedure lists its snapshots newest first, so row 1 is First, which
        ' still holds the original body.
        Assert.Equal({"Second", "First"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)("SnapshotName")))
        grid.ClearSelection()
        grid.Rows(1).Selected = True
        Pump()
        Assert.Contains("AS SELECT OrderID FROM sales.Orders", Code("txtCode1"))
        Assert.StartsWith(serverName & ".Shop.dbo.GetOrders" & vbCrLf & "SNAPSHOT | First | ", Field(Of Label)(form, "lblTSQL").Text)
    End Sub

    <Fact>
    Public Sub EditSnapshot_RefusesEmptyFieldsAndTheTreeShowsTheChange()
        Dim id = Snapshot("First")
        Using dialog As New EditSnapshot(id, server.ConnectionString("zzCodeHistory"))
            Assert.Equal("First", Field(Of TextBox)(dialog, "txtSnapshotName").Text)
            Field(Of TextBox)(dialog, "txtSnapshotName").Text = ""
            Click(dialog, "bttnOK_Click")
            ' With an empty name, OK leaves DialogResult at None, so the dialog does not close and
            ' nothing is saved.
            Assert.Equal(DialogResult.None, dialog.DialogResult)
        End Using
        SelectNode(tree, SnapshotNode("First"))
        Assert.Single(Answering(Sub() Click(tree, "mnuEditSnapshot_Click"), onDialog:=
            Sub(f)
                Field(Of TextBox)(f, "txtSnapshotName").Text = "Renamed"
                Field(Of ComboBox)(f, "ddlFolder").Text = "Archive"
                Field(Of TextBox)(f, "txtNotes").Text = "kept"
                Click(f, "bttnOK_Click")
            End Sub))
        ' The renamed snapshot is found under Archive without the reload that SnapshotNode forces,
        ' so editing from the tree menu updates the tree itself.
        Assert.Equal("Renamed", Expand(tree, serverName, "DDL Snapshots", "Archive", "Renamed").Text)
        Assert.Equal("kept", server.Scalar("SELECT Notes FROM zzCodeHistory.Snapshot WHERE SnapshotID = " & id, "zzCodeHistory"))
    End Sub

    <Fact>
    Public Sub ExportSnapshot_WritesEachObjectIntoItsTypeFolder()
        Snapshot("First")
        SelectNode(tree, SnapshotNode("First"))
        ' A new GUID folder keeps each run's export apart. Files are written under
        ' ExportPath\ExportFolder in one folder per object type.
        Dim exportRoot = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(exportRoot)
        Answering(Sub() Click(form, "tsbExport_Click"), onDialog:=
            Sub(f)
                CType(f, ExportConfig).ExportPath = exportRoot
                CType(f, ExportConfig).ExportFolder = "out"
                f.DialogResult = DialogResult.OK
            End Sub)
        Pump(Function() Not Application.OpenForms.OfType(Of Progress)().Any(), 30)
        Dim root = Path.Combine(exportRoot, "out")
        Assert.Contains("CREATE PROCEDURE dbo.GetOrders", File.ReadAllText(Path.Combine(root, "Stored Procedures", "dbo.GetOrders.sql")))
        Assert.True(File.Exists(Path.Combine(root, "Tables", "sales.Orders.sql")))
        ' Users go under Security\Users and are named without a schema, unlike tables and
        ' procedures.
        Assert.True(File.Exists(Path.Combine(root, "Security", "Users", "reporter.sql")))
    End Sub
End Class
