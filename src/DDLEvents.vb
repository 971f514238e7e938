' Lets a user pick SQL Server DDL event types from a checkbox tree and reports which ones were
' chosen. The constructor fills the tree from a query run over the server's connection and can cut
' it down to the database-level subtree. Checking a node, by hand or through the SelectedEvents
' setter, checks all of its descendants. SelectedEvents then reads back the topmost checked nodes,
' and EventTypesDatabaseRestricted compares that list with the flattened database-level subtree.
Imports System.Data.SqlClient

Public Class DDLEvents

    Private _server As Microsoft.SqlServer.Management.Smo.Server
    ''' <summary>
    ''' Holds the SelectedEvents result; it is filled on the first read and then returned unchanged.
    ''' </summary>
    Private _selEvents As ArrayList
    Public RestrictDatabaseLevelEvents As Boolean

    Public Sub New(ByVal server As Microsoft.SqlServer.Management.Smo.Server, ByVal restrictDBLevel As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _server = server
        ' This is set before buildTree runs, because buildTree reads it to decide whether to trim
        ' the tree.
        RestrictDatabaseLevelEvents = restrictDBLevel
        ' Add any initialization after the InitializeComponent() call.
        buildTree()
    End Sub

    Private Sub getSelectedEvents(ByRef parentNode As TreeNode, ByRef selectedEvents As ArrayList)
        getSelectedEvents(parentNode, selectedEvents, False)
    End Sub

    ''' <summary>
    ''' Flattens the DDL_DATABASE_LEVEL_EVENTS node and all of its descendants into a list of their
    ''' texts, depth first; Find(...)(0) throws if no node has that key.
    ''' </summary>
    Private Function getDatabaseDDLEvents() As ArrayList
        Dim dbEvents As New ArrayList
        Dim parentNode As TreeNode = Me.TreeView1.Nodes.Find("DDL_DATABASE_LEVEL_EVENTS", True)(0)
        If parentNode IsNot Nothing Then
            dbEvents.Add(parentNode.Text)
            For Each node As TreeNode In parentNode.Nodes
                dbEvents.Add(node.Text)
                getDatabaseDDLEvents(node, dbEvents)
            Next
        End If
        Return dbEvents
    End Function

    Private Sub getDatabaseDDLEvents(ByRef node As TreeNode, ByRef list As ArrayList)
        For Each n As TreeNode In node.Nodes
            list.Add(n.Text)
            getDatabaseDDLEvents(n, list)
        Next
    End Sub

    ''' <summary>
    ''' A checked node stands for its whole subtree, so its text is added and its children are
    ''' skipped; the walk goes deeper only under unchecked nodes. For example, a checked
    ''' DDL_TABLE_EVENTS whose children are all checked yields just that one name.
    ''' </summary>
    Private Sub getSelectedEvents(ByRef parentNode As TreeNode, ByRef selectedEvents As ArrayList, ByVal isDatabaseChild As Boolean)
        For Each node As TreeNode In parentNode.Nodes
            If node.Checked Then
                selectedEvents.Add(node.Text)
            Else
                getSelectedEvents(node, selectedEvents)
            End If
        Next
    End Sub

    Public ReadOnly Property EventTypesDatabaseRestricted As Boolean
        Get
            Dim selEvents As ArrayList = Me.SelectedEvents
            Dim dbEvents As ArrayList = getDatabaseDDLEvents()
            Dim result As Boolean = True
            ' An empty selection leaves result True.
            For Each event_type As String In selEvents
                If Not dbEvents.Contains(event_type) Then
                    result = False
                    Exit For
                End If
            Next
            Return result
        End Get
    End Property

    Public Property SelectedEvents() As ArrayList
        Get
            If _selEvents Is Nothing Then
                _selEvents = New ArrayList
                For Each node As TreeNode In Me.TreeView1.Nodes
                    If node.Checked Then
                        _selEvents.Add(node.Text)
                    Else
                        getSelectedEvents(node, _selEvents)
                    End If
                Next
            End If
            Return _selEvents
        End Get
        Set(ByVal value As ArrayList)
            If value IsNot Nothing Then
                For Each item As String In value
                    Dim node As TreeNode
                    Try
                        ' Find(...)(0) throws when no node has this key, so an unknown name is
                        ' reported and skipped instead of ending the loop.
                        node = Me.TreeView1.Nodes.Find(item, True)(0)
                    Catch ex As Exception
                        MessageBox.Show("Item not found: '" & item & "'", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Continue For
                    End Try
                    If node IsNot Nothing Then
                        node.Checked = True
                        ' Setting Checked from code raises AfterCheck with an Unknown action,
                        ' which the handler ignores, so the descendants are checked here
                        ' explicitly.
                        checkAllChildNodes(node, True)
                    End If
                Next
            End If
        End Set
    End Property

    Private Sub DDLEvents_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TreeView1.ExpandAll()
        ' Nodes(0) requires the tree to hold at least one root node.
        Me.TreeView1.SelectedNode = Me.TreeView1.Nodes(0)
    End Sub

    Private Sub buildTree()
        Dim connection As New SqlClient.SqlConnection(_server.ConnectionContext.ConnectionString)
        Dim cmd As New SqlCommand(My.Resources.TSQLDDLEVENTS, connection)
        Dim databaseEventsNode As TreeNode = Nothing
        Using connection
            connection.Open()
            Dim rdr As SqlDataReader = cmd.ExecuteReader
            While rdr.Read
                Dim newNode As TreeNode
                ' Rows with no parent become root nodes; every other row is attached under the
                ' node keyed by its parent_type_name, so each parent must come before its children
                ' in the results or Find(...)(0) throws.
                If rdr.Item("parent_type_name") Is System.DBNull.Value Then
                    newNode = Me.TreeView1.Nodes.Add(CStr(rdr.Item("name")), CStr(rdr.Item("name")))
                Else
                    Dim parentNode As TreeNode = Me.TreeView1.Nodes.Find(CStr(rdr.Item("parent_type_name")), True)(0)
                    newNode = parentNode.Nodes.Add(CStr(rdr.Item("name")), CStr(rdr.Item("name")))
                End If
                If newNode.Text = "DDL_DATABASE_LEVEL_EVENTS" Then
                    databaseEventsNode = newNode
                End If
            End While
        End Using
        ' When restricted, the database-level subtree is detached and made the only root, which
        ' drops every other event type.
        If (databaseEventsNode IsNot Nothing) And RestrictDatabaseLevelEvents Then
            databaseEventsNode.Parent.Nodes.Remove(databaseEventsNode)
            TreeView1.Nodes.Clear()
            TreeView1.Nodes.Add(databaseEventsNode)
        End If
    End Sub

    Private Sub TreeView1_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterCheck
        ' Only user clicks or keys cascade; checks made in code, including those made by
        ' checkAllChildNodes, arrive as Unknown and do not recurse again.
        If e.Action <> TreeViewAction.Unknown Then
            checkAllChildNodes(e.Node, e.Node.Checked)
        End If
    End Sub

    Private Sub checkAllChildNodes(node As TreeNode, isChecked As Boolean)
        For Each n As TreeNode In node.Nodes
            n.Checked = isChecked
            If n.Nodes.Count > 0 Then
                checkAllChildNodes(n, isChecked)
            End If
        Next
    End Sub

    Private Sub bttnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
