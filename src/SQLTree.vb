Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

''' <summary>
''' The tree of connected servers: each server holds its databases, each database its objects by
''' kind. Child nodes are filled when their parent is first expanded.
''' </summary>
Public Class SQLTree

    Public Enum QuickCompareType
        Standard
        RedGate
    End Enum

    Public Event AfterSelect(ByVal node As SQLTreeNode)
    Public Event QuickCompare(ByVal text As String, ByVal label As String, ByVal isSnapshot As Boolean)
    Public Event QuickCompareDB(ByVal compareDB As Database, ByVal snapshotDB As Common.DDLSnapshotDB, ByVal qcType As QuickCompareType)

    Public Sub New()
        InitializeComponent()
        ' Blank placeholders at the positions SQLTreeNode's TreeIconImages name.
        For i As Integer = 0 To 21
            ImageList1.Images.Add(New Bitmap(16, 16))
        Next
    End Sub

    Public ReadOnly Property SelectedNode As SQLTreeNode
        Get
            Return CType(TreeView1.SelectedNode, SQLTreeNode)
        End Get
    End Property

    ''' <summary>
    ''' Adds a server node for the connection, with its databases, and selects it.
    ''' </summary>
    Public Sub AddConnection(ByVal connectionString As String)
        Dim srv As New Server(New ServerConnection(New SqlConnection(connectionString)))
        Dim node As New SQLTreeNode(srv.Name, SQLTreeNode.NodeTypes.Server, "", "", srv)
        addPlaceHolder(node)
        TreeView1.Nodes.Add(node)
        node.Expand()
        TreeView1.SelectedNode = node
    End Sub

    ''' <summary>
    ''' Reloads every server from a new connection and fills its databases again.
    ''' </summary>
    Public Sub RefreshTree()
        For Each node As SQLTreeNode In TreeView1.Nodes
            Dim connectionString = CType(node.Tag, Server).ConnectionContext.ConnectionString
            node.Tag = New Server(New ServerConnection(New SqlConnection(connectionString)))
            node.Refresh()
            node.Nodes.Clear()
            addPlaceHolder(node)
            node.SetTreeIconImage()
            node.Expand()
        Next
        If SelectedNode IsNot Nothing Then RaiseEvent AfterSelect(SelectedNode)
    End Sub

    ''' <summary>
    ''' Removes the server of the selected node from the tree.
    ''' </summary>
    Public Sub Disconnect()
        If SelectedNode Is Nothing Then Return
        TreeView1.Nodes.Remove(SelectedNode.GetServerNode())
    End Sub

    ''' <summary>
    ''' Collapses the tree, leaving only the path to the selected node open.
    ''' </summary>
    Public Sub CollapseContext()
        Dim selected = SelectedNode
        TreeView1.CollapseAll()
        If selected IsNot Nothing Then selected.EnsureVisible()
    End Sub

    Public Function GetDDLConnectionString() As String
        Return SelectedNode.GetDDLConnectionString()
    End Function

    Public Function GetDDLConnection() As SqlConnection
        Return SelectedNode.GetDDLConnection()
    End Function

    Public Function GetContextConnectionString() As String
        Return SelectedNode.GetContextConnectionString()
    End Function

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        RaiseEvent AfterSelect(CType(e.Node, SQLTreeNode))
    End Sub

    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        Dim node = CType(e.Node, SQLTreeNode)
        If node.Nodes.Count <> 1 OrElse CType(node.Nodes(0), SQLTreeNode).NodeType <> SQLTreeNode.NodeTypes.NullPlaceHolder Then Return
        Cursor = Cursors.WaitCursor
        TreeView1.BeginUpdate()
        Try
            node.Nodes.Clear()
            fillNode(node)
        Catch ex As Exception
            node.Nodes.Clear()
            addPlaceHolder(node)
            e.Cancel = True
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            TreeView1.EndUpdate()
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Shared Sub addPlaceHolder(ByVal node As SQLTreeNode)
        node.Nodes.Add(New SQLTreeNode("", SQLTreeNode.NodeTypes.NullPlaceHolder, Nothing))
    End Sub

    Private Shared Function addContainer(ByVal parent As SQLTreeNode, ByVal text As String, ByVal nodeType As SQLTreeNode.NodeTypes) As SQLTreeNode
        Dim node As New SQLTreeNode(text, nodeType, "", "", Nothing)
        addPlaceHolder(node)
        parent.Nodes.Add(node)
        Return node
    End Function

    ''' <summary>
    ''' Adds a node for each object, ordered by schema and name; the objects' own children are
    ''' filled when expanded. Schema (and letter) folders follow the settings.
    ''' </summary>
    Private Shared Sub addObjects(ByVal parent As SQLTreeNode, ByVal objects As IEnumerable(Of SqlSmoObject), ByVal nodeType As SQLTreeNode.NodeTypes, Optional ByVal hasChildren As Boolean = False)
        For Each o In objects.OrderBy(Function(x) x.Schema, StringComparer.OrdinalIgnoreCase).ThenBy(Function(x) x.Name, StringComparer.OrdinalIgnoreCase)
            Dim text As String = If(o.Schema.Length > 0 AndAlso nodeType <> SQLTreeNode.NodeTypes.Trigger AndAlso nodeType <> SQLTreeNode.NodeTypes.Index, o.Schema & "." & o.Name, o.Name)
            Dim node As New SQLTreeNode(text, nodeType, o.Name, o.Schema, o)
            If hasChildren Then addPlaceHolder(node)
            parent.Nodes.Add(node)
        Next
        If My.Settings.SchemaFolders Then parent.AddSchemaFolder()
    End Sub

    Private Sub fillNode(ByVal node As SQLTreeNode)
        Dim db As Database = node.GetDatabase()
        Select Case node.NodeType
            Case SQLTreeNode.NodeTypes.Server
                For Each d As Database In CType(node.Tag, Server).Databases
                    Dim dbNode As New SQLTreeNode(d.Name, SQLTreeNode.NodeTypes.Database, "", "", d)
                    If d.IsAccessible Then addPlaceHolder(dbNode)
                    node.Nodes.Add(dbNode)
                Next
            Case SQLTreeNode.NodeTypes.Database
                addContainer(node, "Tables", SQLTreeNode.NodeTypes.TableContainer)
                addContainer(node, "Views", SQLTreeNode.NodeTypes.ViewContainer)
                addContainer(node, "Synonyms", SQLTreeNode.NodeTypes.SynonymContainer)
                addContainer(node, "Programmability", SQLTreeNode.NodeTypes.ProgramabilityContainer)
                addContainer(node, "Security", SQLTreeNode.NodeTypes.SecurityContainer)
            Case SQLTreeNode.NodeTypes.TableContainer
                addObjects(node, db.Tables.Where(Function(t) Not t.IsSystemObject), SQLTreeNode.NodeTypes.Table, True)
            Case SQLTreeNode.NodeTypes.ViewContainer
                addObjects(node, db.Views.Where(Function(v) Not v.IsSystemObject), SQLTreeNode.NodeTypes.View, True)
            Case SQLTreeNode.NodeTypes.Table, SQLTreeNode.NodeTypes.View
                addContainer(node, "Triggers", SQLTreeNode.NodeTypes.TriggerContainer)
                addContainer(node, "Indexes", SQLTreeNode.NodeTypes.IndexContainer)
            Case SQLTreeNode.NodeTypes.TriggerContainer
                addObjects(node, CType(CType(node.Parent, SQLTreeNode).Tag, TableViewBase).Triggers, SQLTreeNode.NodeTypes.Trigger)
            Case SQLTreeNode.NodeTypes.IndexContainer
                Dim owner = CType(CType(node.Parent, SQLTreeNode).Tag, TableViewBase)
                For Each i As Index In owner.Indexes
                    node.Nodes.Add(New SQLTreeNode(i.Name, SQLTreeNode.NodeTypes.Index, i.Name, owner.Schema, i))
                Next
            Case SQLTreeNode.NodeTypes.SynonymContainer
                addObjects(node, db.Synonyms, SQLTreeNode.NodeTypes.Synonym)
            Case SQLTreeNode.NodeTypes.ProgramabilityContainer
                addContainer(node, "Stored Procedures", SQLTreeNode.NodeTypes.StoredProcedureContainer)
                addContainer(node, "Functions", SQLTreeNode.NodeTypes.FunctionContainer)
                addContainer(node, "Database Triggers", SQLTreeNode.NodeTypes.DatabaseTriggerContainer)
                addContainer(node, "Assemblies", SQLTreeNode.NodeTypes.AssemblyContainer)
                addContainer(node, "Types", SQLTreeNode.NodeTypes.TypesContainer)
            Case SQLTreeNode.NodeTypes.StoredProcedureContainer
                addObjects(node, db.StoredProcedures.Where(Function(p) Not p.IsSystemObject), SQLTreeNode.NodeTypes.StoredProcedure)
            Case SQLTreeNode.NodeTypes.FunctionContainer
                addContainer(node, "Table-valued Functions", SQLTreeNode.NodeTypes.TableFunctionContainer)
                addContainer(node, "Scalar-valued Functions", SQLTreeNode.NodeTypes.ScalarFunctionContainer)
                addContainer(node, "Aggregate Functions", SQLTreeNode.NodeTypes.AggregateFunctionContainer)
            Case SQLTreeNode.NodeTypes.TableFunctionContainer
                addObjects(node, db.UserDefinedFunctions.Where(Function(f) Not f.IsSystemObject AndAlso f.FunctionType <> UserDefinedFunctionType.Scalar), SQLTreeNode.NodeTypes.TableFunction)
            Case SQLTreeNode.NodeTypes.ScalarFunctionContainer
                addObjects(node, db.UserDefinedFunctions.Where(Function(f) Not f.IsSystemObject AndAlso f.FunctionType = UserDefinedFunctionType.Scalar), SQLTreeNode.NodeTypes.ScalarFunction)
            Case SQLTreeNode.NodeTypes.AggregateFunctionContainer
                addObjects(node, db.UserDefinedAggregates, SQLTreeNode.NodeTypes.AggregateFunction)
            Case SQLTreeNode.NodeTypes.DatabaseTriggerContainer
                addObjects(node, db.Triggers.Where(Function(t) Not t.IsSystemObject), SQLTreeNode.NodeTypes.DatabaseTrigger)
            Case SQLTreeNode.NodeTypes.AssemblyContainer
                addObjects(node, db.Assemblies.Where(Function(a) Not a.IsSystemObject), SQLTreeNode.NodeTypes.Assembly)
            Case SQLTreeNode.NodeTypes.TypesContainer
                addContainer(node, "User-Defined Data Types", SQLTreeNode.NodeTypes.UserDefinedDataTypeContainer)
                addContainer(node, "User-Defined Table Types", SQLTreeNode.NodeTypes.UserDefinedTableTypeContainer)
                addContainer(node, "User-Defined Types", SQLTreeNode.NodeTypes.UserDefinedTypeContainer)
                addContainer(node, "XML Schema Collections", SQLTreeNode.NodeTypes.XMLSchemaCollectionsContainer)
            Case SQLTreeNode.NodeTypes.UserDefinedDataTypeContainer
                addObjects(node, db.UserDefinedDataTypes, SQLTreeNode.NodeTypes.UserDefinedDataType)
            Case SQLTreeNode.NodeTypes.UserDefinedTableTypeContainer
                addObjects(node, db.UserDefinedTableTypes, SQLTreeNode.NodeTypes.UserDefinedTableType)
            Case SQLTreeNode.NodeTypes.UserDefinedTypeContainer
                addObjects(node, db.UserDefinedTypes, SQLTreeNode.NodeTypes.UserDefinedType)
            Case SQLTreeNode.NodeTypes.XMLSchemaCollectionsContainer
                addObjects(node, db.XmlSchemaCollections, SQLTreeNode.NodeTypes.XMLSchemaCollection)
            Case SQLTreeNode.NodeTypes.SecurityContainer
                addContainer(node, "Users", SQLTreeNode.NodeTypes.UserContainer)
                addContainer(node, "Roles", SQLTreeNode.NodeTypes.RoleContainer)
                addContainer(node, "Application Roles", SQLTreeNode.NodeTypes.ApplicationRoleContainer)
                addContainer(node, "Schemas", SQLTreeNode.NodeTypes.SchemaContainer)
            Case SQLTreeNode.NodeTypes.UserContainer
                addObjects(node, db.Users, SQLTreeNode.NodeTypes.User)
            Case SQLTreeNode.NodeTypes.RoleContainer
                addObjects(node, db.Roles, SQLTreeNode.NodeTypes.Role)
            Case SQLTreeNode.NodeTypes.ApplicationRoleContainer
                addObjects(node, db.ApplicationRoles, SQLTreeNode.NodeTypes.ApplicationRole)
            Case SQLTreeNode.NodeTypes.SchemaContainer
                addObjects(node, db.Schemas, SQLTreeNode.NodeTypes.Schema)
        End Select
    End Sub
End Class
