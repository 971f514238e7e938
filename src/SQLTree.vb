Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

''' <summary>
''' The tree of connected servers: each server holds its databases, each database its objects by
''' kind. Child nodes are filled when their parent is first expanded.
''' </summary>
Public Class SQLTree

    ''' <summary>
    ''' Picked in mnuQuickCompare_DropDownOpening from the RedGateSQLCompareEnabled setting and
    ''' passed on with QuickCompareDB.
    ''' </summary>
    Public Enum QuickCompareType
        Standard
        RedGate
    End Enum

    ''' <summary>
    ''' Raised for each selection change except those made inside CollapseContext, and again at the
    ''' end of RefreshTree.
    ''' </summary>
    Public Event AfterSelect(ByVal node As SQLTreeNode)
    ''' <summary>
    ''' text is a script or snapshot DDL, and label is a two-line caption: the object path, then
    ''' LIVE or the snapshot's name and time. isSnapshot is True only for snapshot DDL.
    ''' </summary>
    Public Event QuickCompare(ByVal text As String, ByVal label As String, ByVal isSnapshot As Boolean)
    ''' <summary>
    ''' Each raise fills one of compareDB and snapshotDB and leaves the other Nothing.
    ''' </summary>
    Public Event QuickCompareDB(ByVal compareDB As Database, ByVal snapshotDB As Common.DDLSnapshotDB, ByVal qcType As QuickCompareType)

    Public Sub New()
        InitializeComponent()
        ' Blank placeholders at the positions SQLTreeNode's TreeIconImages name.
        For i As Integer = 0 To 21
            ' The loop runs from 0 to 21 inclusive, so it adds 22 blank 16x16 images.
            ImageList1.Images.Add(New Bitmap(16, 16))
        Next
    End Sub

    ''' <summary>
    ''' Nothing when no node is selected. The cast holds because this class only ever adds
    ''' SQLTreeNode instances to TreeView1.
    ''' </summary>
    Public ReadOnly Property SelectedNode As SQLTreeNode
        Get
            Return CType(TreeView1.SelectedNode, SQLTreeNode)
        End Get
    End Property

    ''' <summary>
    ''' Adds a server node for the connection, with its databases, and selects it.
    ''' </summary>
    Public Sub AddConnection(ByVal connectionString As String)
        ' The Server wraps a new SqlConnection built from the given string, and its Name becomes
        ' the node text.
        Dim srv As New Server(New ServerConnection(New SqlConnection(connectionString)))
        Dim node As New SQLTreeNode(srv.Name, SQLTreeNode.NodeTypes.Server, "", "", srv)
        ' The placeholder lets the node expand. Expand then raises BeforeExpand, which lists the
        ' databases through fillNode, so a failure shows as a message box and the node stays
        ' collapsed.
        addPlaceHolder(node)
        TreeView1.Nodes.Add(node)
        node.Expand()
        TreeView1.SelectedNode = node
    End Sub

    ''' <summary>
    ''' Reloads every server from a new connection and fills its databases again.
    ''' </summary>
    Public Sub RefreshTree()
        ' refreshServer swaps each node's Server for a new one and refills the node from it.
        For Each node As SQLTreeNode In TreeView1.Nodes
            refreshServer(node)
        Next
        ' Raised so that listeners reload for whatever node is selected once every server has been
        ' rebuilt.
        If SelectedNode IsNot Nothing Then RaiseEvent AfterSelect(SelectedNode)
    End Sub

    ''' <summary>
    ''' Removes the server of the selected node from the tree.
    ''' </summary>
    Public Sub Disconnect()
        ' With no selection this does nothing. Otherwise GetServerNode lets a click anywhere
        ' inside a server remove that whole server.
        If SelectedNode Is Nothing Then Return
        TreeView1.Nodes.Remove(SelectedNode.GetServerNode())
    End Sub

    ''' <summary>True while CollapseContext moves the selection away and back; the panes keep showing it.</summary>
    Private collapsing As Boolean

    ''' <summary>
    ''' Collapses the tree, leaving only the path to the selected node open.
    ''' </summary>
    Public Sub CollapseContext()
        ' Kept before collapsing, because CollapseAll can move the selection to an ancestor.
        Dim selected = SelectedNode
        collapsing = True
        TreeView1.CollapseAll()
        ' EnsureVisible expands the ancestors, so only the path to the selected node is open
        ' again.
        If selected IsNot Nothing Then selected.EnsureVisible()
        ' Setting the node back while collapsing is still True also raises no AfterSelect, so
        ' listeners never see the round trip.
        TreeView1.SelectedNode = selected
        collapsing = False
    End Sub

    ''' <summary>
    ''' This and the two functions below go through SelectedNode, so they need a node to be
    ''' selected.
    ''' </summary>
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
        ' Selection changes made by CollapseContext are swallowed here.
        If Not collapsing Then RaiseEvent AfterSelect(CType(e.Node, SQLTreeNode))
    End Sub

    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        Dim node = CType(e.Node, SQLTreeNode)
        ' Only a node whose sole child is the placeholder gets filled. Nodes that are already
        ' filled, and leaves, expand without querying again.
        If node.Nodes.Count <> 1 OrElse CType(node.Nodes(0), SQLTreeNode).NodeType <> SQLTreeNode.NodeTypes.NullPlaceHolder Then Return
        Cursor = Cursors.WaitCursor
        ' BeginUpdate holds off repainting while possibly hundreds of child nodes are added.
        TreeView1.BeginUpdate()
        Try
            ' Clearing removes the placeholder before the real children go in.
            node.Nodes.Clear()
            fillNode(node)
        Catch ex As Exception
            ' On failure any partial children are dropped and the placeholder is restored, so the
            ' next expand tries again. Cancelling keeps the node collapsed.
            node.Nodes.Clear()
            addPlaceHolder(node)
            e.Cancel = True
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            TreeView1.EndUpdate()
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' An empty-text NullPlaceHolder child. It only makes the parent show an expand sign, and
    ''' BeforeExpand uses it to recognise an unfilled node.
    ''' </summary>
    Private Shared Sub addPlaceHolder(ByVal node As SQLTreeNode)
        node.Nodes.Add(New SQLTreeNode("", SQLTreeNode.NodeTypes.NullPlaceHolder, Nothing))
    End Sub

    ''' <summary>
    ''' A grouping node with no object behind it. It gets a placeholder, so fillNode fills it the
    ''' first time it is expanded.
    ''' </summary>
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
        ' Objects are sorted by schema and then by name, both ordinal and case-insensitive. For
        ' example dbo.b, Sales.A and dbo.A come out as dbo.A, dbo.b, Sales.A.
        For Each o In objects.OrderBy(Function(x) x.Schema, StringComparer.OrdinalIgnoreCase).ThenBy(Function(x) x.Name, StringComparer.OrdinalIgnoreCase)
            ' Triggers and indexes show their bare name because they sit under their table or
            ' view. Any other object with a schema shows as schema.name, and one with an empty
            ' schema shows its bare name.
            Dim text As String = If(o.Schema.Length > 0 AndAlso nodeType <> SQLTreeNode.NodeTypes.Trigger AndAlso nodeType <> SQLTreeNode.NodeTypes.Index, o.Schema & "." & o.Name, o.Name)
            Dim node As New SQLTreeNode(text, nodeType, o.Name, o.Schema, o)
            ' hasChildren is passed as True for tables and views, which later get Triggers and
            ' Indexes containers under them.
            If hasChildren Then addPlaceHolder(node)
            parent.Nodes.Add(node)
        Next
        ' Schema folders are built only once all the objects are in place.
        If My.Settings.SchemaFolders Then parent.AddSchemaFolder()
    End Sub

    Private Sub fillNode(ByVal node As SQLTreeNode)
        ' Used only by the branches that read database collections. It is read once here, before
        ' the node type is checked.
        Dim db As Database = node.GetDatabase()
        Select Case node.NodeType
            Case SQLTreeNode.NodeTypes.Server
                ' A server node's Tag holds its SMO Server.
                For Each d As Database In CType(node.Tag, Server).Databases
                    Dim dbNode As New SQLTreeNode(d.Name, SQLTreeNode.NodeTypes.Database, "", "", d)
                    ' An inaccessible database gets no placeholder, so it shows but cannot be
                    ' expanded.
                    If d.IsAccessible Then addPlaceHolder(dbNode)
                    node.Nodes.Add(dbNode)
                Next
                ' The snapshot folder appears only when the server has a supported code history
                ' database.
                If node.HasSupportedCodeHistoryDB Then
                    Dim snapshots As New SQLTreeNode("DDL Snapshots", SQLTreeNode.NodeTypes.DDLSnapshotFolder, "", "", Nothing)
                    addPlaceHolder(snapshots)
                    node.Nodes.Add(snapshots)
                End If
                ' This must run after the database nodes are added, because it sets an icon status
                ' on each of them.
                setTrackingStatus(node)
            Case SQLTreeNode.NodeTypes.RecycleBin
                fillRecycleBin(node)
            Case SQLTreeNode.NodeTypes.DDLSnapshotFolder
                fillSnapshotFolder(node)
            Case SQLTreeNode.NodeTypes.DDLSnapshotDatabase
                fillSnapshotDatabase(node)
            Case SQLTreeNode.NodeTypes.Database
                addContainer(node, "Tables", SQLTreeNode.NodeTypes.TableContainer)
                addContainer(node, "Views", SQLTreeNode.NodeTypes.ViewContainer)
                addContainer(node, "Synonyms", SQLTreeNode.NodeTypes.SynonymContainer)
                addContainer(node, "Programmability", SQLTreeNode.NodeTypes.ProgramabilityContainer)
                addContainer(node, "Security", SQLTreeNode.NodeTypes.SecurityContainer)
            Case SQLTreeNode.NodeTypes.TableContainer
                ' System objects are left out of tables, views, procedures, functions, database
                ' triggers and assemblies.
                addObjects(node, db.Tables.Where(Function(t) Not t.IsSystemObject), SQLTreeNode.NodeTypes.Table, True)
            Case SQLTreeNode.NodeTypes.ViewContainer
                addObjects(node, db.Views.Where(Function(v) Not v.IsSystemObject), SQLTreeNode.NodeTypes.View, True)
            Case SQLTreeNode.NodeTypes.Table, SQLTreeNode.NodeTypes.View
                addContainer(node, "Triggers", SQLTreeNode.NodeTypes.TriggerContainer)
                addContainer(node, "Indexes", SQLTreeNode.NodeTypes.IndexContainer)
            Case SQLTreeNode.NodeTypes.TriggerContainer
                ' The parent Table or View node's Tag holds the TableViewBase whose triggers are
                ' listed.
                addObjects(node, CType(CType(node.Parent, SQLTreeNode).Tag, TableViewBase).Triggers, SQLTreeNode.NodeTypes.Trigger)
            Case SQLTreeNode.NodeTypes.IndexContainer
                Dim owner = CType(CType(node.Parent, SQLTreeNode).Tag, TableViewBase)
                ' Indexes skip addObjects, so they keep their collection order and get no schema
                ' folders. Each one takes its owner's schema as SchemaName.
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
                ' Every FunctionType other than Scalar counts as table-valued here.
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
        ' This runs for every filled node, and addRecycleBin itself decides whether this kind of
        ' node gets a bin.
        addRecycleBin(node)
    End Sub

#Region "Code history: tracking status, recycle bins and snapshots"
    ''' <summary>
    ''' The name looked up in the event notification catalog views to decide the tracking status.
    ''' </summary>
    Private Const NotificationName As String = "zzCodeHistory_DDLEvent_Notification"

    Private Shared Function notificationCount(ByVal node As SQLTreeNode, ByVal catalogView As String) As Integer
        ' The catalog view name comes only from the two constants passed in setTrackingStatus, and
        ' the notification name is a parameter. The first cell of the first row is the count, run
        ' on the node's own context connection.
        Return CInt(Common.FillTable(New DataTable, node.GetContextConnectionString(), "SELECT COUNT(*) FROM " & catalogView & " WHERE name = @Name", CommandType.Text, "@Name", NotificationName).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Shows in the icons whether the zzCodeHistory notification tracks the server or each
    ''' database, or that the installed zzCodeHistory needs another version.
    ''' </summary>
    Private Shared Sub setTrackingStatus(ByVal serverNode As SQLTreeNode)
        ' Warning means a code history database exists but is not a supported one.
        Dim warning As Boolean = serverNode.HasCodeHistoryDB AndAlso Not serverNode.HasSupportedCodeHistoryDB
        Dim serverTracking As Boolean = False
        If serverNode.HasSupportedCodeHistoryDB Then
            ' The server-level notification is checked only when the code history database is
            ' supported.
            serverTracking = notificationCount(serverNode, "sys.server_event_notifications") > 0
        End If
        ' Warning wins over TrackingServer, which wins over None.
        serverNode.EventTrackingStatus = If(warning, SQLTreeNode.EventTrackingStates.Warning, If(serverTracking, SQLTreeNode.EventTrackingStates.TrackingServer, SQLTreeNode.EventTrackingStates.None))
        For Each dbNode As SQLTreeNode In serverNode.Nodes
            ' Children that are not databases, such as the snapshot folder or the recycle bin, are
            ' skipped, and so are database nodes with no live Database.
            If dbNode.NodeType <> SQLTreeNode.NodeTypes.Database OrElse dbNode.Tag Is Nothing Then Continue For
            ' Each database starts from the server's status, so a server-wide notification shows
            ' on every database. A database-level notification then overrides it with
            ' TrackingDatabase.
            Dim status = serverNode.EventTrackingStatus
            ' Since warning is False here, HasCodeHistoryDB implies a supported database.
            ' Inaccessible databases are not queried.
            If Not warning AndAlso serverNode.HasCodeHistoryDB AndAlso CType(dbNode.Tag, Database).IsAccessible Then
                If notificationCount(dbNode, "sys.event_notifications") > 0 Then status = SQLTreeNode.EventTrackingStates.TrackingDatabase
            End If
            dbNode.EventTrackingStatus = status
        Next
    End Sub

    ''' <summary>
    ''' Each container's recycle bin query and the node type of its objects.
    ''' </summary>
    Private Shared ReadOnly bins As New Dictionary(Of SQLTreeNode.NodeTypes, KeyValuePair(Of String, SQLTreeNode.NodeTypes)) From {
        {SQLTreeNode.NodeTypes.Server, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLDBRecycleBin", SQLTreeNode.NodeTypes.Database)},
        {SQLTreeNode.NodeTypes.TableContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLTableRecycleBin", SQLTreeNode.NodeTypes.Table)},
        {SQLTreeNode.NodeTypes.ViewContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLViewRecycleBin", SQLTreeNode.NodeTypes.View)},
        {SQLTreeNode.NodeTypes.StoredProcedureContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLStoredProcedureRecycleBin", SQLTreeNode.NodeTypes.StoredProcedure)},
        {SQLTreeNode.NodeTypes.FunctionContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLFunctionRecycleBin", SQLTreeNode.NodeTypes.ScalarOrTableFunction)},
        {SQLTreeNode.NodeTypes.AggregateFunctionContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLAggregateRecycleBin", SQLTreeNode.NodeTypes.AggregateFunction)},
        {SQLTreeNode.NodeTypes.SynonymContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLSynonymRecycleBin", SQLTreeNode.NodeTypes.Synonym)},
        {SQLTreeNode.NodeTypes.DatabaseTriggerContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLDBTriggerRecycleBin", SQLTreeNode.NodeTypes.DatabaseTrigger)},
        {SQLTreeNode.NodeTypes.TriggerContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLTriggerRecycleBin", SQLTreeNode.NodeTypes.Trigger)},
        {SQLTreeNode.NodeTypes.IndexContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLIndexRecycleBin", SQLTreeNode.NodeTypes.Index)},
        {SQLTreeNode.NodeTypes.AssemblyContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLAssemblyRecycleBin", SQLTreeNode.NodeTypes.DeletedAssembly)},
        {SQLTreeNode.NodeTypes.TypesContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLTypesRecycleBin", SQLTreeNode.NodeTypes.Type)},
        {SQLTreeNode.NodeTypes.UserContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLUserRecycleBin", SQLTreeNode.NodeTypes.User)},
        {SQLTreeNode.NodeTypes.RoleContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLRoleRecycleBin", SQLTreeNode.NodeTypes.Role)},
        {SQLTreeNode.NodeTypes.ApplicationRoleContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLAppRoleRecycleBin", SQLTreeNode.NodeTypes.ApplicationRole)},
        {SQLTreeNode.NodeTypes.SchemaContainer, New KeyValuePair(Of String, SQLTreeNode.NodeTypes)("TSQLSchemaRecycleBin", SQLTreeNode.NodeTypes.Schema)}}

    ''' <summary>
    ''' The recycle bin query and the node type of its objects for a container, or Nothing when
    ''' the container has no recycle bin.
    ''' </summary>
    Private Shared Function recycleBinOf(ByVal container As SQLTreeNode.NodeTypes, ByRef objectType As SQLTreeNode.NodeTypes) As String
        ' On a miss this returns Nothing and leaves objectType untouched. On a hit, TableContainer
        ' for example gives "TSQLTableRecycleBin" and sets objectType to Table.
        If Not bins.ContainsKey(container) Then Return Nothing
        objectType = bins(container).Value
        Return bins(container).Key
    End Function

    ''' <summary>
    ''' Adds a recycle bin to a live container of a server or database with code history.
    ''' </summary>
    Private Shared Sub addRecycleBin(ByVal node As SQLTreeNode)
        Dim objectType As SQLTreeNode.NodeTypes
        ' A bin is added only to a container that has an entry in bins, is outside any snapshot
        ' and any recycle bin, and belongs to a server with a supported code history database.
        If recycleBinOf(node.NodeType, objectType) Is Nothing OrElse node.IsSnapshotNode OrElse node.IsChildOfRecycleBin OrElse Not node.HasSupportedCodeHistoryDB Then Return
        ' The bin comes after the live objects and holds a placeholder, so its query runs only
        ' when it is first expanded.
        Dim bin As New SQLTreeNode("Recycle Bin", SQLTreeNode.NodeTypes.RecycleBin, "", "", Nothing)
        addPlaceHolder(bin)
        node.Nodes.Add(bin)
    End Sub

    ''' <summary>
    ''' Lists the objects of the container's kind that the history shows dropped, as nodes that are
    ''' not live and that hold the event with their last DDL.
    ''' </summary>
    Private Shared Sub fillRecycleBin(ByVal bin As SQLTreeNode)
        Dim container = CType(bin.Parent, SQLTreeNode)
        Dim objectType As SQLTreeNode.NodeTypes
        ' The key from bins names a resource string that holds the query. The ByRef call also sets
        ' objectType to the node type of the dropped objects.
        Dim sql As String = My.Resources.ResourceManager.GetString(recycleBinOf(container.NodeType, objectType))
        ' For a trigger or index container this is the owning table or view's name. For other
        ' containers it is the parent's usually empty ObjectName, or an empty string for a server,
        ' which has no parent.
        Dim tableName As String = If(TryCast(container.Parent, SQLTreeNode) Is Nothing, "", CType(container.Parent, SQLTreeNode).ObjectName)
        ' @ServerName takes the name Common.EventServerName gives for the bin's server.
        Dim dt = Common.FillTable(New DataTable, container.GetContextConnectionString(), sql, CommandType.Text, "@ServerName", Common.EventServerName(bin.GetServer()), "@TableName", If(tableName, ""))
        For Each r As DataRow In dt.Rows
            ' Not every query returns SchemaName. Without that column the schema is empty, and the
            ' node text is the bare name.
            Dim schema As String = If(dt.Columns.Contains("SchemaName"), CStr(r("SchemaName")), "")
            Dim name As String = CStr(r("ObjectName"))
            ' A dropped database keeps an empty ObjectName, and every node here has a Nothing Tag
            ' because no live object exists.
            Dim node As New SQLTreeNode(If(schema.Length > 0, schema & "." & name, name), objectType, If(objectType = SQLTreeNode.NodeTypes.Database, "", name), schema, Nothing)
            node.IsLiveObject = False
            ' A DBNull DDLEventID leaves DDLID at its default.
            If Not IsDBNull(r("DDLEventID")) Then node.DDLID = CInt(r("DDLEventID"))
            ' TargetObjectName is optional in two ways: the column may be missing, or its value
            ' may be DBNull.
            If dt.Columns.Contains("TargetObjectName") AndAlso Not IsDBNull(r("TargetObjectName")) Then node.TargetObjectName = CStr(r("TargetObjectName"))
            bin.Nodes.Add(node)
        Next
        If My.Settings.SchemaFolders Then bin.AddSchemaFolder()
    End Sub

    ''' <summary>
    ''' Adds the snapshots of a server with code history, by folder.
    ''' </summary>
    Private Shared Sub fillSnapshotFolder(ByVal folder As SQLTreeNode)
        ' Snapshots are read through the server node's DDL connection, whichever folder was
        ' expanded.
        Dim serverNode = folder.GetServerNode()
        Dim folderNode As SQLTreeNode = Nothing
        For Each r As DataRow In Common.FillTable(New DataTable, serverNode.GetDDLConnectionString(), "zzCodeHistory.Snapshots_Get", CommandType.StoredProcedure).Rows
            ' A new folder node starts whenever Folder differs from the previous row, so rows must
            ' arrive grouped by folder. A folder that reappears after another one gets a second
            ' node with the same text.
            If folderNode Is Nothing OrElse folderNode.Text <> CStr(r("Folder")) Then
                folderNode = New SQLTreeNode(CStr(r("Folder")), SQLTreeNode.NodeTypes.DDLSnapshotDatabaseFolder, "", "", Nothing)
                folder.Nodes.Add(folderNode)
            End If
            ' The snapshot ID goes into both integer arguments of this constructor.
            Dim snapshotNode As New SQLTreeNode(CStr(r("SnapshotName")), SQLTreeNode.NodeTypes.DDLSnapshotDatabase, CInt(r("SnapshotID")), CInt(r("SnapshotID")))
            snapshotNode.ObjectName = ""
            snapshotNode.SchemaName = ""
            snapshotNode.DDLSnapshotSourceDatabaseName = CStr(r("SourceDatabaseName"))
            snapshotNode.DDLSnapshotFolder = CStr(r("Folder"))
            snapshotNode.DDLSnapshotDate = CDate(r("SnapshotDate"))
            ' The placeholder defers loading the snapshot's objects until fillSnapshotDatabase
            ' runs on first expand.
            addPlaceHolder(snapshotNode)
            folderNode.Nodes.Add(snapshotNode)
        Next
    End Sub

    ''' <summary>
    ''' Adds a snapshot's objects in the same containers as a live database.
    ''' </summary>
    Private Shared Sub fillSnapshotDatabase(ByVal snapshotNode As SQLTreeNode)
        ' Each container the add lambda creates is stored under its node type, so every type maps
        ' to a single node. The containers get no placeholders, because one query fills all of
        ' them below.
        Dim id = snapshotNode.SnapshotID
        Dim containers As New Dictionary(Of SQLTreeNode.NodeTypes, SQLTreeNode)
        Dim filled As New HashSet(Of SQLTreeNode)
        Dim add = Function(parent As SQLTreeNode, text As String, nodeType As SQLTreeNode.NodeTypes) As SQLTreeNode
                      Dim c As New SQLTreeNode(text, nodeType, Nothing, id) With {.ObjectName = "", .SchemaName = ""}
                      parent.Nodes.Add(c)
                      containers(nodeType) = c
                      Return c
                  End Function
        add(snapshotNode, "Tables", SQLTreeNode.NodeTypes.TableContainer)
        add(snapshotNode, "Views", SQLTreeNode.NodeTypes.ViewContainer)
        add(snapshotNode, "Synonyms", SQLTreeNode.NodeTypes.SynonymContainer)
        Dim programmability = add(snapshotNode, "Programmability", SQLTreeNode.NodeTypes.ProgramabilityContainer)
        add(programmability, "Stored Procedures", SQLTreeNode.NodeTypes.StoredProcedureContainer)
        Dim functions = add(programmability, "Functions", SQLTreeNode.NodeTypes.FunctionContainer)
        add(functions, "Table-valued Functions", SQLTreeNode.NodeTypes.TableFunctionContainer)
        add(functions, "Scalar-valued Functions", SQLTreeNode.NodeTypes.ScalarFunctionContainer)
        add(functions, "Aggregate Functions", SQLTreeNode.NodeTypes.AggregateFunctionContainer)
        add(programmability, "Database Triggers", SQLTreeNode.NodeTypes.DatabaseTriggerContainer)
        add(programmability, "Assemblies", SQLTreeNode.NodeTypes.AssemblyContainer)
        Dim types = add(programmability, "Types", SQLTreeNode.NodeTypes.TypesContainer)
        add(types, "User-Defined Data Types", SQLTreeNode.NodeTypes.UserDefinedDataTypeContainer)
        add(types, "User-Defined Table Types", SQLTreeNode.NodeTypes.UserDefinedTableTypeContainer)
        add(types, "User-Defined Types", SQLTreeNode.NodeTypes.UserDefinedTypeContainer)
        add(types, "XML Schema Collections", SQLTreeNode.NodeTypes.XMLSchemaCollectionsContainer)
        Dim security = add(snapshotNode, "Security", SQLTreeNode.NodeTypes.SecurityContainer)
        add(security, "Users", SQLTreeNode.NodeTypes.UserContainer)
        add(security, "Roles", SQLTreeNode.NodeTypes.RoleContainer)
        add(security, "Application Roles", SQLTreeNode.NodeTypes.ApplicationRoleContainer)
        add(security, "Schemas", SQLTreeNode.NodeTypes.SchemaContainer)
        ' One query returns every object in the snapshot, and each row is sorted into its
        ' container by type.
        For Each r As DataRow In Common.FillTable(New DataTable, snapshotNode.GetDDLConnectionString(), "zzCodeHistory.SnapshotObjects_Get", CommandType.StoredProcedure, "@SnapshotID", id).Rows
            Dim objectType As String = CStr(r("ObjectType"))
            ' ObjectType2 is the finer kind, used to split FUNCTION and TYPE rows between
            ' containers.
            Dim subType = CType(CInt(r("ObjectType2")), Snapshot.ObjectType2)
            Dim nodeType As SQLTreeNode.NodeTypes
            Dim container As SQLTreeNode.NodeTypes
            Select Case objectType
                Case "PROCEDURE" : nodeType = SQLTreeNode.NodeTypes.StoredProcedure : container = SQLTreeNode.NodeTypes.StoredProcedureContainer
                Case "FUNCTION"
                    ' Only the ScalarUDF subtype goes to scalar functions, and every other
                    ' function subtype is treated as table-valued.
                    If subType = Snapshot.ObjectType2.ScalarUDF Then
                        nodeType = SQLTreeNode.NodeTypes.ScalarFunction : container = SQLTreeNode.NodeTypes.ScalarFunctionContainer
                    Else
                        nodeType = SQLTreeNode.NodeTypes.TableFunction : container = SQLTreeNode.NodeTypes.TableFunctionContainer
                    End If
                Case "TABLE" : nodeType = SQLTreeNode.NodeTypes.Table : container = SQLTreeNode.NodeTypes.TableContainer
                Case "VIEW" : nodeType = SQLTreeNode.NodeTypes.View : container = SQLTreeNode.NodeTypes.ViewContainer
                Case "SYNONYM" : nodeType = SQLTreeNode.NodeTypes.Synonym : container = SQLTreeNode.NodeTypes.SynonymContainer
                Case "TRIGGER" : nodeType = SQLTreeNode.NodeTypes.DatabaseTrigger : container = SQLTreeNode.NodeTypes.DatabaseTriggerContainer
                Case "ASSEMBLY" : nodeType = SQLTreeNode.NodeTypes.Assembly : container = SQLTreeNode.NodeTypes.AssemblyContainer
                Case "AGGREGATE" : nodeType = SQLTreeNode.NodeTypes.AggregateFunction : container = SQLTreeNode.NodeTypes.AggregateFunctionContainer
                Case "ROLE" : nodeType = SQLTreeNode.NodeTypes.Role : container = SQLTreeNode.NodeTypes.RoleContainer
                Case "APPLICATION ROLE" : nodeType = SQLTreeNode.NodeTypes.ApplicationRole : container = SQLTreeNode.NodeTypes.ApplicationRoleContainer
                Case "SCHEMA" : nodeType = SQLTreeNode.NodeTypes.Schema : container = SQLTreeNode.NodeTypes.SchemaContainer
                Case "XML SCHEMA COLLECTION" : nodeType = SQLTreeNode.NodeTypes.XMLSchemaCollection : container = SQLTreeNode.NodeTypes.XMLSchemaCollectionsContainer
                Case "TYPE"
                    ' A table type or a user-defined type goes to its own container, and any other
                    ' TYPE subtype counts as a user-defined data type.
                    If subType = Snapshot.ObjectType2.UserDefinedTableType Then
                        nodeType = SQLTreeNode.NodeTypes.UserDefinedTableType : container = SQLTreeNode.NodeTypes.UserDefinedTableTypeContainer
                    ElseIf subType = Snapshot.ObjectType2.UserDefinedType Then
                        nodeType = SQLTreeNode.NodeTypes.UserDefinedType : container = SQLTreeNode.NodeTypes.UserDefinedTypeContainer
                    Else
                        nodeType = SQLTreeNode.NodeTypes.UserDefinedDataType : container = SQLTreeNode.NodeTypes.UserDefinedDataTypeContainer
                    End If
                ' Any ObjectType not matched above, SQL USER for example, lands in Users.
                Case Else : nodeType = SQLTreeNode.NodeTypes.User : container = SQLTreeNode.NodeTypes.UserContainer
            End Select
            Dim schema As String = CStr(r("SchemaName")), name As String = CStr(r("ObjectName"))
            ' The node text is schema.name when the schema is not empty, and name otherwise. The
            ' DDLID is both a constructor argument and the DDLID property set below.
            Dim node As New SQLTreeNode(If(schema.Length > 0, schema & "." & name, name), nodeType, name, schema, CInt(r("DDLID")))
            node.SnapshotID = id
            node.DDLID = CInt(r("DDLID"))
            ' The lookup always succeeds, because every container type chosen above was registered
            ' by add.
            containers(container).Nodes.Add(node)
            ' filled records only the containers that received objects, once each, so only those
            ' get schema folders.
            filled.Add(containers(container))
        Next
        If My.Settings.SchemaFolders Then
            For Each c In filled
                c.AddSchemaFolder()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reloads one server from a new connection and fills its databases again.
    ''' </summary>
    Private Sub refreshServer(ByVal node As SQLTreeNode)
        ' The connection string is taken from the old Server before it is replaced.
        Dim connectionString = CType(node.Tag, Server).ConnectionContext.ConnectionString
        ' A new Server drops the old SMO object and its loaded collections, so later fills read
        ' current metadata.
        node.Tag = New Server(New ServerConnection(New SqlConnection(connectionString)))
        node.Refresh()
        ' The node is collapsed and emptied down to a placeholder, so Expand goes through
        ' BeforeExpand and fillNode again, including the tracking status.
        node.Collapse()
        node.Nodes.Clear()
        addPlaceHolder(node)
        node.SetTreeIconImage()
        node.Expand()
    End Sub
#End Region

#Region "Context menu"
    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        ' Only right clicks are handled. The clicked node is selected first, because every menu
        ' handler works from SelectedNode.
        If e.Button <> MouseButtons.Right Then Return
        TreeView1.SelectedNode = e.Node
        Dim node = CType(e.Node, SQLTreeNode)
        ' Recycle bin database nodes have a Nothing Tag, so they do not count as live databases.
        Dim liveDatabase = node.NodeType = SQLTreeNode.NodeTypes.Database AndAlso node.Tag IsNot Nothing
        ' Setup is offered only on a server without any code history database.
        mnuSetup.Visible = node.NodeType = SQLTreeNode.NodeTypes.Server AndAlso Not node.HasCodeHistoryDB
        mnuEventNotification.Visible = (node.NodeType = SQLTreeNode.NodeTypes.Server OrElse liveDatabase) AndAlso node.HasSupportedCodeHistoryDB
        mnuEditSnapshot.Visible = node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotDatabase
        ' AndAlso binds tighter than OrElse here, so an object qualifies when it is scriptable, or
        ' when it is a snapshot node with a DDLID above zero. Indexes and triggers are excluded
        ' either way.
        mnuQuickCompare.Visible = liveDatabase OrElse node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotDatabase OrElse
            (comparableTypes.Contains(node.PrimaryObjectType) AndAlso (node.IsScriptableNode OrElse node.DDLID > 0 AndAlso node.IsSnapshotNode) AndAlso node.NodeType <> SQLTreeNode.NodeTypes.Index AndAlso node.NodeType <> SQLTreeNode.NodeTypes.Trigger)
        mnuRedGateExport.Visible = liveDatabase AndAlso My.Settings.RedGateSQLCompareEnabled
        ' Available returns the value set above even though the menu is not showing yet, where
        ' Visible would read False. The menu opens only if at least one item is shown.
        If ContextMenuStrip1.Items.Cast(Of ToolStripItem)().Any(Function(i) i.Available) Then ContextMenuStrip1.Show(TreeView1, e.Location)
    End Sub

    ''' <summary>
    ''' The same type names that findLiveObject handles, compared against the node's
    ''' PrimaryObjectType.
    ''' </summary>
    Private Shared ReadOnly comparableTypes As String() = {"PROCEDURE", "FUNCTION", "TABLE", "VIEW", "SYNONYM", "TRIGGER", "ASSEMBLY", "AGGREGATE", "SQL USER", "ROLE", "APPLICATION ROLE", "SCHEMA", "TYPE", "XML SCHEMA COLLECTION"}

    Private Sub mnuSetup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSetup.Click
        Dim serverNode = SelectedNode.GetServerNode()
        Using f As New SetupWizard(CType(serverNode.Tag, Server))
            ' After a successful setup the server is rebuilt, so the code history parts (the
            ' snapshot folder and the recycle bins) appear.
            If f.ShowDialog() = DialogResult.OK Then refreshServer(serverNode)
        End Using
    End Sub

    Private Sub mnuEventNotification_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEventNotification.Click
        Dim node = SelectedNode
        ' A database node passes its own Database, and a server node passes Nothing.
        Using f As New EventNotificationSetup(node.GetServer(), If(node.NodeType = SQLTreeNode.NodeTypes.Database, node.GetDatabase(), Nothing))
            ' The tracking icons are recomputed for the whole server, since a server-level change
            ' affects every database.
            If f.ShowDialog() = DialogResult.OK Then setTrackingStatus(node.GetServerNode())
        End Using
    End Sub

    Private Sub mnuEditSnapshot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditSnapshot.Click
        Dim node = SelectedNode
        Using f As New EditSnapshot(node.SnapshotID, node.GetDDLConnectionString())
            If f.ShowDialog() = DialogResult.OK Then
                ' The snapshot's parent is its folder node, whose parent is the snapshot folder.
                ' That whole list is reloaded from the server and fully expanded.
                Dim folder = CType(node.Parent.Parent, SQLTreeNode)
                folder.Nodes.Clear()
                fillSnapshotFolder(folder)
                folder.ExpandAll()
            End If
        End Using
    End Sub

    Private Sub mnuRedGateExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRedGateExport.Click
        Dim node = SelectedNode
        Dim csb As New SqlConnectionStringBuilder(node.GetContextConnectionString())
        Using f As New RedGate_Export With {.ServerName = node.GetServer().Name, .DatabaseName = node.DatabaseName}
            ' Credentials are handed on only for SQL authentication. With integrated security the
            ' export form gets none.
            If Not csb.IntegratedSecurity Then
                f.UserName = csb.UserID
                f.Password = csb.Password
            End If
            f.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The live object of the node's kind, schema and name in a database, or Nothing.
    ''' </summary>
    Private Shared Function findLiveObject(ByVal db As Database, ByVal node As SQLTreeNode) As SqlSmoObject
        ' The name and schema come from the node, so the same object can be looked up in any
        ' database.
        Dim name = node.ObjectName, schema = node.SchemaName
        Select Case node.PrimaryObjectType
            Case "PROCEDURE" : Return db.StoredProcedures(name, schema)
            Case "FUNCTION" : Return db.UserDefinedFunctions(name, schema)
            Case "TABLE" : Return db.Tables(name, schema)
            Case "VIEW" : Return db.Views(name, schema)
            Case "SYNONYM" : Return db.Synonyms(name, schema)
            Case "AGGREGATE" : Return db.UserDefinedAggregates(name, schema)
            Case "XML SCHEMA COLLECTION" : Return db.XmlSchemaCollections(name, schema)
            ' Data types, then table types, then user-defined types are tried, and If returns the
            ' first that is not Nothing. The casts give all three operands a common type.
            Case "TYPE" : Return If(CType(db.UserDefinedDataTypes(name, schema), SqlSmoObject), If(CType(db.UserDefinedTableTypes(name, schema), SqlSmoObject), db.UserDefinedTypes(name, schema)))
            ' Triggers, assemblies, users, roles, application roles and schemas are looked up by
            ' name alone.
            Case "TRIGGER" : Return db.Triggers(name)
            Case "ASSEMBLY" : Return db.Assemblies(name)
            Case "SQL USER" : Return db.Users(name)
            Case "ROLE" : Return db.Roles(name)
            Case "APPLICATION ROLE" : Return db.ApplicationRoles(name)
            Case "SCHEMA" : Return db.Schemas(name)
        End Select
        ' Callers treat Nothing as no match in this database.
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists what the selected database, snapshot or object can be compared with: the databases of
    ''' every connected server and the snapshots of those with code history, holding the same
    ''' object for an object.
    ''' </summary>
    Private Sub mnuQuickCompare_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuQuickCompare.DropDownOpening
        ' The list is rebuilt each time the menu opens, so it reflects the servers connected now.
        mnuQuickCompare.DropDownItems.Clear()
        Dim node = SelectedNode
        Dim wholeDatabase = node.NodeType = SQLTreeNode.NodeTypes.Database OrElse node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotDatabase
        Dim qcType = If(My.Settings.RedGateSQLCompareEnabled, QuickCompareType.RedGate, QuickCompareType.Standard)
        ' "schema.name", or the bare name when the schema is empty, used in the comparison labels.
        Dim objectName = If(String.IsNullOrEmpty(node.SchemaName), "", node.SchemaName & ".") & node.ObjectName
        Try
            For Each serverNode As SQLTreeNode In TreeView1.Nodes
                Dim srv = CType(serverNode.Tag, Server)
                For Each d As Database In srv.Databases
                    ' Inaccessible databases are skipped. For a single live object, its own
                    ' database is skipped too, while whole databases and snapshot nodes list every
                    ' accessible database.
                    If Not d.IsAccessible OrElse (Not node.IsSnapshotNode AndAlso node.GetServer() Is srv AndAlso d.Name = node.DatabaseName AndAlso Not wholeDatabase) Then Continue For
                    ' The lambda captures this local and uses it when the item is clicked.
                    Dim target = d
                    If wholeDatabase Then
                        mnuQuickCompare.DropDownItems.Add(srv.Name & "." & d.Name, Nothing, Sub() RaiseEvent QuickCompareDB(target, Nothing, qcType))
                    Else
                        ' A database is offered only if it holds an object of the same kind,
                        ' schema and name. The script is produced only when the item is clicked.
                        Dim o = findLiveObject(d, node)
                        If o IsNot Nothing Then mnuQuickCompare.DropDownItems.Add(srv.Name & "." & d.Name, Nothing,
                            Sub() RaiseEvent QuickCompare(Common.GetScript(o), srv.Name & "." & target.Name & "." & objectName & vbCrLf & "LIVE", False))
                    End If
                Next
                ' Snapshot entries come only from servers with a supported code history database.
                If Not serverNode.HasSupportedCodeHistoryDB Then Continue For
                Dim ddlConnection = serverNode.GetDDLConnectionString()
                If wholeDatabase Then
                    ' For a whole database, every snapshot on this server is offered.
                    For Each r As DataRow In Common.FillTable(New DataTable, ddlConnection, "zzCodeHistory.Snapshots_Get", CommandType.StoredProcedure).Rows
                        Dim snapshotDB As New Common.DDLSnapshotDB With {.SnapshotID = CInt(r("SnapshotID")), .SnapshotName = CStr(r("SnapshotName")), .DDLConnectionString = ddlConnection}
                        mnuQuickCompare.DropDownItems.Add("Snapshot: " & snapshotDB.SnapshotName, Nothing, Sub() RaiseEvent QuickCompareDB(Nothing, snapshotDB, qcType))
                    Next
                Else
                    ' Snapshots holding an object with the same schema and name, newest first. A
                    ' Nothing schema is sent as an empty string.
                    Dim rows = Common.FillTable(New DataTable, ddlConnection, "SELECT o.DDLID, s.SnapshotID, s.SnapshotName, s.SnapshotDate, s.SourceDatabaseName FROM zzCodeHistory.SnapshotObjects o INNER JOIN zzCodeHistory.Snapshot s ON s.SnapshotID = o.SnapshotID" &
                        " WHERE o.SchemaName = @SchemaName AND o.ObjectName = @ObjectName ORDER BY s.SnapshotDate DESC", CommandType.Text, "@SchemaName", If(node.SchemaName, ""), "@ObjectName", node.ObjectName).Rows
                    For Each r As DataRow In rows
                        ' The snapshot the selected node comes from is not offered against itself.
                        If CInt(r("SnapshotID")) = node.SnapshotID Then Continue For
                        Dim ddlID = CInt(r("DDLID"))
                        ' The label reads like srv.db.dbo.proc on one line, then SNAPSHOT, the
                        ' snapshot name and its time formatted yyyy-MM-dd HH:mm.
                        Dim label = srv.Name & "." & CStr(r("SourceDatabaseName")) & "." & objectName & vbCrLf & "SNAPSHOT | " & CStr(r("SnapshotName")) & " | " & CDate(r("SnapshotDate")).ToString("yyyy-MM-dd HH:mm")
                        ' The snapshot DDL is fetched only when the item is clicked.
                        mnuQuickCompare.DropDownItems.Add("Snapshot: " & CStr(r("SnapshotName")), Nothing, Sub() RaiseEvent QuickCompare(Common.GetSnapshotDDL(ddlID, ddlConnection), label, True))
                    Next
                End If
            Next
        Catch ex As Exception
            ' A failure on any server stops the listing. Items added before it stay in the menu.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' A disabled entry shows that nothing matched, in place of an empty drop-down.
        If mnuQuickCompare.DropDownItems.Count = 0 Then mnuQuickCompare.DropDownItems.Add("<Nothing to compare with>").Enabled = False
    End Sub
#End Region
End Class
