' Handles tree selection and the form's compare and export actions for database DDL. Selecting a
' node in SqlTree1 clears the code pane and loads history where the node supports it. It then
' fills the first pane with a live script, snapshot DDL or a recycle-bin event, and enables the
' snapshot, export and filter buttons to match. A quick compare either exports both sides into a
' timestamped temp folder and passes them to diffMerge, or builds a command line for an external
' compare executable and shows its HTML report in WebBrowser1. exportDB and exportSnapshotDB run
' exports on the thread pool behind a Progress window, whose errors and cancellation come back as
' exceptions.
Imports System.Text
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient
Imports System.Diagnostics.Process
Imports System.Data
Imports System.Threading
Imports Microsoft.Reporting.WinForms
Imports Microsoft.Win32
Partial Public Class DDLHistoryTool
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Switches back to the code view from the report view. Panel2 of SplitCode is only ever
    ''' expanded here, when txtCode2 already holds text, and is never collapsed. The logo is shown
    ''' only while txtCode1 is empty at the moment of the call.
    ''' </summary>
    Private Sub setViewNormal(ByVal historyVisible As Boolean)
        Me.ReportViewer1.Visible = False
        Me.WebBrowser1.Visible = False
        Me.txtCode1.Visible = True
        lblTSQL.Visible = True
        If Me.txtCode2.Text.Length > 0 Then Me.SplitCode.Panel2Collapsed = False
        Me.SplitHistory.Panel2Collapsed = Not (historyVisible)
        Me.pnlRedGate.Visible = False
        Me.picLogo.Visible = Me.txtCode1.Text.Length = 0

    End Sub

    ''' <summary>
    ''' Several independent If blocks follow the reset, and each can call SetCode1. A node that
    ''' matches more than one block is therefore set again by the later block. The button states are
    ''' then worked out from the node type, the code-history support and recycle-bin membership.
    ''' </summary>
    Private Sub SqlTree1_AfterSelect(ByVal node As SQLTreeNode) Handles SqlTree1.AfterSelect
        Dim srvName As String
        Dim dbName As String
        Dim objectName As String
        Dim db As Database
        Dim snapshotdb As SQLTreeNode
        Dim snapshotcodeTitle As String
        Dim snapshotCode As String

        Me.SetCode1("", Nothing, "")
        ' History panels are shown or hidden before any code is loaded, so the view mode is set
        ' even when scripting below fails.
        setViewNormal(node.NodeSupportsCodeHistory)
        If node.NodeSupportsCodeHistory Then
            showHistory(node)
            showSnapshotHistory(node)

        End If

        Me.SetCode1("", Nothing, "")
        ' Only scriptable nodes below database level get a live script; database and server nodes
        ' are excluded. For example, server SRV, database Sales, schema dbo and object Orders give
        ' the title "SRV.Sales.dbo.Orders" with "LIVE" on the next line. With an empty schema the
        ' title is "SRV.Sales.Orders".
        If node.IsScriptableNode And node.NodeType <> SQLTreeNode.NodeTypes.Database And node.NodeType <> SQLTreeNode.NodeTypes.Server Then
            If Not (node.Tag Is Nothing) Then
                Dim code As String
                Try
                    srvName = node.GetServer().Name
                    db = node.GetDatabase()
                    dbName = db.Name
                    If node.SchemaName.Length = 0 Then
                        objectName = srvName & "." & dbName & "." & node.ObjectName
                    Else
                        objectName = srvName & "." & dbName & "." & node.SchemaName & "." & node.ObjectName
                    End If

                    ' If scripting throws, the message box reports it and the pane stays as
                    ' cleared by the call above.
                    code = Common.GetScript(node.Tag)
                    Me.SetCode1(code, currentImage, objectName & vbNewLine & "LIVE")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Generate Script Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
        If node.IsSnapshotNode Then
            If Not (node.Tag Is Nothing) Then
                ' The snapshot title uses the source database name recorded on the snapshot
                ' database node, not the snapshot database's own name. That own name appears on
                ' the second line, followed by the snapshot date in yyyy-MM-dd HH:mm form.
                snapshotCode = getSnapshotDDL(node)
                snapshotdb = node.GetDDLSnapshotDatabaseNode
                If node.SchemaName.Length = 0 Then
                    snapshotcodeTitle = node.GetServer.Name & "." & snapshotdb.DDLSnapshotSourceDatabaseName & "." & node.ObjectName & vbNewLine & "SNAPSHOT | " & snapshotdb.DatabaseName & " | " & snapshotdb.DDLSnapshotDate.ToString("yyyy-MM-dd HH:mm")
                Else
                    snapshotcodeTitle = node.GetServer.Name & "." & snapshotdb.DDLSnapshotSourceDatabaseName & "." & node.SchemaName & "." & node.ObjectName & vbNewLine & "SNAPSHOT | " & snapshotdb.DatabaseName & " | " & snapshotdb.DDLSnapshotDate.ToString("yyyy-MM-dd HH:mm")
                End If
                Me.SetCode1(snapshotCode, snapshotImage, snapshotcodeTitle)
            End If
        End If
        ' Recycle-bin entries are non-live nodes that have a positive DDLID; their text comes from
        ' the stored event. An empty object name yields just "SRV.Sales". An object without a
        ' schema yields "SRV.Sales.Orders", and one with schema dbo yields "SRV.Sales.dbo.Orders".
        If Not node.IsLiveObject AndAlso node.DDLID > 0 Then
            objectName = node.GetServer.Name & "." & node.DatabaseName & If(node.ObjectName.Length = 0, "", "." & If(node.SchemaName.Length = 0, "", node.SchemaName & ".") & node.ObjectName)
            Me.SetCode1(GetCommandForEvent(node.DDLID), historyImage, objectName & vbNewLine & "RECYCLE BIN")
        End If
        ' Snapshots can be taken only of database nodes in a database with supported code history,
        ' and never from under the database recycle bin.
        If node.HasSupportedCodeHistoryDB And node.NodeType = SQLTreeNode.NodeTypes.Database And node.IsChildOfDatabaseRecycleBin = False Then
            Me.tsbDDLSnapshot.Enabled = True
        Else
            Me.tsbDDLSnapshot.Enabled = False
        End If

        ' Export applies to both live database nodes and snapshot database nodes, as long as they
        ' are outside the recycle bin.
        If (node.NodeType = SQLTreeNode.NodeTypes.Database Or node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotDatabase) And node.IsChildOfDatabaseRecycleBin = False Then
            Me.tsbExport.Enabled = True
        Else
            Me.tsbExport.Enabled = False
        End If

        ' Filtering is off for databases without supported history, for snapshot nodes and for the
        ' two snapshot folder node types; every other node enables it.
        If node.HasSupportedCodeHistoryDB = False OrElse node.IsSnapshotNode = True Then
            Me.tsbFilter.Enabled = False
        ElseIf node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotFolder OrElse node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotDatabaseFolder Then
            Me.tsbFilter.Enabled = False
        Else
            Me.tsbFilter.Enabled = True
        End If

        If node.NodeType = SQLTreeNode.NodeTypes.DDLSnapshotDatabase Then
            showSnapshotText()
        End If


    End Sub

    ''' <summary>
    ''' The image marks the second side as a snapshot or live code. After setClipboard, txtCode1 and
    ''' txtCode2 are compared as exact strings. Equal text only shows a message; different text
    ''' launches diffMerge when AutoLaunchDiffMerge is set.
    ''' </summary>
    Private Sub SqlTree1_QuickCompare(ByVal text As String, ByVal label As String, ByVal isSnapshot As Boolean) Handles SqlTree1.QuickCompare
        Dim setTreeImage As Image
        If isSnapshot Then
            setTreeImage = snapshotImage
        Else
            setTreeImage = currentImage
        End If
        setClipboard(text, label, setTreeImage)
        If Me.txtCode1.Text = Me.txtCode2.Text Then
            MessageBox.Show("The DDL code is the same in both databases.", "Quick Compare", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf My.Settings.AutoLaunchDiffMerge = True Then
            Me.diffMerge()
        End If
    End Sub


    ''' <summary>
    ''' The RedGate compare type goes to the external executable; any other type falls through to
    ''' the export-and-diff path.
    ''' </summary>
    Private Sub SqlTree1_QuickCompareDB(ByVal compareDB As Microsoft.SqlServer.Management.Smo.Database, ByVal snapshotDB As Common.DDLSnapshotDB, ByVal qcType As SQLTree.QuickCompareType) Handles SqlTree1.QuickCompareDB
        Select Case qcType
            Case SQLTree.QuickCompareType.RedGate
                redGateQuickCompare(compareDB, snapshotDB)
            Case Else
                standardQuickCompare(compareDB, snapshotDB)
        End Select
    End Sub

    ''' <summary>
    ''' Side one is always the selected node and side two is compareDB, or snapshotDB when compareDB
    ''' is Nothing. Both sides are exported synchronously into one folder under the app temp path,
    ''' named by the current time in yyyyMMddHHmmss form, and the two folders are then diffed.
    ''' </summary>
    Private Sub standardQuickCompare(ByVal compareDB As Microsoft.SqlServer.Management.Smo.Database, ByVal snapshotDB As Common.DDLSnapshotDB)
        Dim node As SQLTreeNode = SqlTree1.SelectedNode
        Dim pathDB1 As String
        Dim pathDB2 As String
        Dim exportRoot As String = Path.Combine(Common.GetAppTempStoragePath(), Now.ToString("yyyyMMddHHmmss"))
        Try
            ' Snapshots count as the same database when their SnapshotIDs match. Live databases
            ' are checked with Is, which is reference equality on the two Database objects.
            If node.IsSnapshotNode Then
                If Not snapshotDB Is Nothing AndAlso node.SnapshotID = snapshotDB.SnapshotID Then
                    MessageBox.Show("Nothing to compare - same database", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                ' The "Snapshot_" prefix keeps snapshot folders apart from live ones. A live
                ' folder is server and database joined by an underscore, e.g. "SRV_Sales", passed
                ' through CleanFileName.
                pathDB1 = Path.Combine(exportRoot, "Snapshot_" & Common.CleanFileName(node.DatabaseName))
                exportSnapshotDB(node.SnapshotID, node.GetDDLConnectionString, pathDB1, node.DatabaseName, False)
            Else
                Dim db As Database = node.GetDatabase
                If db Is compareDB Then
                    MessageBox.Show("Nothing to compare - same database", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                pathDB1 = Path.Combine(exportRoot, Common.CleanFileName(db.Parent.Name & "_" & db.Name))
                exportDB(db, pathDB1, New ExportOptions(), False)
            End If
            If compareDB Is Nothing Then
                pathDB2 = Path.Combine(exportRoot, "Snapshot_" & Common.CleanFileName(snapshotDB.SnapshotName))
                exportSnapshotDB(snapshotDB.SnapshotID, snapshotDB.DDLConnectionString, pathDB2, snapshotDB.SnapshotName, False)
            Else
                pathDB2 = Path.Combine(exportRoot, Common.CleanFileName(compareDB.Parent.Name & "_" & compareDB.Name))
                exportDB(compareDB, pathDB2, New ExportOptions(), False)
            End If
            diffMerge(pathDB1, pathDB2)

        Catch ex As Exception When ex.Message = "Cancelled"
            MessageBox.Show("Cancelled", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Before comparing, checks that the configured executable exists and offers to open Settings
    ''' on the Tools tab. The path is read again after the dialog because the user may have changed
    ''' it. If it is still missing, the method returns without a message.
    ''' </summary>
    Private Sub redGateQuickCompare(ByVal compareDB As Microsoft.SqlServer.Management.Smo.Database, ByVal snapshotDB As Common.DDLSnapshotDB)
        Dim rgPath As String = Common.RedgateSQLComparePath
        If System.IO.File.Exists(rgPath) = False Then
            Dim resp = MessageBox.Show("It appears that the SQL Compare application isn't installed or the path isn't configured correctly.  Would you like to configure this now?", "Configure SQL Compare", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If resp = Windows.Forms.DialogResult.Yes Then
                Using f As New Settings
                    f.SelectedTab = Settings.SettingsTabs.Tools
                    f.ShowDialog()
                End Using
            End If
        End If
        rgPath = Common.RedgateSQLComparePath
        If System.IO.File.Exists(rgPath) = False Then Return
        ' Collects the command-line arguments. Each one starts with a space and has its value
        ' wrapped in double quotes.
        Dim sb As New Text.StringBuilder

        Dim rootPath As String
        Dim filePrefix As String
        Dim projectFilePath As String
        Dim htmlReportFilePath As String
        Dim sqlSyncFilePath As String
        Dim Node As SQLTreeNode



        Node = SqlTree1.SelectedNode

        rootPath = Path.Combine(Common.GetAppTempStoragePath(), Now.ToString("yyyyMMddHHmmss"))
        Dim exportPath As String
        Try
        ' A snapshot side is exported to a folder and passed as a scripts source. A live side is
        ' passed as server and database names instead of being exported.
        If Node.IsSnapshotNode Then
            If Not snapshotDB Is Nothing AndAlso Node.SnapshotID = snapshotDB.SnapshotID Then
                MessageBox.Show("Nothing to compare - same database", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            exportPath = Path.Combine(rootPath, "Snapshot_" & Common.CleanFileName(Node.DatabaseName))
            exportSnapshotDB(Node.SnapshotID, Node.GetDDLConnectionString, exportPath, Node.DatabaseName, False)
            sb.AppendFormat(" /Scripts1:""{0}""", exportPath)
        Else
            Dim srv As Server = Node.GetServer
            ' The node's context connection string is parsed here so that a user name and password
            ' are added only when integrated security is off.
            Dim csb As New SqlConnectionStringBuilder(Node.GetContextConnectionString)
            sb.AppendFormat(" /Server1:""{0}""", srv.Name)
            If csb.IntegratedSecurity = False Then
                sb.AppendFormat(" /UserName1:""{0}""", csb.UserID)
                sb.AppendFormat(" /Password1:""{0}""", csb.Password)
            End If
            sb.AppendFormat(" /Database1:""{0}""", Node.DatabaseName)
        End If

        ' Side two mirrors side one. compareDB is read through its server's connection context;
        ' otherwise the snapshot is exported under the same root folder.
        If Not compareDB Is Nothing Then
            Dim csb As New SqlConnectionStringBuilder(compareDB.Parent.ConnectionContext.ConnectionString)
            sb.AppendFormat(" /Server2:""{0}""", compareDB.Parent.Name)
            If csb.IntegratedSecurity = False Then
                sb.AppendFormat(" /UserName2:""{0}""", csb.UserID)
                sb.AppendFormat(" /Password2:""{0}""", csb.Password)
            End If
            sb.AppendFormat(" /Database2:""{0}""", compareDB.Name)
        Else
            exportPath = Path.Combine(rootPath, "Snapshot_" & Common.CleanFileName(snapshotDB.SnapshotName))
            exportSnapshotDB(snapshotDB.SnapshotID, snapshotDB.DDLConnectionString, exportPath, snapshotDB.SnapshotName, False)
            sb.AppendFormat(" /Scripts2:""{0}""", exportPath)
        End If

        ' The prefix is the timestamp plus the first six hex characters of a dash-free GUID, so
        ' two runs in the same second still get distinct names. The project, report and sync
        ' script share this prefix and sit directly in the app temp path, not in rootPath.
        filePrefix = Now.ToString("yyyyMMddHHmmss") & Guid.NewGuid.ToString.Replace("-", "").Substring(0, 6)
        projectFilePath = Path.Combine(Common.GetAppTempStoragePath(), filePrefix) & ".scp"
        htmlReportFilePath = Path.Combine(Common.GetAppTempStoragePath(), filePrefix) & ".html"
        sqlSyncFilePath = Path.Combine(Common.GetAppTempStoragePath(), filePrefix) & ".sql"

        sb.AppendFormat(" /Report:""{0}""", htmlReportFilePath)
        sb.Append(" /ReportType:""Interactive""")
        sb.AppendFormat(" /OutputProject:""{0}""", projectFilePath)
        sb.AppendFormat(" /ScriptFile:""{0}""", sqlSyncFilePath)
        sb.Append(" /include:identical")      'include identical objects in the report

            Dim proc As Process
            ' Start here is Process.Start, through the imported Process type.
            proc = Start(Common.RedgateSQLComparePath, sb.ToString)
            ' WaitForExit blocks this UI thread until the tool ends; ExitCode is read only after
            ' that.
            proc.WaitForExit()

            ' Exit code 0 continues. Every listed code and any other nonzero value throws, and the
            ' catch at the end of the method shows the message. Unlisted codes carry their number
            ' in the text.
            Select Case proc.ExitCode
                Case 0 'Normal completion.
                Case 1
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 1, General error code")

                Case 3
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 3, Illegal argument duplication. Some arguments may not appear more than once in a command-line. If such arguments appear more than once this exit code will be returned. ")

                Case 8
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 8, Unsatisfied argument dependency or violated exclusion when user runs command line. E.g. /arg2 depends on /arg1 but you have specified /arg2 without specifying /arg1, or alternatively /arg2 cannot be used with /arg1 but you have tried to use them both. ")

                Case 32
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 32, Value out of range. Numeric value supplied for an argument that is outside the range of valid values for that argument. ")

                Case 33
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 33 - Value overflow. The magnitude of a value supplied for an argument is too large and causes an overflow. ")

                Case 34
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 34, Invalid value. The value supplied for an argument is invalid. ")

                Case 35
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 35, No / invalid software license or trial period has expired. ")

                Case 63
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 63, The databases being compared are identical with respect to any constraints on objects being compared. ")

                Case 64
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 64, General command-line usage error. ")

                Case 65
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 65, Data error. Some input data required by the tool is invalid or corrupt. ")

                Case 69
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 69, A resource or service required to run the tool is unavailable. ")

                Case 73
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 73, Failed to create report ")

                Case 74
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 74, IO error occurred. Generally returned if the program attempts to write to a file that already exists without the user having specified the /force option. ")

                Case 77
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 77, Action cannot be completed because the user does not have permission. ")

                Case 126
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 126, Execution failed because of an error. ")

                Case 130
                    Throw New Exception("Error running SQL Compare command line. Exit Code: 130, Execution stopped because Ctrl+Break.")

                Case Else
                    Throw New Exception("Error running SQL Compare command line. Exit Code:" & proc.ExitCode)

            End Select
            ' Only reached on exit code 0. The report is shown and the two paths are stored for
            ' the project and sync-script buttons below.
            Me.WebBrowser1.Navigate(htmlReportFilePath)
            setViewRedGate()
            redgateProject = projectFilePath
            redgateSyncScript = sqlSyncFilePath

        Catch ex As System.IO.FileNotFoundException
            MessageBox.Show("Unable to locate SQL Compare.  Please check that it's installed and the correct path is specified in the config.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub bttnOpenRedGateProject_Click(sender As Object, e As EventArgs) Handles bttnOpenRedGateProject.Click
        ' Opens the project file stored by the last successful compare through its shell
        ' association.
        Process.Start(redgateProject)
    End Sub

    Private Sub bttnSyncScript_Click(sender As Object, e As EventArgs) Handles bttnSyncScript.Click
        Using f As New CodeViewer
            ' Shows the sync script written by the last successful compare in a modal viewer.
            f.Code = System.IO.File.ReadAllText(redgateSyncScript)
            f.ShowDialog()
        End Using
    End Sub
    ''' <summary>
    ''' Proposes the default export path and a folder named from the database name and the current
    ''' timestamp. When the dialog returns OK, it exports the node with async True, so the Progress
    ''' window is non-modal. Snapshot nodes take the snapshot export; others use the dialog's
    ''' ExportOptions.
    ''' </summary>
    Private Sub tsbExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExport.Click
        Dim node As SQLTreeNode = SqlTree1.SelectedNode
        Using f As New ExportConfig
            f.ExportPath = Common.GetDefaultExportPath()
            f.ExportFolder = Common.CleanFileName(SqlTree1.SelectedNode.DatabaseName) & "_" & Now.ToString("yyyyMMddHHmmss")
            f.ShowDialog()
            If f.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim exportPath = IO.Path.Combine(f.ExportPath, f.ExportFolder)
                Dim db As Database = node.GetDatabase()
                If exportPath.Length > 0 Then
                    If node.IsSnapshotNode Then
                        exportSnapshotDB(node.SnapshotID, node.GetDDLConnectionString, exportPath, node.DatabaseName, True)
                    Else
                        exportDB(db, exportPath, f.ExportOptions, True)
                    End If

                End If
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Queues ExportSnapshotDDL.Export on the thread pool with the Progress form as its state. In
    ''' synchronous mode ShowDialog blocks until Progress closes. Errors are checked before
    ''' cancellation, so a failed export reports its first error rather than "Cancelled".
    ''' </summary>
    Private Sub exportSnapshotDB(ByVal snapshotID As Integer, ByVal connectionstring As String, ByVal path As String, ByVal snapshotName As String, ByVal async As Boolean)
        Dim export As New ExportSnapshotDDL(snapshotID, connectionstring, path)
        Dim p As New Progress
        p.Text = "Exporting Schema for snapshot '" & snapshotName & "'"
        ThreadPool.QueueUserWorkItem(AddressOf export.Export, p)
        If async = True Then
            p.Show()
        Else
            p.ShowDialog()
            p.Dispose()
        End If
        If p.Errors.Count > 0 Then Throw New Exception(p.Errors(0).Message)
        If p.DialogResult = Windows.Forms.DialogResult.Cancel Then Throw New Exception("Cancelled")
    End Sub
    ''' <summary>
    ''' Same pattern as exportSnapshotDB, built from the server's connection string, the database
    ''' name and the chosen options.
    ''' </summary>
    Private Sub exportDB(ByRef db As Database, ByVal path As String, ByVal options As ExportOptions, ByVal async As Boolean)
        Dim export As New ExportDDL(db.Parent.ConnectionContext.ConnectionString, db.Name, path, options)
        Dim p As New Progress
        p.Text = "Exporting Schema for '" & db.Name & "'"
        ThreadPool.QueueUserWorkItem(AddressOf export.Export, p)
        If async = True Then
            p.Show()
        Else
            p.ShowDialog()
            p.Dispose()
        End If
        If p.Errors.Count > 0 Then Throw New Exception(p.Errors(0).Message)
        If p.DialogResult = Windows.Forms.DialogResult.Cancel Then Throw New Exception("Cancelled")

    End Sub


    Private Sub ComparePreviousToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComparePreviousToolStripMenuItem.Click
        Dim eventID As Integer = CType(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView)("EventID"), Integer)
        Dim serverName As String = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView)("ServerName"))
        Dim dbName As String = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView)("DatabaseName"))
        Dim objectName As String = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView)("ObjectName"))
        Dim schemaName As String = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView)("SchemaName"))
        Dim cn As SqlConnection = SqlTree1.GetDDLConnection
        Dim cmd As New SqlCommand("zzCodeHistory.PreviousEvents_Get", cn)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.AddWithValue("@MaxEvents", 1)
        cmd.Parameters.AddWithValue("@EventID", eventID)
        cmd.CommandTimeout = My.Settings.CommandTimeOut
        ' Disposing the connection at the end of this block also releases the open reader.
        Using (cn)
            cn.Open()
            Dim r As SqlDataReader = cmd.ExecuteReader()
            If r.Read Then
                Dim code = GetCommandForEvent(CType(r("EventID"), Integer))
                Dim objectNameTitle As String
                If schemaName.Length = 0 Then
                    objectNameTitle = serverName & "." & dbName & "." & objectName & vbNewLine & r("EventType").ToString & " | " & r("LoginName").ToString & "  | " & CDate(r("EventDate")).ToString("yyyy-MM-dd HH:mm")
                Else
                    objectNameTitle = serverName & "." & dbName & "." & schemaName & "." & objectName & vbNewLine & r("EventType").ToString & " | " & r("LoginName").ToString & "  | " & CDate(r("EventDate")).ToString("yyyy-MM-dd HH:mm")
                End If
                setClipboard(code, objectNameTitle, historyImage)
                ' Unlike QuickCompare, identical text gives no message here; diffMerge runs only
                ' when the texts differ and auto-launch is on.
                If Me.txtCode1.Text <> Me.txtCode2.Text And My.Settings.AutoLaunchDiffMerge = True Then
                    Me.diffMerge()
                End If
            Else
                MessageBox.Show("Previous event not found", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Using
        ctxCopy.Hide()
    End Sub

    ''' <summary>
    ''' Rebuilds the submenu on every opening, and only when exactly one history row is selected.
    ''' Each item stores its EventID in Tag and calls compareToEvent on click.
    ''' </summary>
    Private Sub ComparePreviousToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComparePreviousToolStripMenuItem.DropDownOpening
        Me.ComparePreviousToolStripMenuItem.DropDownItems.Clear()
        If gvHistory.SelectedRows.Count = 1 Then
            Dim eventID As Integer = CType(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView)("EventID"), Integer)
            Dim cn As SqlConnection = SqlTree1.GetDDLConnection
            Dim cmd As New SqlCommand("zzCodeHistory.PreviousEvents_Get", cn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("@EventID", eventID)
            cmd.Parameters.AddWithValue("@MaxEvents", My.Settings.ComparePreviousMaxEvents)
            cmd.CommandTimeout = My.Settings.CommandTimeOut
            Using (cn)
                cn.Open()
                Dim r As SqlDataReader = cmd.ExecuteReader()
                While r.Read
                    Dim title = r("EventType").ToString & " | " & r("LoginName").ToString & "  | " & CDate(r("EventDate")).ToString("yyyy-MM-dd HH:mm")
                    Dim item As New ToolStripMenuItem(title)
                    item.Image = ImageList1.Images(0)
                    item.Tag = r("EventID")
                    AddHandler item.Click, AddressOf compareToEvent
                    ComparePreviousToolStripMenuItem.DropDownItems.Add(item)
                End While
            End Using
            ' With no rows only a placeholder is shown. When the row count reaches
            ' ComparePreviousMaxEvents, "..." is appended to hint that older events may exist. For
            ' example, a maximum of 10 with 10 rows read gives 10 items plus "...".
            If ComparePreviousToolStripMenuItem.DropDownItems.Count = 0 Then
                ComparePreviousToolStripMenuItem.DropDownItems.Add("<No Previous events found for this object>")
            ElseIf ComparePreviousToolStripMenuItem.DropDownItems.Count = My.Settings.ComparePreviousMaxEvents Then
                ComparePreviousToolStripMenuItem.DropDownItems.Add("...")
            End If
        End If


    End Sub

End Class
