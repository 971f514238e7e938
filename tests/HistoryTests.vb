Imports SQLCodeHistoryTool
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

''' <summary>
''' The code history database, event notifications and the DDL history grid.
''' </summary>
Public Class HistoryTests
    Private ReadOnly server As New TestServer()
    Private ReadOnly smoServer As Server

    ''' <summary>
    ''' The constructor gives each test a fresh server holding a Shop database with one procedure.
    ''' AutoLaunchDiffMerge is switched off after the reset and before any form is created. The SMO
    ''' Server object is built on a connection to the same test server so that the wizard and
    ''' dialogs see what server.Run created.
    ''' </summary>
    Public Sub New()
        AppSettings.Reset()
        AppSettings.AutoLaunchDiffMerge = False
        server.Run("CREATE DATABASE Shop")
        ' GetOrders is created before any event notification exists, so its CREATE is never
        ' recorded. That is why the GetOrders history later holds only ALTER_PROCEDURE rows and
        ' "Previous event not found" appears on its oldest row.
        server.Run("CREATE PROCEDURE dbo.GetOrders AS SELECT 1", "Shop")
        smoServer = New Server(New ServerConnection(New SqlConnection(server.ConnectionString())))
    End Sub

    ''' <summary>
    ''' Install passes only when clicking the wizard's create button shows exactly one message, the
    ''' success text. Tests that read history or set up notifications call it first.
    ''' </summary>
    Private Sub Install()
        Using wizard As New SetupWizard(smoServer)
            Assert.Equal({"Database created successfully"}, Answering(Sub() Click(wizard, "bttnCreateDatabase_Click")))
        End Using
    End Sub

    ''' <summary>
    ''' A dialog given Nothing for the database works at server level. An empty events array leaves
    ''' the dialog's own default event types, which are DDL_EVENTS at server level. Success here
    ''' means clicking OK shows no message at all.
    ''' </summary>
    Private Sub Notify(database As Database, ParamArray events As String())
        Using dialog As New EventNotificationSetup(smoServer, database)
            If events.Length > 0 Then dialog.EventTypes = New ArrayList(events)
            Assert.Empty(Answering(Sub() Click(dialog, "bttnOK_Click")))
        End Using
    End Sub

    ''' <summary>The main window with the server connected and the node at the path selected, its history loaded.</summary>
    Private Function ShowHistory(form As DDLHistoryTool, ParamArray path As String()) As DataGridView
        Dim tree = Field(Of SQLTree)(form, "SqlTree1")
        If Field(Of TreeView)(tree, "TreeView1").Nodes.Count = 0 Then tree.AddConnection(server.ConnectionString())
        SelectNode(tree, Expand(tree, {"127.0.0.1," & server.Port}.Concat(path).ToArray()))
        Return WaitForGrid(form)
    End Function

    ''' <summary>
    ''' The grid becoming visible is what this waits on, so call it again after every click that
    ''' reloads the history before reading rows.
    ''' </summary>
    Private Function WaitForGrid(form As DDLHistoryTool) As DataGridView
        Dim grid = Field(Of DataGridView)(form, "gvHistory")
        Pump(Function() grid.Visible)
        Return grid
    End Function

    ''' <summary>
    ''' Clearing first leaves exactly one selected row. Pump lets the selection handlers fill the
    ''' code panes and labels before the caller reads them.
    ''' </summary>
    Private Sub SelectRow(grid As DataGridView, row As Integer)
        grid.ClearSelection()
        grid.Rows(row).Selected = True
        Pump()
    End Sub

    ''' <summary>
    ''' Values are read from the bound DataRowView by column name, so they do not depend on column
    ''' order or on how the grid formats the cell.
    ''' </summary>
    Private Function Cell(grid As DataGridView, row As Integer, column As String) As Object
        Return CType(grid.Rows(row).DataBoundItem, DataRowView)(column)
    End Function

    Private Function Code(form As DDLHistoryTool, pane As String) As String
        Return Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, pane).Text
    End Function

    <Fact>
    Public Sub Install_PreviewsAndCreatesTheHistoryDatabaseOnce()
        Dim tree As New SQLTree()
        tree.AddConnection(server.ConnectionString())
        Dim serverNode = Expand(tree, "127.0.0.1," & server.Port)
        SelectNode(tree, serverNode)
        Dim dialogs As New List(Of Form)
        ' The callback guards against a form it has already seen, so each dialog is handled once
        ' and recorded in the order it first appeared.
        Dim shown = Answering(Sub() Click(tree, "mnuSetup_Click"), onDialog:=
            Sub(f)
                If dialogs.Contains(f) Then Return
                dialogs.Add(f)
                If TypeOf f Is CodeViewer Then
                    f.DialogResult = DialogResult.OK
                Else
                    ' The wizard's clicks are posted with BeginInvoke so they run from the form's
                    ' message queue once it is showing, not inside this callback.
                    f.BeginInvoke(New Action(
                        Sub()
                            Click(f, "bttnPreview_Click")
                            Click(f, "bttnCreateDatabase_Click")
                        End Sub))
                End If
            End Sub)
        Assert.Contains(shown, Function(t) t.Contains("CREATE DATABASE [zzCodeHistory]") AndAlso t.Contains("CREATE PROCEDURE zzCodeHistory.Version_Get"))
        Assert.Contains("Database created successfully", shown)
        ' The wizard and its preview are disposed, not left to the finalizer.
        Assert.Equal({"SetupWizard", "CodeViewer"}, dialogs.Select(Function(f) f.GetType().Name))
        Assert.All(dialogs, Sub(f) Assert.True(f.IsDisposed))
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ' A successful install updates the existing server node: version 1 is reported and a DDL
        ' Snapshots child appears.
        Assert.True(serverNode.HasSupportedCodeHistoryDB)
        Assert.Equal(1, serverNode.DatabaseVersion)
        Assert.Contains("DDL Snapshots", serverNode.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        ' A second install fails because zzCodeHistory already exists. The failure comes back as
        ' the single message, with the server error appended to the fixed prefix.
        Using wizard As New SetupWizard(smoServer)
            Assert.StartsWith("Error installing code history:Database 'zzCodeHistory' already exists", Answering(Sub() Click(wizard, "bttnCreateDatabase_Click")).Single())
        End Using
    End Sub

    <Fact>
    Public Sub EventNotifications_AreAddedChangedAndRemovedAtServerAndDatabaseLevel()
        Install()
        ' For the server the preview script reads ON SERVER, WITH FAN_IN, FOR DDL_EVENTS, each on
        ' its own line.
        Using dialog As New EventNotificationSetup(smoServer, Nothing)
            Assert.Equal({"DDL_EVENTS"}, dialog.EventTypes.Cast(Of String)())
            Dim preview = Answering(Sub() Click(dialog, "bttnPreview_Click")).Single()
            Assert.Contains("ON SERVER" & vbCrLf & "WITH FAN_IN" & vbCrLf & "FOR DDL_EVENTS", preview)
        End Using
        Notify(Nothing)
        Assert.Equal(1, server.Scalar("SELECT COUNT(*) FROM sys.server_event_notifications WHERE name = 'zzCodeHistory_DDLEvent_Notification'"))

        Dim shop = smoServer.Databases("Shop")
        ' The picker's selection mixes an event group with a single event, and it is handed to the
        ' dialog as the event list for Shop.
        Using picker As New DDLEvents(smoServer, True)
            picker.SelectedEvents = New ArrayList From {"DDL_PROCEDURE_EVENTS", "CREATE_TABLE"}
            Notify(shop, picker.SelectedEvents.Cast(Of String)().ToArray())
        End Using
        ' Reopening the dialog for Shop reads the existing notification back. CREATE_TABLE now
        ' comes first even though it was set second.
        Using dialog As New EventNotificationSetup(smoServer, shop)
            Assert.Equal({"CREATE_TABLE", "DDL_PROCEDURE_EVENTS"}, dialog.EventTypes.Cast(Of String)())
            Field(Of RadioButton)(dialog, "optRemove").Checked = True
            Assert.Empty(Answering(Sub() Click(dialog, "bttnOK_Click")))
        End Using
        ' Choosing Remove and then OK drops Shop's database-level notification and shows no
        ' message.
        Assert.Equal(0, server.Scalar("SELECT COUNT(*) FROM sys.event_notifications", "Shop"))

        Dim tree As New SQLTree()
        tree.AddConnection(server.ConnectionString())
        ' With the server-level notification still in place and Shop's own removed, a fresh tree
        ' reports Shop as tracked through the server.
        Assert.Equal(SQLTreeNode.EventTrackingStates.TrackingServer, Expand(tree, "127.0.0.1," & server.Port, "Shop").EventTrackingStatus)
    End Sub

    <Fact>
    Public Sub History_ShowsTheObjectsEventsNewestFirstWithTheirTSQL()
        Install()
        Notify(Nothing)
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", "Shop")
        server.Run("CREATE TABLE dbo.Orders (OrderID int)", "Shop")
        Dim form As New DDLHistoryTool()
        form.Show()
        If True Then
            Dim grid = ShowHistory(form, "Shop", "Programmability", "Stored Procedures", "dbo.GetOrders")
            ' Selecting the procedure node filters the grid to that object. The later CREATE TABLE
            ' in the same database is not listed.
            Assert.Equal({"ALTER_PROCEDURE"}, Enumerable.Range(0, grid.Rows.Count).Select(Function(i) Cell(grid, i, "EventType")))
            SelectRow(grid, 0)
            Assert.Equal("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", Code(form, "txtCode1"))
            Assert.StartsWith(Environment.MachineName.ToUpperInvariant() & ".Shop.dbo.GetOrders" & vbCrLf & "ALTER_PROCEDURE | sa | ", Field(Of Label)(form, "lblTSQL").Text)

            grid = ShowHistory(form, "Shop")
            ' At database level both events are listed, newest first. CREATE_TABLE ran after the
            ' ALTER, so it comes first.
            Assert.Equal({"CREATE_TABLE", "ALTER_PROCEDURE"}, Enumerable.Range(0, grid.Rows.Count).Select(Function(i) Cell(grid, i, "EventType")))
        End If
    End Sub

    <Fact>
    Public Sub HistoryQuery_AbortedAfterItsWorkIsDoneLeavesItsThreadAlone()
        Dim worker As New AbortableBackgroundWorker()
        ' The worked event signals that OnDoWork has returned. The aborted event keeps the thread
        ' alive until Abort has been called, so Abort always comes after the work is done.
        Dim worked As New Threading.ManualResetEvent(False), aborted As New Threading.ManualResetEvent(False)
        Dim survived As Boolean
        Dim thread As New Threading.Thread(
            Sub()
                [Call](worker, "OnDoWork", New ComponentModel.DoWorkEventArgs(Nothing))
                worked.Set()
                aborted.WaitOne()
                survived = True
            End Sub)
        thread.Start()
        worked.WaitOne()
        worker.Abort()
        aborted.Set()
        ' Join comes before the assertion, so survived is read only after the thread has finished.
        ' It stays False if the thread did not run past the wait.
        thread.Join()
        Assert.True(survived)
    End Sub

    <Fact>
    Public Sub Paging_MovesBetweenPagesOfThePageSize()
        Install()
        Notify(Nothing)
        ' Notify ran before these statements, so Shop's history holds exactly five CREATE_TABLE
        ' events, with T5 the newest.
        For i As Integer = 1 To 5
            server.Run("CREATE TABLE dbo.T" & i & " (ID int)", "Shop")
        Next
        Dim form As New DDLHistoryTool()
        form.Show()
        If True Then
            ' A page size of 10 makes the first load hold all five rows. Setting PageSize to 2 and
            ' calling setDefaultPageSize then reloads in pages of two: {T5,T4}, {T3,T2}, {T1},
            ' which is three pages with one row on the last.
            Field(Of ToolStripComboBox)(form, "tscPageSize").SelectedItem = "10"
            Dim grid = ShowHistory(form, "Shop")
            AppSettings.PageSize = 2
            [Call](form, "setDefaultPageSize")
            grid = WaitForGrid(form)
            Assert.Equal("T5", Cell(grid, 0, "ObjectName"))
            Assert.True(Field(Of ToolStripButton)(form, "tsbNext").Enabled)
            Click(form, "tsbNext_Click")
            grid = WaitForGrid(form)
            Assert.Equal({"T3", "T2"}, {Cell(grid, 0, "ObjectName"), Cell(grid, 1, "ObjectName")})
            Click(form, "tsbMoveLast_Click")
            grid = WaitForGrid(form)
            Assert.Equal("Page 3", Field(Of ToolStripLabel)(form, "tslPageNumber").Text)
            Assert.Equal({"T1"}, Enumerable.Range(0, grid.Rows.Count).Select(Function(i) Cell(grid, i, "ObjectName")))
            ' Next is disabled on the last page because no rows remain after T1.
            Assert.False(Field(Of ToolStripButton)(form, "tsbNext").Enabled)
            Click(form, "tsbFirst_Click")
            Assert.Equal("T5", Cell(WaitForGrid(form), 0, "ObjectName"))
        End If
    End Sub

    <Fact>
    Public Sub FilterAndDoubleClick_NarrowTheHistory()
        Install()
        Notify(Nothing)
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", "Shop")
        server.Run("CREATE TABLE dbo.Orders (OrderID int)", "Shop")
        Dim form As New DDLHistoryTool()
        form.Show()
        If True Then
            Dim grid = ShowHistory(form, "Shop")
            Dim filter = Field(Of DDLCodeHistoryFilter)(form, "filter")
            ' AllItems lists the event types found in the loaded history. Here ALTER_PROCEDURE
            ' comes first, although the grid shows CREATE_TABLE first.
            Using picker As New MultiPicker(filter.EventTypes)
                Assert.Equal({"ALTER_PROCEDURE", "CREATE_TABLE"}, filter.EventTypes.AllItems.Cast(Of String)())
                Assert.Empty(picker.SelectedItems)
                [Call](picker, "lnkNone_LinkClicked", picker, New LinkLabelLinkClickedEventArgs(Nothing))
                ' After None clears every checkmark, checking index 1 selects CREATE_TABLE alone.
                Field(Of CheckedListBox)(picker, "chkItems").SetItemChecked(1, True)
                Assert.Equal({"CREATE_TABLE"}, picker.SelectedItems.Cast(Of String)())
                ' A search, and clearing it, keep the checkmarks of the items it hides and shows.
                For Each search In {"ALTER", ""}
                    Field(Of TextBox)(picker, "txtSearch").Text = search
                    ' Calling the tick handler directly applies the search text at once instead of
                    ' waiting for the timer.
                    [Call](picker, "Timer1_Tick", picker, EventArgs.Empty)
                    Assert.Equal({"CREATE_TABLE"}, picker.SelectedItems.Cast(Of String)())
                Next
                ' Invert turns the CREATE_TABLE-only selection into ALTER_PROCEDURE only, and that
                ' selection is copied into the filter.
                [Call](picker, "lnkInvert_LinkClicked", picker, New LinkLabelLinkClickedEventArgs(Nothing))
                filter.EventTypes.SelectedItems = picker.SelectedItems
            End Using
            Using dialog As New DDLHistoryFilter()
                dialog.Filter = filter
                Assert.Equal("ALTER_PROCEDURE", Field(Of LinkLabel)(dialog, "lnkEventType").Text)
                filter = dialog.Filter
            End Using
            ' The edited filter is put back into the form before the refresh.
            SetField(form, "filter", filter)
            Click(form, "tsbRefreshTable_Click")
            grid = WaitForGrid(form)
            Assert.Equal({"ALTER_PROCEDURE"}, Enumerable.Range(0, grid.Rows.Count).Select(Function(i) Cell(grid, i, "EventType")))

            ' Clearing the event types removes that restriction. A date window from three to two
            ' days ago then excludes every event, all of which ran today, so the grid is empty.
            filter.EventTypes.SelectedItems.Clear()
            Using dialog As New DDLHistoryFilter()
                dialog.Filter = filter
                Field(Of CheckBox)(dialog, "chkAuditDate").Checked = True
                Field(Of DateTimePicker)(dialog, "dtmFrom").Value = Today.AddDays(-3)
                Field(Of DateTimePicker)(dialog, "dtmTo").Value = Today.AddDays(-2)
                filter = dialog.Filter
            End Using
            ' No SetField here: the refresh depends on the form still holding the filter object
            ' that the dialog changed.
            Click(form, "tsbRefreshTable_Click")
            Assert.Equal(0, WaitForGrid(form).Rows.Count)

            filter.FromDate = Nothing
            Click(form, "tsbRefreshTable_Click")
            grid = WaitForGrid(form)
            ' Row 0 is the newest event, CREATE_TABLE of Orders. Column 7 is the object name
            ' column, as the copy test shows, and double-clicking it narrows the grid to Orders.
            [Call](form, "gvHistory_CellDoubleClick", grid, New DataGridViewCellEventArgs(7, 0))
            grid = WaitForGrid(form)
            Assert.Equal({"Orders"}, Enumerable.Range(0, grid.Rows.Count).Select(Function(i) Cell(grid, i, "ObjectName")))
        End If
    End Sub

    <Fact>
    Public Sub Rows_ShowTheirEventDataAndAreCopied()
        Install()
        Notify(Nothing)
        server.Run("CREATE TABLE dbo.Orders (OrderID int)", "Shop")
        Dim form As New DDLHistoryTool()
        form.Show()
        If True Then
            Dim grid = ShowHistory(form, "Shop")
            ' A content click in column 8 opens an XMLDataViewer holding the event's XML, which
            ' includes its EventType element.
            [Call](form, "gvHistory_CellContentClick", grid, New DataGridViewCellEventArgs(8, 0))
            Dim viewer = Application.OpenForms.OfType(Of XMLDataViewer)().Single()
            Assert.Contains("<EventType>CREATE_TABLE</EventType>", Field(Of TextBox)(viewer, "txtXML").Text)
            viewer.Close()

            ' With only the object name cell selected, Copy puts just "Orders" on the clipboard.
            ' Trim allows for whitespace around it. Copy All includes the event type too.
            grid.Rows(0).Cells(7).Selected = True
            Click(form, "CopyToolStripMenuItem_Click")
            Assert.Equal("Orders", Clipboard.GetText().Trim())
            Click(form, "CopyALLToolStripMenuItem_Click")
            Assert.Contains("CREATE_TABLE", Clipboard.GetText())
        End If
    End Sub

    <Fact>
    Public Sub Compare_PreviousEventsAndTheLiveObjectGoToTheSecondPane()
        Install()
        Notify(Nothing)
        ' Two ALTERs give GetOrders two recorded events. Row 0 holds SELECT 3 and row 1 holds
        ' SELECT 2.
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", "Shop")
        server.Run("ALTER PROCEDURE dbo.GetOrders AS SELECT 3", "Shop")
        Dim form As New DDLHistoryTool()
        form.Show()
        If True Then
            Dim grid = ShowHistory(form, "Shop", "Programmability", "Stored Procedures", "dbo.GetOrders")
            SelectRow(grid, 0)
            Click(form, "ComparePreviousToolStripMenuItem_Click")
            Assert.Equal("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", Code(form, "txtCode2"))

            SelectRow(grid, 1)
            ' Row 1 is the oldest recorded event, so no earlier one exists and one message is
            ' shown instead.
            Assert.Equal({"Previous event not found"}, Answering(Sub() Click(form, "ComparePreviousToolStripMenuItem_Click")))

            SelectRow(grid, 0)
            ' Raising DropDownOpening fills the menu with one item per earlier event. From row 0
            ' there is exactly one, and clicking it loads SELECT 2 into the second pane.
            Click(form, "ComparePreviousToolStripMenuItem_DropDownOpening")
            Dim menu = Field(Of ToolStripMenuItem)(form, "ComparePreviousToolStripMenuItem")
            Assert.Equal(1, menu.DropDownItems.Count)
            menu.DropDownItems(0).PerformClick()
            Assert.Equal("ALTER PROCEDURE dbo.GetOrders AS SELECT 2", Code(form, "txtCode2"))

            ' Compare live scripts the current procedure from the server as a CREATE with the
            ' SELECT 3 body, and the clipboard label ends with LIVE.
            Click(form, "CompareLiveToolStripMenuItem_Click")
            Assert.Contains("ALTER PROCEDURE dbo.GetOrders AS SELECT 3".Replace("ALTER", "CREATE"), Code(form, "txtCode2"))
            Assert.EndsWith(".Shop.dbo.GetOrders" & vbCrLf & "LIVE", Field(Of Label)(form, "lblClipboard").Text)
        End If
    End Sub
End Class
