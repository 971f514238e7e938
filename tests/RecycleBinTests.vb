Imports SQLCodeHistoryTool
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

''' <summary>
''' Recycle bins of dropped objects and databases.
''' </summary>
Public Class RecycleBinTests
    Private ReadOnly server As New TestServer()
    Private ReadOnly form As New DDLHistoryTool()
    Private ReadOnly tree As SQLTree
    Private ReadOnly serverName As String

    ''' <summary>
    ''' The history database and the server-level notification are installed before the DDL runs, so
    ''' every create and drop below is recorded. That includes the Gone database, created and
    ''' dropped at server level.
    ''' </summary>
    Public Sub New()
        AppSettings.Reset()
        server.Run("CREATE DATABASE Shop")
        Dim smoServer As New Server(New ServerConnection(New SqlConnection(server.ConnectionString())))
        Using wizard As New SetupWizard(smoServer)
            Answering(Sub() Click(wizard, "bttnCreateDatabase_Click"))
        End Using
        Using dialog As New EventNotificationSetup(smoServer, Nothing)
            Answering(Sub() Click(dialog, "bttnOK_Click"))
        End Using
        server.Run("CREATE TABLE dbo.Orders (OrderID int)
GO
CREATE PROCEDURE dbo.GetOrders AS SELECT OrderID FROM dbo.Orders
GO
CREATE VIEW dbo.AllOrders AS SELECT OrderID FROM dbo.Orders
GO
DROP VIEW dbo.AllOrders
GO
DROP PROCEDURE dbo.GetOrders
GO
DROP TABLE dbo.Orders", "Shop")
        server.Run("CREATE DATABASE Gone
GO
DROP DATABASE Gone")
        ' The server node's text in the tree is this address and port pair, and Bin builds every
        ' path from it.
        serverName = "127.0.0.1," & server.Port
        form.Show()
        tree = Field(Of SQLTree)(form, "SqlTree1")
        tree.AddConnection(server.ConnectionString())
    End Sub

    ''' <summary>
    ''' "Recycle Bin" is appended after the path. With no path this is the server's own bin, which
    ''' holds dropped databases.
    ''' </summary>
    Private Function Bin(ParamArray path As String()) As SQLTreeNode
        Return Expand(tree, {serverName}.Concat(path).Concat({"Recycle Bin"}).ToArray())
    End Function

    <Fact>
    Public Sub DroppedObjects_AreInTheirRecycleBinsWithTheirHistoryAndLastDDL()
        Dim tables = Bin("Shop", "Tables")
        ' Each dropped object is listed only in the bin of its own type folder.
        Assert.Equal({"dbo.Orders"}, tables.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal({"dbo.GetOrders"}, Bin("Shop", "Programmability", "Stored Procedures").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal({"dbo.AllOrders"}, Bin("Shop", "Views").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))

        Dim dropped = CType(tables.Nodes(0), SQLTreeNode)
        Assert.False(dropped.IsLiveObject)
        SelectNode(tree, dropped)
        ' The code shown for a dropped table is its last CREATE from the history, and the label
        ' ends with RECYCLE BIN in place of event details.
        Assert.Equal("CREATE TABLE dbo.Orders (OrderID int)", Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode1").Text)
        Assert.Equal(serverName & ".Shop.dbo.Orders" & vbCrLf & "RECYCLE BIN", Field(Of Label)(form, "lblTSQL").Text)
        Dim grid = Field(Of DataGridView)(form, "gvHistory")
        Pump(Function() grid.Visible)
        Assert.Equal({"DROP_TABLE", "CREATE_TABLE"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)("EventType")))
    End Sub

    <Fact>
    Public Sub DroppedDatabases_AreInTheServersRecycleBin()
        ' Gone is the only database created and dropped, and the test expects it as the first node
        ' of the server bin.
        Dim gone = CType(Bin().Nodes(0), SQLTreeNode)
        Assert.Equal("Gone", gone.Text)
        SelectNode(tree, gone)
        Assert.Equal("CREATE DATABASE Gone", Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode1").Text)
        Dim grid = Field(Of DataGridView)(form, "gvHistory")
        Pump(Function() grid.Visible)
        Assert.Equal({"DROP_DATABASE", "CREATE_DATABASE"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.DataBoundItem, DataRowView)("EventType")))
    End Sub

    <Fact>
    Public Sub RecreatingAnObject_TakesItOutOfTheBin()
        ' Creating a table with the same name again takes Orders out of the Tables bin. The view
        ' in the Views bin is not affected.
        server.Run("CREATE TABLE dbo.Orders (OrderID int, Amount int)", "Shop")
        Assert.Empty(Bin("Shop", "Tables").Nodes)
        Assert.Single(Bin("Shop", "Views").Nodes)
    End Sub
End Class
