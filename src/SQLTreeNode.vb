Imports System.Collections.Generic
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient

Imports Microsoft.SqlServer.Management.Smo
Imports System.Windows.Forms


''' <summary>
''' A TreeNode that records which server, database or object it stands for. The SMO object is kept
''' in Tag, and parent links are used to find the owning server and database.
''' </summary>
Public Class SQLTreeNode
    Inherits TreeNode

    ''' <summary>
    ''' Used to display icons on the tree node
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum TreeIconImages
        ''' <summary>
        ''' Server does not have the CodeHistory database.
        ''' </summary>
        ''' <remarks></remarks>
        Server = 0
        ''' <summary>
        ''' Database does not have CodeHistory tables deployed.
        ''' </summary>
        ''' <remarks></remarks>
        Database = 1
        ''' <summary>
        ''' General Icon for a folder
        ''' </summary>
        ''' <remarks></remarks>
        Folder = 2
        ''' <summary>
        ''' Page, chart image
        ''' </summary>
        ''' <remarks></remarks>
        Code = 3
        ''' <summary>
        ''' Table with columns
        ''' </summary>
        ''' <remarks></remarks>
        Table = 4
        ''' <summary>
        ''' Table with index iconography
        ''' </summary>
        ''' <remarks></remarks>
        Index = 5
        ''' <summary>
        ''' Just like a waste bin
        ''' </summary>
        ''' <remarks></remarks>
        RecycleBin = 6
        ''' <summary>
        ''' pair of glasses.
        ''' </summary>
        ''' <remarks></remarks>
        Search = 7
        ''' <summary>
        ''' Table with lines
        ''' </summary>
        ''' <remarks></remarks>
        View = 8
        ''' <summary>
        ''' Light with Key.
        ''' </summary>
        ''' <remarks></remarks>
        Login = 9
        ''' <summary>
        ''' A camera
        ''' </summary>
        ''' <remarks></remarks>
        Snapshot = 10
        ''' <summary>
        ''' Red Database
        ''' </summary>
        ''' <remarks></remarks>
        OfflineDatabase = 11
        ''' <summary>
        ''' Interchange between two domains.
        ''' </summary>
        ''' <remarks></remarks>
        Synonym = 12
        ''' <summary>
        ''' TreeIconImages values are positions in the TreeView's ImageList.
        ''' </summary>
        Assembly = 13
        ''' <summary>
        ''' Server has codehistory database deployed.
        ''' </summary>
        ''' <remarks></remarks>
        CodeHistoryServer = 14
        ''' <summary>
        ''' Not only is this database deployed, but it's being watched.
        ''' </summary>
        ''' <remarks></remarks>
        CodeHistoryDatabase = 15
        ''' <summary>
        ''' Role icon
        ''' </summary>
        ''' <remarks></remarks>
        Role = 16
        ''' <summary>
        ''' User icon
        ''' </summary>
        ''' <remarks></remarks>
        User = 17
        ''' <summary>
        ''' Schema icon
        ''' </summary>
        ''' <remarks></remarks>
        Schema = 18
        ''' <summary>
        ''' Database does not meet app version requirements
        ''' </summary>
        ''' <remarks></remarks>
        DatabaseWarning = 20
        ''' <summary>
        ''' Warning icon for Server - not enabled.
        ''' </summary>
        ''' <remarks></remarks>
        ServerCodeHistoryDatabase = 21
    End Enum

    ''' <summary>
    ''' An enumeration that defines the type of node
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum NodeTypes
        ''' <summary>
        ''' The Server node
        ''' </summary>
        ''' <remarks></remarks>
        Server
        ''' <summary>
        ''' A database
        ''' </summary>
        ''' <remarks></remarks>
        Database
        ''' <summary>
        ''' A container for views
        ''' </summary>
        ''' <remarks></remarks>
        ViewContainer
        ''' <summary>
        ''' A view
        ''' </summary>
        ''' <remarks></remarks>
        View
        ''' <summary>
        ''' A recycle bin for a table, server, databsae
        ''' </summary>
        ''' <remarks></remarks>
        RecycleBin
        ''' <summary>
        ''' A container for code
        ''' </summary>
        ''' <remarks></remarks>
        ProgramabilityContainer
        ''' <summary>
        ''' Stored Procedure
        ''' </summary>
        ''' <remarks></remarks>
        StoredProcedureContainer
        ''' <summary>
        ''' Stored Procedure
        ''' </summary>
        ''' <remarks></remarks>
        StoredProcedure
        ''' <summary>
        ''' Function Container
        ''' </summary>
        ''' <remarks></remarks>
        FunctionContainer
        ''' <summary>
        ''' Scalar Function Container
        ''' </summary>
        ''' <remarks></remarks>
        ScalarFunctionContainer
        ''' <summary>
        ''' Scalar Function 
        ''' </summary>
        ''' <remarks></remarks>
        ScalarFunction
        ''' <summary>
        ''' A Table Function Container
        ''' </summary>
        ''' <remarks></remarks>
        TableFunctionContainer
        ''' <summary>
        ''' A Table Function
        ''' </summary>
        ''' <remarks></remarks>
        TableFunction
        ''' <summary>
        ''' A Table Container
        ''' </summary>
        ''' <remarks></remarks>
        TableContainer
        ''' <summary>
        ''' A Table
        ''' </summary>
        ''' <remarks></remarks>
        Table
        ''' <summary>
        ''' A group of triggers
        ''' </summary>
        ''' <remarks></remarks>
        TriggerContainer
        ''' <summary>
        ''' A trigger
        ''' </summary>
        ''' <remarks></remarks>
        Trigger
        ''' <summary>
        ''' A folder for indexes
        ''' </summary>
        ''' <remarks></remarks>
        IndexContainer
        ''' <summary>
        ''' An index
        ''' </summary>
        ''' <remarks></remarks>
        Index
        ''' <summary>
        ''' Folder for search results
        ''' </summary>
        ''' <remarks></remarks>
        SearchContainer
        ''' <summary>
        ''' a node whose function is to mark the presence of other nodes - used to improve search performance.
        ''' </summary>
        ''' <remarks></remarks>
        NullPlaceHolder
        ''' <summary>
        ''' A group of logins
        ''' </summary>
        ''' <remarks></remarks>
        LoginContainer
        ''' <summary>
        ''' A login (from server path)
        ''' </summary>
        ''' <remarks></remarks>
        Login
        ''' <summary>
        ''' A group of snapshots within a database
        ''' </summary>
        ''' <remarks></remarks>
        SnapshotContainer
        ''' <summary>
        ''' A group of database triggers
        ''' </summary>
        ''' <remarks></remarks>
        DatabaseTriggerContainer
        ''' <summary>
        ''' A database Trigger
        ''' </summary>
        ''' <remarks></remarks>
        DatabaseTrigger
        ''' <summary>
        ''' Synonym container (database)
        ''' </summary>
        ''' <remarks></remarks>
        SynonymContainer
        ''' <summary>
        ''' Synonym (database)
        ''' </summary>
        ''' <remarks></remarks>
        Synonym
        Assembly
        AssemblyContainer
        DeletedAssembly
        ''' <summary>
        ''' Aggregate function
        ''' </summary>
        ''' <remarks></remarks>
        AggregateFunction
        ''' <summary>
        ''' Aggregate Function Container
        ''' </summary>
        ''' <remarks></remarks>
        AggregateFunctionContainer
        ''' <summary>
        ''' A function that's either scalar or table - cannot be determined until the definition is loaded.
        ''' </summary>
        ''' <remarks></remarks>
        ScalarOrTableFunction
        ''' <summary>
        ''' A folder used to simplify Large Containers
        ''' </summary>
        ''' <remarks></remarks>
        AlphabetFolder
        ''' <summary>
        ''' Schema folder
        ''' </summary>
        ''' <remarks></remarks>
        SchemaFolder
        ''' <summary>
        ''' A snapshot of a database that has been recorded to local storage.
        ''' </summary>
        ''' <remarks></remarks>
        DDLSnapshotDatabase
        ''' <summary>
        ''' Container for DDLSnapshotDatabase nodes
        ''' </summary>
        ''' <remarks></remarks>
        DDLSnapshotDatabaseFolder
        ''' <summary>
        ''' Defines a folder that roots ddl snapshots within a snapshot database.
        ''' </summary>
        ''' <remarks></remarks>
        DDLSnapshotFolder
        ''' <summary>
        ''' Defines an Object that is associated with a snapshot folder.
        ''' </summary>
        ''' <remarks></remarks>
        DDLSnapshotObject
        ''' <summary>
        ''' Container for security
        ''' </summary>
        ''' <remarks></remarks>
        SecurityContainer
        RoleContainer
        Role
        SchemaContainer
        Schema
        UserContainer
        User
        ApplicationRole
        ApplicationRoleContainer
        TypesContainer
        UserDefinedDataTypeContainer
        UserDefinedDataType
        UserDefinedTableTypeContainer
        UserDefinedTableType
        UserDefinedTypeContainer
        UserDefinedType
        XMLSchemaCollectionsContainer
        XMLSchemaCollection
        Type
    End Enum

#Region "Properties - General"

    Private _nodeType As NodeTypes

    ''' <summary>
    ''' Tracking state shown by the database icon. It is stored only on server and database nodes.
    ''' </summary>
    Public Enum EventTrackingStates
        None = 0
        TrackingDatabase = 1
        TrackingServer = 2
        Warning = 3
    End Enum
    Private _eventTrackingStatus As EventTrackingStates


    Private _hasCodeHistoryDB As Boolean
    Private _codeHistoryCached As Boolean
    Private _minAppVersion As String
    Private _databaseVersion As Int32

#End Region
#Region "Properties - SQLTreeNode"

    Public Property ObjectName As String
    Public Property SchemaName As String
    Public Property TargetObjectName As String
    Public Property DDLID As Integer = -1
    Public Property TargetObjectType As String
    Public Property IsLiveObject As Boolean = True

#End Region
#Region "Properties - DDLSnapshot database"

    Public Property DDLSnapshotSourceDatabaseName As String
    Public Property DDLSnapshotFolder As String
    Public Property DDLSnapshotDate As DateTime
    Public ReadOnly Property IsSnapshotNode As Boolean
        Get
            ' -1 means the node is not a snapshot node. This is also the default.
            Return Not SnapshotID = -1
        End Get
    End Property

    Public Property SnapshotID As Integer = -1

#End Region

    ''' <summary>
    ''' Clears properties that are cached, so that the object state is refreshed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Refresh()
        _hasCodeHistoryDB = False
        _codeHistoryCached = False
        _minAppVersion = Nothing
        ' Assigning Nothing to an Int32 stores 0.
        _databaseVersion = Nothing
    End Sub

    ''' <summary>
    ''' Predicates App functionality that is usually only enabled
    ''' when the database is connected and has a supported version.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NodeSupportsCodeHistory As Boolean
        Get
            ' Snapshot nodes never support CodeHistory, even when the server has the database.
            If (Not HasCodeHistoryDB OrElse IsSnapshotNode) Then Return False
            If AppUpgradeRequired OrElse DBUpgradeRequired Then Return False

            Select Case NodeType
                Case NodeTypes.RecycleBin, NodeTypes.DDLSnapshotDatabaseFolder
                    Return False
                Case NodeTypes.DDLSnapshotFolder
                    Return False
                Case NodeTypes.SchemaFolder, NodeTypes.AlphabetFolder
                    ' Schema and letter folders lose support inside a recycle bin, except under
                    ' the recycle bin that sits directly below the server.
                    If IsChildOfRecycleBin = True And IsChildOfDatabaseRecycleBin = False Then Return False
                    Return True
                Case Else
                    Return True
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Evaluates whether the app needs to be upgraded.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AppUpgradeRequired As Boolean
        Get
            If HasCodeHistoryDB Then
                ' An empty MinAppVersion means no minimum, so no app upgrade is needed. Otherwise
                ' the app must be at least that version. For example, app 2.1 against "2.0" gives
                ' CompareTo 1, so no upgrade. A string that Version cannot parse throws here.
                If MinAppVersion = "" OrElse My.Application.Info.Version.CompareTo(New Version(MinAppVersion)) >= 0 Then Return False
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Evaulates whether the Database needs to be upgraded.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DBUpgradeRequired As Boolean
        Get
            If HasCodeHistoryDB Then
                If DatabaseVersion < My.Resources.DatabaseVersion Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return False
        End Get
    End Property

    Public Property EventTrackingStatus As EventTrackingStates
        Get
            ' Only server and database nodes keep their own status. Every other node reads its
            ' database node's status, and any value set on it is ignored by this getter.
            If NodeType = NodeTypes.Database Or NodeType = NodeTypes.Server Then Return _eventTrackingStatus

            Return GetDatabaseNode.EventTrackingStatus

        End Get
        Set(ByVal value As EventTrackingStates)
            _eventTrackingStatus = value
            ' The database icon depends on this status, so the icon is recomputed whenever it
            ' changes.
            SetTreeIconImage()
        End Set
    End Property



    ''' <summary>
    ''' Returns a boolean value indicating the status of the CodeHistory db on a database node.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasSupportedCodeHistoryDB As Boolean
        Get
            If Not HasCodeHistoryDB Then Return False
            If AppUpgradeRequired OrElse DBUpgradeRequired Then Return False
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Returns a boolean value indicating the status of the CodeHistory db on a database node.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasCodeHistoryDB As Boolean

        Get
            ' Non-server nodes copy the server's answer once and keep it. Refresh on the server
            ' node alone does not reset the copies cached on its descendants.
            If _codeHistoryCached Then Return _hasCodeHistoryDB

            If NodeType <> NodeTypes.Server Then
                Dim ServerNode As SQLTreeNode = GetServerNode()
                _hasCodeHistoryDB = ServerNode.HasCodeHistoryDB
                _codeHistoryCached = True
                Return _hasCodeHistoryDB
            End If

            GetCodeHistoryDBStatus()
            Return _hasCodeHistoryDB

        End Get
    End Property

    ''' <summary>
    ''' Gets the CodeHistory DB status from the server.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetCodeHistoryDBStatus()

        ' For a server node GetDatabase returns Nothing, so the query runs in the catalog of the
        ' SMO connection string.
        Dim cn As SqlConnection = New SqlConnection(GetContextConnectionString)
        Dim cmd As SqlCommand = New SqlCommand(My.Resources.TSQLHasCodeHistoryDB, cn)

        Try
            Using cn
                cn.Open()
                ' Any failure here, including an unreachable server or a DBNull result, is
                ' recorded as no CodeHistory database.
                _hasCodeHistoryDB = CBool(cmd.ExecuteScalar)
            End Using
        Catch ex As Exception
            _hasCodeHistoryDB = False
        End Try

        ' The result is cached even after a failure, so the server is not queried again until
        ' Refresh.
        _codeHistoryCached = True
        SetTreeIconImage()
    End Sub

    Public ReadOnly Property MinAppVersion As String
        Get
            ' A Nothing _minAppVersion is the single "not loaded" marker for both version values.
            If _minAppVersion Is Nothing Then getVersionInfo()
            Return _minAppVersion
        End Get
    End Property

    Public ReadOnly Property DatabaseVersion As Int32
        Get
            ' DatabaseVersion relies on the MinAppVersion marker, so both values are always loaded
            ' together.
            If _minAppVersion Is Nothing Then getVersionInfo()
            Return _databaseVersion
        End Get
    End Property

    Private Sub getVersionInfo()

        'Is it a server node or a child node ?
        If NodeType = NodeTypes.Server Then

            Dim cn As SqlConnection = New SqlConnection(GetDDLConnectionString)
            Dim cmd As SqlCommand = New SqlCommand("zzCodeHistory.Version_Get", cn)

            Dim dbVersionParam As SqlParameter = New SqlParameter("DatabaseVersion", SqlDbType.Int)
            ' Output varchar parameters need an explicit size. Here MinAppVersion can hold up to
            ' 30 characters.
            Dim MinVersionParam As SqlParameter = New SqlParameter("MinAppVersion", SqlDbType.VarChar, 30)
            dbVersionParam.Direction = ParameterDirection.Output
            MinVersionParam.Direction = ParameterDirection.Output
            cmd.Parameters.Add(dbVersionParam)
            cmd.Parameters.Add(MinVersionParam)
            cmd.CommandType = CommandType.StoredProcedure


            Using cn
                Try
                    cn.Open()
                    cmd.ExecuteNonQuery()
                    ' Output values are converted on assignment. A DBNull output, or a missing
                    ' procedure, ends in the catch block.
                    _minAppVersion = MinVersionParam.Value
                    _databaseVersion = dbVersionParam.Value
                Catch ex As Exception
                    ' A failed lookup stores "" instead of Nothing, so the failure is cached and
                    ' not retried until Refresh. The "" value makes AppUpgradeRequired return
                    ' False.
                    _databaseVersion = -1
                    _minAppVersion = ""
                End Try
            End Using
            Return
        End If

        Dim serverNode As SQLTreeNode = GetServerNode()
        _minAppVersion = serverNode.MinAppVersion
        ' This must stay after the MinAppVersion read on the line above. That read makes the
        ' server node load its version info, and only then is its _databaseVersion field filled.
        _databaseVersion = serverNode._databaseVersion


    End Sub

    ''' <summary>
    ''' Predicates whether the node is a child of a recycle bin
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsChildOfRecycleBin As Boolean
        Get
            Dim tmp As SQLTreeNode = Me
            While tmp IsNot Nothing

                If tmp.NodeType = NodeTypes.RecycleBin Then Return True
                ' The walk stops at the first node whose Tag is an SMO scriptable object. A folder
                ' under a live object is therefore never treated as being in a recycle bin.
                If tmp.IsScriptableNode Then Return False

                tmp = tmp.Parent
            End While
            Return False
        End Get
    End Property

    '''<summary>
    'Predicates whether the node is a child of a database recycle bin
    '''</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsChildOfDatabaseRecycleBin As Boolean
        Get
            Dim tmp As SQLTreeNode = Me
            While tmp IsNot Nothing

                If tmp.NodeType = NodeTypes.RecycleBin Then
                    ' A recycle bin is the database-level bin only when its parent is the server
                    ' node. This cast expects the bin to have a parent.
                    If CType(tmp.Parent, SQLTreeNode).NodeType = NodeTypes.Server Then Return True
                    Return False
                End If
                If tmp.IsScriptableNode Then Return False

                tmp = tmp.Parent
            End While
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Predicates whether the node is the database level recyclebin.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsDatabaseRecycleBin As Boolean
        Get
            If NodeType = NodeTypes.RecycleBin Then

                If CType(Me.Parent, SQLTreeNode).NodeType = NodeTypes.Server Then Return True
            End If
            Return False
        End Get
    End Property


    Public Function GetServer() As Server
        Dim Node As SQLTreeNode = Me

        ' Every node must have a server ancestor. Reaching the root without finding one leaves
        ' Node as Nothing.
        While Node.NodeType <> NodeTypes.Server
            Node = CType(Node.Parent, SQLTreeNode)
        End While

        ' A server node's Tag holds its SMO Server.
        Return CType(Node.Tag, Server)
    End Function

    Public Function GetServerNode() As SQLTreeNode
        Dim Node As SQLTreeNode = Me

        While Node.NodeType <> NodeTypes.Server
            Node = CType(Node.Parent, SQLTreeNode)
        End While

        Return Node
    End Function

    ''' <summary>
    ''' Returns the database name the node belongs to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DatabaseName As String
        Get

            Dim tmp As SQLTreeNode = Me
            ' Stops at the nearest database, snapshot database or server. The server case returns
            ' Nothing.
            While Not tmp.NodeType = NodeTypes.Database And Not tmp.NodeType = NodeTypes.Server _
                And Not tmp.NodeType = NodeTypes.DDLSnapshotDatabase
                tmp = CType(tmp.Parent, SQLTreeNode)
            End While
            If tmp.NodeType = NodeTypes.Database Or tmp.NodeType = NodeTypes.DDLSnapshotDatabase Then Return tmp.Text

            Return Nothing
        End Get
    End Property

    Public Function GetDatabaseNode() As SQLTreeNode
        Dim Node As SQLTreeNode = Me

        ' Server and SnapshotContainer nodes have no database node, so they return Nothing without
        ' walking up.
        If Node.NodeType = NodeTypes.Server Or Node.NodeType = NodeTypes.SnapshotContainer Then Return Nothing

        While Not Node.NodeType = NodeTypes.Database And Not Node.NodeType = NodeTypes.Server
            Node = CType(Node.Parent, SQLTreeNode)
        End While

        If Node.NodeType = NodeTypes.Database Then
            Return Node
        End If

        Return Nothing
    End Function


    Public Function GetDDLSnapshotDatabaseNode() As SQLTreeNode
        Dim Node As SQLTreeNode = Me

        If Node.NodeType = NodeTypes.Server Or Node.NodeType = NodeTypes.SnapshotContainer Then Return Nothing

        While Not Node.NodeType = NodeTypes.DDLSnapshotDatabase And Not Node.NodeType = NodeTypes.Server
            Node = CType(Node.Parent, SQLTreeNode)
        End While

        If Node.NodeType = NodeTypes.DDLSnapshotDatabase Then
            Return Node
        End If

        Return Nothing
    End Function

    Public Function GetDatabase() As Database
        Dim Node As SQLTreeNode = GetDatabaseNode()
        If Node IsNot Nothing Then
            Return CType(Node.Tag, Database)
        End If
        Return Nothing
    End Function


    Public ReadOnly Property ObjectTypes As ArrayList
        Get
            Dim objectTypeList As New ArrayList
            ' The primary type always comes first in the list.
            If PrimaryObjectType.Length > 0 Then objectTypeList.Add(PrimaryObjectType)

            Select Case NodeType

                Case NodeTypes.TableContainer, NodeTypes.Table
                    objectTypeList.Add("INDEX")
                    objectTypeList.Add("TRIGGER")
                    objectTypeList.Add("STATISTICS")

                Case NodeTypes.ViewContainer, NodeTypes.View
                    objectTypeList.Add("INDEX")
                    objectTypeList.Add("TRIGGER")
                    objectTypeList.Add("STATISTICS")

                Case NodeTypes.ProgramabilityContainer
                    objectTypeList.Add("PROCEDURE")
                    objectTypeList.Add("FUNCTION")
                    objectTypeList.Add("ASSEMBLY")
                    objectTypeList.Add("TRIGGER")

                Case NodeTypes.AlphabetFolder, NodeTypes.SchemaFolder
                    If Me.Parent IsNot Nothing Then
                        ' Grouping folders return their container's list, so they query the same
                        ' object types as the ungrouped container.
                        Return CType(Me.Parent, SQLTreeNode).ObjectTypes
                    End If

                Case NodeTypes.SecurityContainer

                    objectTypeList.Add("ROLE")
                    objectTypeList.Add("SCHEMA")
                    objectTypeList.Add("APPLICATION ROLE")
                    objectTypeList.Add("SQL USER")
                    objectTypeList.Add("WINDOWS USER")
                    objectTypeList.Add("GROUP USER")
                    objectTypeList.Add("CERTIFICATE USER")
                    objectTypeList.Add("ASYMMETRIC KEY USER")

                Case NodeTypes.UserContainer, NodeTypes.User

                    objectTypeList.Add("WINDOWS USER")
                    objectTypeList.Add("GROUP USER")
                    objectTypeList.Add("CERTIFICATE USER")
                    objectTypeList.Add("ASYMMETRIC KEY USER")

                Case NodeTypes.TypesContainer, NodeTypes.Type

                    objectTypeList.Add("XML SCHEMA COLLECTION")

            End Select

            Return objectTypeList
        End Get
    End Property

    Public ReadOnly Property PrimaryObjectType As String
        Get
            Select Case NodeType
                Case NodeTypes.StoredProcedureContainer, NodeTypes.StoredProcedure
                    Return "PROCEDURE"

                Case NodeTypes.FunctionContainer,
                    NodeTypes.ScalarFunctionContainer,
                    NodeTypes.ScalarFunction,
                    NodeTypes.TableFunctionContainer,
                    NodeTypes.TableFunction,
                    NodeTypes.ScalarOrTableFunction
                    Return "FUNCTION"

                Case NodeTypes.TableContainer, NodeTypes.Table
                    Return "TABLE"

                Case NodeTypes.IndexContainer, NodeTypes.Index
                    Return "INDEX"

                Case NodeTypes.ViewContainer, NodeTypes.View
                    Return "VIEW"

                Case NodeTypes.TriggerContainer, NodeTypes.Trigger, NodeTypes.DatabaseTriggerContainer, NodeTypes.DatabaseTrigger
                    Return "TRIGGER"

                Case NodeTypes.SynonymContainer, NodeTypes.Synonym
                    Return "SYNONYM"

                Case NodeTypes.Assembly, NodeTypes.AssemblyContainer, NodeTypes.DeletedAssembly
                    Return "ASSEMBLY"
                Case NodeTypes.AggregateFunction, NodeTypes.AggregateFunctionContainer
                    Return "AGGREGATE"

                Case NodeTypes.AlphabetFolder, NodeTypes.SchemaFolder
                    ' A grouping folder without a parent has no object type.
                    If Me.Parent IsNot Nothing Then
                        Return CType(Me.Parent, SQLTreeNode).PrimaryObjectType
                    End If
                    Return ""

                Case NodeTypes.RoleContainer, NodeTypes.Role
                    Return "ROLE"

                Case NodeTypes.SchemaContainer, NodeTypes.Schema
                    Return "SCHEMA"

                Case NodeTypes.UserContainer, NodeTypes.User
                    Return "SQL USER"

                Case NodeTypes.ApplicationRole, NodeTypes.ApplicationRoleContainer
                    Return "APPLICATION ROLE"

                Case NodeTypes.TypesContainer,
                    NodeTypes.UserDefinedDataTypeContainer,
                    NodeTypes.UserDefinedDataType,
                    NodeTypes.UserDefinedTableTypeContainer,
                    NodeTypes.UserDefinedTableType,
                    NodeTypes.UserDefinedTypeContainer,
                    NodeTypes.UserDefinedType,
                    NodeTypes.Type
                    Return "TYPE"

                Case NodeTypes.XMLSchemaCollectionsContainer, NodeTypes.XMLSchemaCollection

                    Return "XML SCHEMA COLLECTION"


                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Function GetContextConnection() As SqlConnection
        Return New SqlConnection(GetContextConnectionString())

    End Function

    Public Function GetDDLConnection() As SqlConnection
        Return New SqlConnection(GetDDLConnectionString())
    End Function

    Public Function GetDDLConnectionString() As String
        Dim server As Server = GetServer()

        ' Copies the SMO connection string into a new builder. Changing the catalog here leaves
        ' the server's own connection context untouched.
        Dim connStringBuilder As New SqlConnectionStringBuilder(server.ConnectionContext.ConnectionString)
        ' The DDL connection always targets the CodeHistory database, whichever node it is called
        ' from.
        connStringBuilder.InitialCatalog = "zzCodeHistory"

        Return connStringBuilder.ConnectionString
    End Function

    Public Function GetContextConnectionString() As String
        Dim database As Database = GetDatabase()
        Dim server As Server = GetServer()

        Dim connStringBuilder As New SqlConnectionStringBuilder(server.ConnectionContext.ConnectionString)
        ' Without a database ancestor, the catalog from the SMO connection string is kept.
        If database IsNot Nothing Then
            connStringBuilder.InitialCatalog = database.Name
        End If

        Return connStringBuilder.ConnectionString

    End Function

    Public Property NodeType As NodeTypes
        Get
            Return _nodeType
        End Get
        Set(ByVal value As NodeTypes)
            _nodeType = value
            SetTreeIconImage()
        End Set
    End Property

    Public Sub SetTreeIconImage()
        Select Case _nodeType

            Case NodeTypes.Server
                ImageIndex = If(_hasCodeHistoryDB, TreeIconImages.CodeHistoryServer, TreeIconImages.Server)

            Case NodeTypes.Database

                ' Tag may be Nothing, in which case the plain database icon is shown.
                Dim d As Database = CType(Tag, Database)
                If d IsNot Nothing Then
                    ' Snapshot and offline states take precedence over the tracking status when
                    ' choosing the icon.
                    If d.IsDatabaseSnapshot Then
                        ImageIndex = TreeIconImages.Snapshot
                    ElseIf Not d.IsAccessible Then
                        ImageIndex = TreeIconImages.OfflineDatabase
                    ElseIf EventTrackingStatus = EventTrackingStates.TrackingDatabase Then
                        ImageIndex = TreeIconImages.CodeHistoryDatabase
                    ElseIf EventTrackingStatus = EventTrackingStates.TrackingServer Then
                        ImageIndex = TreeIconImages.ServerCodeHistoryDatabase
                    ElseIf EventTrackingStatus = EventTrackingStates.Warning Then
                        ImageIndex = TreeIconImages.DatabaseWarning
                    Else
                        ImageIndex = TreeIconImages.Database
                    End If
                Else
                    ImageIndex = TreeIconImages.Database
                End If

            Case NodeTypes.StoredProcedure,
                NodeTypes.ScalarFunction,
                NodeTypes.TableFunction,
                NodeTypes.Trigger,
                NodeTypes.DatabaseTrigger,
                NodeTypes.AggregateFunction,
                NodeTypes.ScalarOrTableFunction,
                NodeTypes.UserDefinedDataType,
                NodeTypes.UserDefinedTableType,
                NodeTypes.UserDefinedType,
                NodeTypes.XMLSchemaCollection,
                NodeTypes.Type

                ImageIndex = TreeIconImages.Code

            Case NodeTypes.Table
                ImageIndex = TreeIconImages.Table
            Case NodeTypes.Index
                ImageIndex = TreeIconImages.Index
            Case NodeTypes.RecycleBin
                ImageIndex = TreeIconImages.RecycleBin
            Case NodeTypes.SearchContainer
                ImageIndex = TreeIconImages.Search
            Case NodeTypes.View
                ImageIndex = TreeIconImages.View
            Case NodeTypes.Login
                ImageIndex = TreeIconImages.Login
            Case NodeTypes.Synonym
                ImageIndex = TreeIconImages.Synonym
            Case NodeTypes.Assembly, NodeTypes.DeletedAssembly
                ImageIndex = TreeIconImages.Assembly
            Case NodeTypes.DDLSnapshotDatabase
                ImageIndex = TreeIconImages.Snapshot
            Case NodeTypes.Role
                ImageIndex = TreeIconImages.Role
            Case NodeTypes.User
                ImageIndex = TreeIconImages.User
            Case NodeTypes.Schema
                ImageIndex = TreeIconImages.Schema
            Case NodeTypes.ApplicationRole
                ImageIndex = TreeIconImages.Role
            Case Else
                ImageIndex = TreeIconImages.Folder

        End Select

        ' The same icon is used when the node is selected.
        SelectedImageIndex = ImageIndex

    End Sub

    Public ReadOnly Property IsScriptableNode As Boolean
        Get
            If Tag Is Nothing Then Return False
            If TypeOf Tag Is IScriptable Then Return True

            Return False
        End Get
    End Property

    Public Sub New(ByVal text As String, _
                    ByVal nodeType As NodeTypes, _
                    ByVal ObjectName As String, _
                    ByVal SchemaName As String, _
                    ByVal tag As Object)
        MyBase.New(text)
        Me.Tag = tag
        ' NodeType is assigned after Tag because its setter calls SetTreeIconImage. For database
        ' nodes, that method reads the SMO Database from Tag.
        Me.NodeType = nodeType
        Me.ObjectName = ObjectName
        Me.SchemaName = SchemaName
    End Sub

    Public Sub New(ByVal text As String, ByVal nodeType As NodeTypes, ByVal tag As Object, ByVal SnapshotID As Integer)
        MyBase.New(text)
        Me.Tag = tag
        ' Tag must be set before NodeType for the same icon reason.
        Me.NodeType = nodeType
        Me.SnapshotID = SnapshotID
    End Sub

    Public Sub New(ByVal text As String, ByVal nodeType As NodeTypes, ByVal tag As Object)
        MyBase.New(text)
        Me.Tag = tag
        ' Tag must be set before NodeType for the same icon reason.
        Me.NodeType = nodeType
    End Sub

    ''' <summary>
    ''' Adds a schema node for each schema with objects not in the recycle bin - if more than one schema exists.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddSchemaFolder()

        'Add folders for anything other than the database node.

        Select Case Me.NodeType
            Case NodeTypes.ViewContainer,
                  NodeTypes.RecycleBin,
                  NodeTypes.StoredProcedureContainer,
                  NodeTypes.FunctionContainer,
                  NodeTypes.ScalarFunctionContainer,
                  NodeTypes.TableFunctionContainer,
                  NodeTypes.TableContainer,
                  NodeTypes.SynonymContainer,
                  NodeTypes.AggregateFunctionContainer

                ' A recycle bin whose parent is the server node is never regrouped.
                If IsDatabaseRecycleBin = True Then Exit Sub

                Dim SavedNode As SQLTreeNode = Nothing
                Dim AlphabetFolderCount As Integer = 0
                Dim SchemaFolderCount As Integer = 0
                Dim CurrentSchemaFolder As String = ""
                Dim CurrentAlphabetFolder As String = ""
                Dim sn As SQLTreeNode
                Dim sf As SQLTreeNode

                Dim schemaFolders As New List(Of SQLTreeNode)
                Dim oldNodes As New List(Of SQLTreeNode)

                For Each sn In Me.Nodes
                    oldNodes.Add(sn)
                    ' Counts changes between neighbouring children, not distinct schemas. The
                    ' children must already be ordered by schema for this to match the grouping
                    ' below. For example, schemas dbo, dbo, sales give 2, but dbo, sales, dbo give
                    ' 3.
                    If sn.SchemaName <> CurrentSchemaFolder Then
                        SchemaFolderCount += 1
                        CurrentSchemaFolder = sn.SchemaName
                    End If
                    ' Letter runs are counted case-sensitively on the first character, so "apple"
                    ' then "Bag" counts 2. Every child must have a non-empty ObjectName, or
                    ' Substring throws.
                    If CurrentAlphabetFolder <> sn.ObjectName.Substring(0, 1) Then
                        AlphabetFolderCount += 1
                        CurrentAlphabetFolder = sn.ObjectName.Substring(0, 1)
                    End If
                Next

                ' Grouping by schema needs at least two schema runs and more children than
                ' SchemaFolderMinObjectCount. Nodes.Count still holds the full count here, because
                ' it is read before Clear.
                If SchemaFolderCount > 1 And Me.Nodes.Count > My.Settings.SchemaFolderMinObjectCount Then

                    ' A TreeNode can belong to only one collection, so the children are detached
                    ' here before being re-added under the folders. The oldNodes list keeps the
                    ' references, so no child is lost.
                    Me.Nodes.Clear()

                    For Each sn In oldNodes

                        ' A new schema folder starts whenever the schema differs from the previous
                        ' child's. With unsorted children, the same schema can get more than one
                        ' folder.
                        If SavedNode Is Nothing OrElse SavedNode.Text <> sn.SchemaName Then
                            ' The folder takes the child's SnapshotID, so IsSnapshotNode and
                            ' NodeSupportsCodeHistory treat the folder the same way as its
                            ' contents.
                            SavedNode = New SQLTreeNode(sn.SchemaName, SQLTreeNode.NodeTypes.SchemaFolder, Nothing, sn.SnapshotID)
                            SavedNode.SchemaName = sn.SchemaName
                            schemaFolders.Add(SavedNode)
                        End If

                        ' The folder already shows the schema, so each child's text becomes its
                        ' bare object name.
                        sn.Text = sn.ObjectName

                        SavedNode.Nodes.Add(sn)
                    Next

                    For Each sf In schemaFolders
                        ' AlphabetFolderCount was counted over the whole container, not per
                        ' schema. Inside each schema folder, only the folder's own child count is
                        ' checked against the minimum.
                        If My.Settings.AlphabetFolders And AlphabetFolderCount > 0 AndAlso sf.Nodes.Count > My.Settings.AlphabetFoldersMinObjectCount Then
                            sf.AddAlphabetFolders()
                        End If
                        Me.Nodes.Add(sf)
                    Next

                ElseIf My.Settings.AlphabetFolders And AlphabetFolderCount > 1 AndAlso Me.Nodes.Count > My.Settings.AlphabetFoldersMinObjectCount Then
                    AddAlphabetFolders()
                End If

        End Select

    End Sub

    Public Sub AddAlphabetFolders()
        Dim SavedNode As SQLTreeNode = Nothing
        Dim container As New List(Of SQLTreeNode)
        Dim oldNodes As New List(Of SQLTreeNode)
        Dim KeyLetter As String
        Dim sn As SQLTreeNode

        For Each sn In Me.Nodes
            oldNodes.Add(sn)
        Next

        Me.Nodes.Clear()

        For Each sn In oldNodes
            ' Folders are keyed by the upper-cased first letter, so "apple" and "Apple" share one
            ' folder when they are adjacent.
            KeyLetter = sn.ObjectName.Substring(0, 1).ToUpper
            ' A folder starts on each change of letter between neighbours. Unsorted children
            ' produce repeated letter folders, for example A, B, A.
            If SavedNode Is Nothing OrElse SavedNode.Text <> KeyLetter Then
                SavedNode = New SQLTreeNode(KeyLetter, SQLTreeNode.NodeTypes.AlphabetFolder, Nothing, sn.SnapshotID)
                ' The folder takes the schema of its first child. Inside a schema folder, that is
                ' the same schema for every child.
                SavedNode.SchemaName = sn.SchemaName
                SavedNode.ObjectName = KeyLetter
                container.Add(SavedNode)
            End If
            SavedNode.Nodes.Add(sn)
        Next

        For Each sf As SQLTreeNode In container
            Me.Nodes.Add(sf)
        Next


    End Sub
End Class
