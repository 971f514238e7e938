Imports ICSharpCode.TextEditor
Imports System.Text
Imports System.ComponentModel
Imports Microsoft.Reporting.WinForms
Imports System.Data.SqlClient

Partial Public Class DDLHistoryTool
    Inherits System.Windows.Forms.Form

#Region "DiffMerge"
    ''' <summary>
    ''' Opens the external compare tool at Common.DiffMergePath on two existing files. When that
    ''' executable is missing, the user can open Settings on its Tools tab. The path is then tested
    ''' again before anything is launched.
    ''' </summary>
    Private Sub diffMerge(ByVal path1 As String, ByVal path2 As String)
        Dim DiffMergePath As String = Common.DiffMergePath
        ' Each path is wrapped in double quotes so that a path with spaces stays one argument. For
        ' example, C:\a b.sql and x.sql become "C:\a b.sql" "x.sql".
        Dim arguments = """" & path1 & """ """ & path2 & """"
        Try
            ' When the user answers No, the check below still fails and the method ends without
            ' starting anything.
            If Not IO.File.Exists(DiffMergePath) Then
                If Windows.Forms.MessageBox.Show("It appears that the DiffMerge application isn't installed or the path isn't configured correctly.  Would you like to configure this now?", "Configure DiffMerge", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                    Using Settings As New Settings
                        Settings.SelectedTab = Settings.SettingsTabs.Tools
                        Settings.ShowDialog()
                    End Using
                End If
            End If

            ' Launching depends only on the file existing. A path that is still missing ends the
            ' call without a further message.
            If IO.File.Exists(DiffMergePath) Then
                Process.Start(DiffMergePath, arguments)
            End If
        Catch ex As Exception
            ' Failures from the Settings dialog or from Process.Start are reported here and not
            ' rethrown, so the form keeps running.
            Windows.Forms.MessageBox.Show("Error starting process:" & ex.Message & vbCrLf & vbCrLf & "Please check that DiffMerge is installed and this application is configured with the correct path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first pane's code, title and image into the second pane, where later selections
    ''' are compared against it.
    ''' </summary>
    Private Sub tsbClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbClipboard.Click
        'Reset comparision startpoint
        setClipboard(txtCode1.Text, lblTSQL.Text, lblTSQL.Image)
    End Sub
    ''' <summary>
    ''' Keeps the second pane, the Windows clipboard and the compare and clear buttons in step. Text
    ''' that is not empty shows Panel2 and enables the buttons. Empty text clears the clipboard,
    ''' collapses Panel2 and disables them. SetCode2 runs first, so the pane's title is correct in
    ''' both branches. The text must not be Nothing, because its Length is read.
    ''' </summary>
    Private Sub setClipboard(ByVal text As String, ByVal label As String, ByVal image As Image)
        SetCode2(text, image, label)
        If text.Length > 0 Then
            Clipboard.SetText(text)
            tsbDiffMerge.Enabled = True
            ' Panel2Collapsed and Show/Hide are both set, so the panel's visibility matches the
            ' split state.
            SplitCode.Panel2Collapsed = False
            SplitCode.Panel2.Show()
            tsbClearClipboard.Enabled = True
        Else
            Clipboard.Clear()
            tsbDiffMerge.Enabled = False
            SplitCode.Panel2Collapsed = True
            SplitCode.Panel2.Hide()
            tsbClearClipboard.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Calls the parameterless overload, which compares the text now in the two panes.
    ''' </summary>
    Private Sub tsbDiffMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbDiffMerge.Click
        diffMerge()
    End Sub
    ''' <summary>
    ''' Builds a path in the application's temp folder from a pane title. Line breaks become spaces,
    ''' colons are removed, the result goes through Common.CleanFileName, and ".sql" is appended.
    ''' Any existing file at that path is deleted first, so the caller always writes a fresh file.
    ''' </summary>
    Private Function getTempFileName(ByVal label As String) As String
        Dim TempPath As String = Common.GetAppTempStoragePath()
        Dim file1Name As String = Common.CleanFileName(label.Replace(vbCrLf, " ").Replace(":", "")) & ".sql"

        Dim file1 As String = IO.Path.Combine(TempPath, file1Name)
        If IO.File.Exists(file1) Then
            IO.File.Delete(file1)
        End If
        Return file1
    End Function
    ''' <summary>
    ''' Writes both panes to temp files named after their titles, each with an optional header
    ''' block. It then opens the compare tool on the two files. Both panes must hold text, or only a
    ''' message is shown.
    ''' </summary>
    Private Sub diffMerge()
        Dim DiffMergePath As String = Common.DiffMergePath

        If txtCode1.Text.Length > 0 And txtCode2.Text.Length > 0 Then

            Dim file1 As String = getTempFileName(lblTSQL.Text)
            Dim file2 As String = getTempFileName(lblClipboard.Text)

            ' Header stays empty when the setting is off, so the files then hold the code alone.
            Dim Header As String = ""

            If My.Settings.AddHeaderToDiffMergeCompare Then
                Header = "/*" & New String("*"c, 100) & vbCrLf & vbTab & lblTSQL.Text.Replace(vbCrLf, vbCrLf & vbTab) & vbCrLf & New String("*"c, 100) & "*/" & vbCrLf
            End If
            ' Encoding.Unicode writes UTF-16 with a byte-order mark, so the compare tool can
            ' detect the encoding of both files.
            IO.File.WriteAllText(file1, Header & txtCode1.Text, Encoding.Unicode)

            If My.Settings.AddHeaderToDiffMergeCompare Then
                ' Rebuilt from the second pane's title. When the setting is off, Header is still
                ' the empty string from above.
                Header = "/*" & New String("*"c, 100) & vbCrLf & vbTab & lblClipboard.Text.Replace(vbCrLf, vbCrLf & vbTab) & vbCrLf & New String("*"c, 100) & "*/" & vbCrLf
            End If
            IO.File.WriteAllText(file2, Header & txtCode2.Text, Encoding.Unicode)
            ' Both temp paths are quoted, the same as in the two-path overload.
            Dim arguments As String = """" & file1 & """ """ & file2 & """"
            Try
                ' The same configure-then-recheck flow as the two-path overload. The temp files
                ' are already written whether or not the tool starts.
                If Not IO.File.Exists(DiffMergePath) Then
                    If Windows.Forms.MessageBox.Show("It appears that the DiffMerge application isn't installed or the path isn't configured correctly.  Would you like to configure this now?", "Configure DiffMerge", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                        Using Settings As New Settings
                            Settings.SelectedTab = Settings.SettingsTabs.Tools
                            Settings.ShowDialog()
                        End Using
                    End If
                End If

                If IO.File.Exists(DiffMergePath) Then
                    Process.Start(DiffMergePath, arguments)
                End If
            Catch ex As Exception
                MessageBox.Show("Error starting process:" & ex.Message & vbCrLf & vbCrLf & "Please check that DiffMerge is installed and this application is configured with the correct path.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' Reached when either pane is empty. Both lengths are evaluated, because And does not
            ' short-circuit.
            MessageBox.Show("Please add code to the clipboard and select code to compare", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
#End Region


    ''' <summary>
    ''' The dialog is modal. A connection is added to the tree only on OK, and the dialog's
    ''' ConnectionString is read before Using disposes it.
    ''' </summary>
    Private Sub Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectToolStripMenuItem.Click, tsbConnect.Click
        Using SQLConnect As New SQLConnect
            SQLConnect.ShowDialog()
            If SQLConnect.DialogResult = Windows.Forms.DialogResult.OK Then
                SqlTree1.AddConnection(SQLConnect.ConnectionString)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The dialog edits a copy of the current filter. Only OK replaces it and reloads the grid, and
    ''' Cancel leaves the previous filter and results untouched.
    ''' </summary>
    Private Sub tsbFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFilter.Click, tsbFilter2.Click
        Using DDLHistoryFilter As New DDLHistoryFilter
            DDLHistoryFilter.Filter = filter
            DDLHistoryFilter.ShowDialog()

            If DDLHistoryFilter.DialogResult = Windows.Forms.DialogResult.OK Then
                filter = DDLHistoryFilter.Filter
                showHistory()
            End If
        End Using
    End Sub

    Private Sub tsbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbRefresh.Click
        SqlTree1.RefreshTree()
    End Sub

    ''' <summary>
    ''' Writes the first pane to a temp file and starts the program at My.Settings.SSMSPath with
    ''' that file, server and database. For a context connection with DataSource "srv",
    ''' InitialCatalog "db" and integrated security, the arguments become "&lt;temp file&gt;" -S
    ''' "srv" -d "db" -E. Otherwise -U and -P carry the user ID and password.
    ''' </summary>
    Private Sub tsbSSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbSSMS.Click
        If txtCode1.Text.Length > 0 Then
            Dim SSMSArgs As String
            Dim connBuilder As New SqlConnectionStringBuilder(SqlTree1.GetContextConnectionString)
            Dim DBName As String
            Dim ServerName As String = SqlTree1.SelectedNode.GetServer.Name
            DBName = SqlTree1.SelectedNode.DatabaseName

            Dim TempFile As String = getTempFileName(lblTSQL.Text)

            ' No encoding is given here, so File.WriteAllText uses UTF-8 without a byte-order
            ' mark, unlike the UTF-16 compare files.
            IO.File.WriteAllText(TempFile, txtCode1.Text)
            SSMSArgs = """" & TempFile & """"

            ' Server and database come from the tree's context connection string, not from the
            ' selected node's names read above.
            Dim DBServer As String = connBuilder.DataSource

            SSMSArgs = SSMSArgs & " -S """ & DBServer & """ -d """ & connBuilder.InitialCatalog & """"

            If connBuilder.IntegratedSecurity Then
                SSMSArgs = SSMSArgs & " -E"
            Else
                SSMSArgs = SSMSArgs & " -U """ & connBuilder.UserID & """ -P """ & connBuilder.Password & """"
            End If

            Process.Start(My.Settings.SSMSPath, SSMSArgs)

        End If
    End Sub

    Private Sub tsbDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectToolStripMenuItem.Click, tsbDisconnect.Click
        SqlTree1.Disconnect()
    End Sub

    ''' <summary>
    ''' The two folder-layout settings are captured before the dialog, so the tree is rebuilt only
    ''' when one of them changed. Line numbers are applied to both panes. setDefaultPageSize can
    ''' change the page-size selection, which reloads the history through
    ''' tscPageSize_SelectedIndexChanged.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsToolStripMenuItem.Click
        Dim AlphabetFolders As Boolean = My.Settings.AlphabetFolders
        Dim SchemaFolders As Boolean = My.Settings.SchemaFolders
        Using Settings As New Settings
            Settings.ShowDialog()
        End Using
        If AlphabetFolders <> My.Settings.AlphabetFolders Or SchemaFolders <> My.Settings.SchemaFolders Then
            'Folder setting changed
            SqlTree1.RefreshTree()
        End If
        ' Only txtCode1 is compared, because both panes are always given the same LineNumbers
        ' value.
        If My.Settings.LineNumbers <> txtCode1.ShowLineNumbers Then
            txtCode1.ShowLineNumbers = My.Settings.LineNumbers
            txtCode2.ShowLineNumbers = My.Settings.LineNumbers
        End If
        setDefaultPageSize()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Using About As New About
            About.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Saves each top-level tree node's connection string, encrypted with DPAPI for the current
    ''' Windows user. The saved list is replaced as a whole. DDLHistoryTool_Load decrypts it with
    ''' the same scope, so another user account cannot restore these entries.
    ''' </summary>
    Private Sub SaveConnectionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveConnectionsToolStripMenuItem.Click
        Dim ConnectionStrings As New Specialized.StringCollection
        For Each tn As SQLTreeNode In SqlTree1.TreeView1.Nodes
            ConnectionStrings.Add(DataProtection.ProtectString(tn.GetContextConnectionString(), Security.Cryptography.DataProtectionScope.CurrentUser))
        Next
        My.Settings.Connections = ConnectionStrings
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Row headers are hidden only while GetClipboardContent runs, so the copied text has no header
    ''' column. They are shown again afterwards.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        If gvHistory.SelectedCells.Count = 0 Then
            MessageBox.Show("Please select data to copy", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        gvHistory.RowHeadersVisible = False
        Windows.Forms.Clipboard.SetDataObject(gvHistory.GetClipboardContent)
        gvHistory.RowHeadersVisible = True
    End Sub

    ''' <summary>
    ''' Selects every cell first, and the grid keeps that full selection after the copy.
    ''' </summary>
    Private Sub CopyALLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyALLToolStripMenuItem.Click
        gvHistory.RowHeadersVisible = False
        gvHistory.SelectAll()
        Windows.Forms.Clipboard.SetDataObject(gvHistory.GetClipboardContent)
        gvHistory.RowHeadersVisible = True
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Windows.Forms.Application.Exit()
    End Sub

    Private Sub tsbCollapseTree_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCollapseTree.Click
        SqlTree1.CollapseContext()
    End Sub

    Private Sub tsbClearClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbClearClipboard.Click
        ' The empty text takes setClipboard's clearing branch. SetCode2 ignores the passed image
        ' when the text is empty.
        setClipboard("", "", currentImage)
    End Sub

    ''' <summary>
    ''' Toggles the tree panel to widen the code area. The history panel follows it only when
    ''' neither the report nor pnlRedGate is shown, because those views keep SplitHistory.Panel2
    ''' collapsed themselves. The button image then shows which state is active.
    ''' </summary>
    Private Sub tsbBigDif_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbBigDif.Click
        splitTree.Panel1Collapsed = Not splitTree.Panel1Collapsed
        If Not pnlRedGate.Visible And Not ReportViewer1.Visible Then
            SplitHistory.Panel2Collapsed = splitTree.Panel1Collapsed
        End If

        If splitTree.Panel1Collapsed Then
            tsbBigDif.Image = My.Resources.zoom_out
        Else
            tsbBigDif.Image = My.Resources.zoom_in
        End If

    End Sub

#Region "Snapshot"
    ''' <summary>
    ''' Only Database nodes proceed. Every other node type gets the warning message. The dialog is
    ''' prefilled with the database name and the current time as yyyy-MM-dd HH:mm, so "Sales"
    ''' becomes "Sales (" plus that stamp plus ")". The folder is the current year-month, which
    ''' groups snapshots by month.
    ''' </summary>
    Private Sub tsbDDLSnapshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDDLSnapshot.Click
        Dim SelectedNode As SQLTreeNode = SqlTree1.SelectedNode
        If SelectedNode Is Nothing Then
            MessageBox.Show("Please select a node in the tree", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim ddlCNString As String = SqlTree1.GetDDLConnectionString

        Select Case SelectedNode.NodeType
            Case SQLTreeNode.NodeTypes.Database
                Dim DBName As String = SelectedNode.DatabaseName
                Dim ServerCnString As String = SelectedNode.GetServer.ConnectionContext.ConnectionString

                Using SnapshotProp As New DDLSnapshot
                    SnapshotProp.SnapshotName = DBName & " (" & Now.ToString("yyyy-MM-dd HH:mm") & ")"
                    SnapshotProp.Folder = Now.ToString("yyyy-MM")
                    SnapshotProp.ShowDialog()
                    If SnapshotProp.DialogResult = Windows.Forms.DialogResult.OK Then
                        Try
                            Dim ss As New Snapshot(DBName,
                                                   ServerCnString,
                                                   ddlCNString,
                                                   SnapshotProp.SnapshotName,
                                                   SnapshotProp.Folder,
                                                   SnapshotProp.Notes)
                            Dim PB As New Progress
                            PB.Text = "Creating snapshot"
                            ' CreateSnapshot runs on a thread-pool thread and receives the
                            ' Progress form as its state. The form is shown without blocking. The
                            ' surrounding Try only catches errors from constructing the Snapshot
                            ' and queueing it, not from the work itself.
                            Threading.ThreadPool.QueueUserWorkItem(AddressOf ss.CreateSnapshot, PB)
                            PB.Show()
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End Using
            Case Else
                MessageBox.Show("Invalid node type selected. Please select a server or database node to create a snapshot", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select
    End Sub
#End Region

#Region "Code history"
    ''' <summary>
    ''' Handles clicks on the XMLEventData column only. RowIndex -1 is the header row. The event's
    ''' XML is fetched by EventID through zzCodeHistory.EventData_Get and shown in a non-modal
    ''' viewer, so several can be open at once.
    ''' </summary>
    Private Sub gvHistory_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gvHistory.CellContentClick


        If e.ColumnIndex = XMLEventData.Index And e.RowIndex > -1 Then
            Dim frmXMLDataViewer As New XMLDataViewer

            Dim EventID As Integer = gvHistory.Rows(e.RowIndex).DataBoundItem("EventID")
            Dim cn As SqlConnection = SqlTree1.GetDDLConnection
            Dim cmd As New SqlCommand("zzCodeHistory.EventData_Get", cn)
            Dim XMLData As String
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("@EventID", EventID)
            cmd.CommandTimeout = My.Settings.CommandTimeOut
            ' Using closes and disposes the connection once the scalar has been read, even if the
            ' query throws.
            Using cn
                cn.Open()
                XMLData = cmd.ExecuteScalar
            End Using


            frmXMLDataViewer.XMLData = XMLData
            frmXMLDataViewer.Show()
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking one of these columns narrows the current filter to that cell's value,
    ''' keeping its other criteria. Each branch resets to page 1, because the narrower result may
    ''' have fewer pages than the current page number.
    ''' </summary>
    Private Sub gvHistory_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gvHistory.CellDoubleClick
        If e.RowIndex > -1 Then
            If e.ColumnIndex = ObjectName.Index Then
                filter.Objects.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("ObjectName"))
                filter.PageNumber = 1
                showHistory()
            End If
            If e.ColumnIndex = SchemaName.Index Then
                filter.Schemas.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("SchemaName"))
                filter.PageNumber = 1
                showHistory()
            End If
            If e.ColumnIndex = ObjectType.Index Then
                filter.ObjectTypes.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("ObjectType"))
                filter.PageNumber = 1
                showHistory()
            End If
            If e.ColumnIndex = EventType.Index Then
                filter.EventTypes.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("EventType"))
                filter.PageNumber = 1
                showHistory()
            End If
            If e.ColumnIndex = LoginName.Index Then
                filter.Logins.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("LoginName"))
                filter.PageNumber = 1
                showHistory()
            End If
            If e.ColumnIndex = ServerName.Index Then
                filter.Servers.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("ServerName"))
                filter.PageNumber = 1
                showHistory()
            End If
            If e.ColumnIndex = DatabaseName.Index Then
                filter.Databases.SetSingleValue(gvHistory.Rows(e.RowIndex).DataBoundItem("DatabaseName"))
                filter.PageNumber = 1
                showHistory()
            End If



        End If
    End Sub

    ''' <summary>
    ''' A right-click selects only the clicked row, then shows the menu at the click point. e.X and
    ''' e.Y are relative to the cell, so they are added to the cell's rectangle. A cell at Left 120,
    ''' Top 40 clicked at 5,7 opens the menu at 125,47 in grid coordinates.
    ''' </summary>
    Private Sub gvHistory_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gvHistory.CellMouseClick
        If e.RowIndex >= 0 And e.Button = Windows.Forms.MouseButtons.Right Then
            gvHistory.ClearSelection()
            gvHistory.Rows(e.RowIndex).Selected = True
            Dim cellR As Rectangle = gvHistory.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)

            Dim ObjectType As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("ObjectType")
            ' Live comparison is offered only for these four object types. Every other type hides
            ' the menu item.
            Select Case ObjectType
                Case "PROCEDURE", "FUNCTION", "TABLE", "VIEW"
                    CompareLiveToolStripMenuItem.Visible = True
                Case Else
                    CompareLiveToolStripMenuItem.Visible = False
            End Select

            ctxCopy.Show(sender, cellR.Left + e.X, cellR.Top + e.Y)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It is attached with AddHandler in showHistory, because a new
    ''' worker is created for every query.
    ''' </summary>
    Private Sub bwDDLHistory_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        runShowHistory()
    End Sub

    Private Sub gvHistory_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gvHistory.SelectionChanged
        showHistoryDDL()
    End Sub

    ''' <summary>
    ''' Loads the selected event's command into the first pane. This is skipped while the grid is
    ''' being rebound, when more or fewer than one row is selected, or when the tree node has no
    ''' supported history database. The title is server.database[.schema].object, then a line "EVENT
    ''' | login | yyyy-MM-dd HH:mm". An example is "S.D.dbo.P" over "ALTER_PROCEDURE | L |
    ''' &lt;date&gt;".
    ''' </summary>
    Private Sub showHistoryDDL()
        If Not IgnoreHistorySelectionChangedEvent Then
            If gvHistory.SelectedRows.Count = 1 Then
                If SqlTree1.SelectedNode.HasSupportedCodeHistoryDB Then
                    Dim EventID As Integer = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("EventID")
                    Dim EventDate As Date = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("EventDate")
                    Dim ObjectName As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("ObjectName")
                    Dim SchemaName As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("SchemaName")
                    Dim LoginName As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("LoginName")
                    Dim DatabaseName As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("DatabaseName")
                    Dim ServerName As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("ServerName")
                    Dim EventType As String = DirectCast(gvHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("EventType")

                    Dim TSQL As String
                    ' Rows with no schema name leave that part out, so no empty ".." appears in
                    ' the title.
                    If SchemaName Is Nothing OrElse SchemaName.Length = 0 Then
                        TSQL = ServerName & "." & DatabaseName & "." & ObjectName
                    Else
                        TSQL = ServerName & "." & DatabaseName & "." & SchemaName & "." & ObjectName
                    End If
                    Dim FullLabel As String = TSQL & vbCrLf & EventType & " | " & LoginName & " | " & EventDate.ToString("yyyy-MM-dd HH:mm")
                    SetCode1(GetCommandForEvent(EventID), historyImage, FullLabel)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on the UI thread after runShowHistory finishes. A stored error is shown once and then
    ''' cleared. The first row's NextPage flag enables Next and Last. Binding happens with the
    ''' selection handler muted, so loading the grid does not replace the code pane. The toolbar and
    ''' page controls are then restored for filter.PageNumber.
    ''' </summary>
    Private Sub bwDDLHistory_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If historyError IsNot Nothing Then
            MessageBox.Show(historyError.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            historyError = Nothing
        End If
        ' AndAlso keeps Rows(0) from being read on an empty table, including the empty table left
        ' after an error. In that case Next and Last are disabled.
        If dtHistory.Rows.Count > 0 AndAlso dtHistory.Rows.Item(0).Item("NextPage") = True Then
            tsbNext.Enabled = True
            tsbMoveLast.Enabled = True
        Else
            tsbNext.Enabled = False
            tsbMoveLast.Enabled = False
        End If
        gvHistory.AutoGenerateColumns = False
        IgnoreHistorySelectionChangedEvent = True
        gvHistory.DataSource = dtHistory
        IgnoreHistorySelectionChangedEvent = False
        gvHistory.ClearSelection()
        picDDLHistoryWait.Visible = False
        gvHistory.Visible = True
        tsHistory.Enabled = True
        tslPageNumber.Text = String.Format("Page {0}", filter.PageNumber)
        tsbPrevious.Enabled = filter.PageNumber > 1
        tsbFirst.Enabled = filter.PageNumber > 1
        gvHistory.AutoResizeColumns()
    End Sub
    ''' <summary>
    ''' "ALL" maps to Integer.MaxValue, so one page holds every row. Any other text is converted
    ''' implicitly, so "100" returns 100.
    ''' </summary>
    Private Function selectedPageSize() As Integer
        If tscPageSize.Text = "ALL" Then
            Return Integer.MaxValue
        Else
            Return tscPageSize.Text
        End If
    End Function
    ''' <summary>
    ''' Previous is enabled at once, because after this step the page number is at least 2.
    ''' </summary>
    Private Sub tsbNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNext.Click
        filter.PageNumber += 1
        tsbPrevious.Enabled = True
        showHistory()
    End Sub

    ''' <summary>
    ''' Clamps the page at 1. Page 5 goes to 4, and any value of 2 or less, including the -1 set by
    ''' Move Last, goes to 1.
    ''' </summary>
    Private Sub tsbPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPrevious.Click
        If filter.PageNumber > 2 Then
            filter.PageNumber -= 1
        Else
            filter.PageNumber = 1

        End If
        showHistory()
    End Sub

    Private Sub tsbFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFirst.Click
        filter.PageNumber = 1
        showHistory()
    End Sub
    ''' <summary>
    ''' Hands -1 to the filter in place of a page number, and filter.GetHistory decides which rows
    ''' that returns.
    ''' </summary>
    Private Sub tsbMoveLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbMoveLast.Click
        filter.PageNumber = -1
        showHistory()
    End Sub

    ''' <summary>
    ''' filter is Nothing until a node is chosen, and this event also fires from setDefaultPageSize
    ''' during Load. The page resets to 1 because the old page number may not exist at the new size.
    ''' </summary>
    Private Sub tscPageSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tscPageSize.SelectedIndexChanged
        If filter IsNot Nothing Then
            filter.PageNumber = 1
            filter.PageSize = selectedPageSize()
            showHistory()
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Only snapshot-database nodes produce output here, and every other node type returns without
    ''' changing the view.
    ''' </summary>
    Private Sub showSnapshotText()
        Dim Node As SQLTreeNode = SqlTree1.SelectedNode
        Select Case Node.NodeType
            Case SQLTreeNode.NodeTypes.DDLSnapshotDatabase
                snapshotStats()
            Case Else
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Clears the report's data sources before adding the two named ones, so repeated selections do
    ''' not stack duplicates. The names "SnapshotStats" and "SnapshotInfo" must match the data set
    ''' names in the local report definition. Both tables are read for the node's SnapshotID over
    ''' its DDL connection, before the report is refreshed and shown.
    ''' </summary>
    Private Sub snapshotStats()

        Dim SnapshotNode As SQLTreeNode = SqlTree1.SelectedNode
        Select Case SnapshotNode.NodeType
            Case SQLTreeNode.NodeTypes.DDLSnapshotDatabase
                ReportViewer1.LocalReport.DataSources.Clear()
                ReportViewer1.LocalReport.DataSources.Add(New ReportDataSource("SnapshotStats", Common.getSnapshotStatsDT(SnapshotNode.SnapshotID, SnapshotNode.GetDDLConnectionString)))
                ReportViewer1.LocalReport.DataSources.Add(New ReportDataSource("SnapshotInfo", Common.getSnapshotInfoDT(SnapshotNode.SnapshotID, SnapshotNode.GetDDLConnectionString)))
                ReportViewer1.LocalReport.EnableHyperlinks = True

                ReportViewer1.RefreshReport()
                setViewReport()

        End Select

    End Sub

    ''' <summary>
    ''' Shows only the report. Both split second panels are collapsed, and the code pane, title and
    ''' logo are hidden.
    ''' </summary>
    Private Sub setViewReport()
        ReportViewer1.Visible = True
        WebBrowser1.Visible = False
        SplitHistory.Panel2Collapsed = True
        SplitCode.Panel2Collapsed = True
        lblTSQL.Visible = False
        txtCode1.Visible = False
        pnlRedGate.Visible = False
        picLogo.Visible = False

    End Sub

    ''' <summary>
    ''' Shows WebBrowser1 together with pnlRedGate and hides the report and the code pane. The
    ''' second panels are collapsed as in setViewReport.
    ''' </summary>
    Private Sub setViewRedGate()
        WebBrowser1.Visible = True
        SplitHistory.Panel2Collapsed = True
        SplitCode.Panel2Collapsed = True
        lblTSQL.Visible = False
        txtCode1.Visible = False
        ReportViewer1.Visible = False
        pnlRedGate.Visible = True
        picLogo.Visible = False

    End Sub

    Private Sub gvSnapshotHistory_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gvSnapshotHistory.SelectionChanged
        showSnapshotDDL()
    End Sub

    ''' <summary>
    ''' Shows the DDL of the selected snapshot row in the first pane, unless the grid is being
    ''' rebound or the selection is not one row. The DDL is looked up by the row's DDLRef. The
    ''' title's object path comes from the tree node rather than the row, for example "S.D.dbo.T"
    ''' over "SNAPSHOT | Nightly | &lt;date&gt;".
    ''' </summary>
    Private Sub showSnapshotDDL()
        If Not IgnoreSnapshotHistorySelectionChangedEvent Then
            If gvSnapshotHistory.SelectedRows.Count = 1 Then
                Dim SnapshotNode As SQLTreeNode = SqlTree1.SelectedNode
                Dim DDLRef As Integer = DirectCast(gvSnapshotHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("DDLRef")
                Dim SnapshotName As String = DirectCast(gvSnapshotHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("SnapshotName")
                Dim SnapshotDate As Date = DirectCast(gvSnapshotHistory.SelectedRows(0).DataBoundItem, System.Data.DataRowView).Item("SnapshotDate")
                Dim TSQL As String
                Dim DBName As String
                Dim ServerName As String
                Dim TSQLLabel As String

                TSQL = getSnapshotDDL(DDLRef, SnapshotNode.GetDDLConnectionString)
                ServerName = SnapshotNode.GetServer.Name
                DBName = SnapshotNode.GetDatabase.Name
                If SnapshotNode.SchemaName Is Nothing OrElse SnapshotNode.SchemaName.Length = 0 Then
                    TSQLLabel = ServerName & "." & DBName & "." & SnapshotNode.ObjectName
                Else
                    TSQLLabel = ServerName & "." & DBName & "." & SnapshotNode.SchemaName & "." & SnapshotNode.ObjectName
                End If

                Dim FullLabel As String = TSQLLabel & vbCrLf & "SNAPSHOT | " & SnapshotName & " | " & SnapshotDate.ToString("yyyy-MM-dd HH:mm")
                SetCode1(TSQL, snapshotImage, FullLabel)
            End If
        End If
    End Sub

#Region "Start and code panes"
    ''' <summary>
    ''' setDefaultPageSize runs while filter is still Nothing, so its selection change does not
    ''' query anything. Both panes start empty, with the second one collapsed. Each saved connection
    ''' is decrypted and added separately, so one failing entry is reported and skipped without
    ''' stopping the rest. The version check runs last, in the background.
    ''' </summary>
    Private Sub DDLHistoryTool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setDefaultPageSize()
        txtCode1.ShowLineNumbers = My.Settings.LineNumbers
        txtCode2.ShowLineNumbers = My.Settings.LineNumbers
        SetCode2("", Nothing, "")
        SplitCode.Panel2Collapsed = True
        tsbClearClipboard.Enabled = False
        SetCode1("", Nothing, "")
        setViewNormal(False)
        ' Connections is Nothing when no list has been saved yet.
        If My.Settings.Connections IsNot Nothing Then
            For Each protectedConnection As String In My.Settings.Connections
                Try
                    SqlTree1.AddConnection(DataProtection.UnprotectString(protectedConnection, Security.Cryptography.DataProtectionScope.CurrentUser))
                Catch ex As Exception
                    MessageBox.Show("Unable to restore a saved connection: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next
        End If
        bwVersionCheck.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Puts code into the first pane, with the image and title shown above it.
    ''' </summary>
    Private Sub SetCode1(ByVal text As String, ByVal image As Image, ByVal label As String)
        txtCode1.Text = text
        lblTSQL.Image = image
        lblTSQL.Text = label
    End Sub

    ''' <summary>
    ''' Puts code into the second pane, the one compared against the first.
    ''' </summary>
    Private Sub SetCode2(ByVal text As String, ByVal image As Image, ByVal label As String)
        ' Empty text always shows the "<Empty>" placeholder title with no image, whatever image
        ' and label were passed.
        txtCode2.Text = text
        If text.Length = 0 Then
            lblClipboard.Image = Nothing
            lblClipboard.Text = "T-SQL Clipboard" & vbCrLf & "<Empty>"
        Else
            lblClipboard.Image = image
            lblClipboard.Text = label
        End If
    End Sub

    Private Sub txtCode1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode1.TextChanged
        ' Sending to the clipboard and opening the code externally need code in the first pane.
        ' Comparing needs code in both panes.
        tsbClipboard.Enabled = txtCode1.Text.Length > 0
        tsbSSMS.Enabled = txtCode1.Text.Length > 0
        tsbDiffMerge.Enabled = txtCode1.Text.Length > 0 And txtCode2.Text.Length > 0
        ' The logo is changed only while the pane is visible, so report and pnlRedGate views keep
        ' it hidden.
        If txtCode1.Visible Then picLogo.Visible = txtCode1.Text.Length = 0
    End Sub

    Private Sub txtCode2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode2.TextChanged
        tsbDiffMerge.Enabled = txtCode1.Text.Length > 0 And txtCode2.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Selects the page size from the settings, adding it to the list when it is not one of its
    ''' sizes.
    ''' </summary>
    Private Sub setDefaultPageSize()
        ' A size from the settings that is not in the list is inserted just before the last entry,
        ' so that entry stays last. Selecting the size fires tscPageSize_SelectedIndexChanged.
        Dim size As String = My.Settings.PageSize.ToString()
        If Not tscPageSize.Items.Contains(size) Then tscPageSize.Items.Insert(tscPageSize.Items.Count - 1, size)
        tscPageSize.SelectedItem = size
    End Sub
#End Region

#Region "History of the selected node"
    ''' <summary>
    ''' Starts a new filter for the node: its server, and its database, object types, schema and
    ''' object where it has them.
    ''' </summary>
    Private Sub showHistory(ByVal node As SQLTreeNode)
        ' Replaces any earlier filter, dropping choices made in the filter dialog, and always
        ' narrows to the node's server. Server nodes and database recycle-bin nodes skip the
        ' database, type, schema and object criteria. The recycle bin instead narrows to the
        ' DATABASE object type. Alphabet folders never narrow by object name, even when ObjectName
        ' is set.
        filter = New DDLCodeHistoryFilter(node.GetDDLConnectionString())
        filter.PageSize = selectedPageSize()
        filter.Servers.SetSingleValue(Common.EventServerName(node.GetServer()))
        If node.NodeType <> SQLTreeNode.NodeTypes.Server AndAlso Not node.IsDatabaseRecycleBin Then
            If node.DatabaseName IsNot Nothing Then filter.Databases.SetSingleValue(node.DatabaseName)
            If node.ObjectTypes.Count > 0 Then filter.ObjectTypes.SelectedItems = node.ObjectTypes
            If Not String.IsNullOrEmpty(node.SchemaName) Then filter.Schemas.SetSingleValue(node.SchemaName)
            If Not String.IsNullOrEmpty(node.ObjectName) AndAlso node.NodeType <> SQLTreeNode.NodeTypes.AlphabetFolder Then filter.Objects.SetSingleValue(node.ObjectName)
        End If
        If node.IsDatabaseRecycleBin Then filter.ObjectTypes.SetSingleValue("DATABASE")
        showHistory()
    End Sub

    ''' <summary>
    ''' Queries the current filter's page on bwDDLHistory; a query still running is aborted.
    ''' </summary>
    Private Sub showHistory()
        ' If a query is still running, its completion handler is detached before Abort, so the
        ' stale result is never bound. A new worker is then created for the new query. The grid is
        ' hidden and the toolbar disabled until bwDDLHistory_RunWorkerCompleted restores them.
        If filter Is Nothing Then Return
        If bwDDLHistory IsNot Nothing AndAlso bwDDLHistory.IsBusy Then
            RemoveHandler bwDDLHistory.RunWorkerCompleted, AddressOf bwDDLHistory_RunWorkerCompleted
            bwDDLHistory.Abort()
        End If
        bwDDLHistory = New AbortableBackgroundWorker()
        AddHandler bwDDLHistory.DoWork, AddressOf bwDDLHistory_DoWork
        AddHandler bwDDLHistory.RunWorkerCompleted, AddressOf bwDDLHistory_RunWorkerCompleted
        picDDLHistoryWait.Visible = True
        gvHistory.Visible = False
        tsHistory.Enabled = False
        bwDDLHistory.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and stores its result in dtHistory and historyError, which the
    ''' completion handler reads on the UI thread. On failure the grid gets an empty table and the
    ''' error is shown later. ThreadAbortException is left uncaught, so an abort from showHistory is
    ''' never reported as an error.
    ''' </summary>
    Private Sub runShowHistory()
        Try
            dtHistory = filter.GetHistory()
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            historyError = ex
            dtHistory = New System.Data.DataTable
        End Try
    End Sub

    ''' <summary>
    ''' Lists the snapshots that hold the selected object, newest first.
    ''' </summary>
    Private Sub showSnapshotHistory(ByVal node As SQLTreeNode)
        ' Only scriptable nodes below database level query the snapshot list. Other nodes, and
        ' failed queries, bind an empty table, so the grid is always cleared. A missing schema
        ' name is sent as "".
        Dim dt As New System.Data.DataTable
        If node.IsScriptableNode AndAlso node.NodeType <> SQLTreeNode.NodeTypes.Database AndAlso node.NodeType <> SQLTreeNode.NodeTypes.Server Then
            Try
                Common.FillTable(dt, node.GetDDLConnectionString(), "zzCodeHistory.SnapshotHistory_Get", CommandType.StoredProcedure,
                                 "@DatabaseName", node.DatabaseName, "@SchemaName", If(node.SchemaName, ""), "@ObjectName", node.ObjectName, "@ObjectType", node.PrimaryObjectType)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        ' Binding happens with the selection handler muted, then the selection is cleared, so no
        ' snapshot DDL loads until the user picks a row.
        gvSnapshotHistory.AutoGenerateColumns = False
        IgnoreSnapshotHistorySelectionChangedEvent = True
        gvSnapshotHistory.DataSource = dt
        IgnoreSnapshotHistorySelectionChangedEvent = False
        gvSnapshotHistory.ClearSelection()
    End Sub

    ''' <summary>
    ''' The DDL stored for a snapshot object node.
    ''' </summary>
    Private Function getSnapshotDDL(ByVal node As SQLTreeNode) As String
        ' Uses the node's DDLID as the reference passed to the overload below.
        Return getSnapshotDDL(node.DDLID, node.GetDDLConnectionString())
    End Function

    ''' <summary>
    ''' Delegates to Common.GetSnapshotDDL, which reads the DDL for this reference over the given
    ''' connection string.
    ''' </summary>
    Private Function getSnapshotDDL(ByVal ddlRef As Integer, ByVal connectionString As String) As String
        Return Common.GetSnapshotDDL(ddlRef, connectionString)
    End Function
#End Region
End Class
