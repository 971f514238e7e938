Imports SQLCodeHistoryTool

''' <summary>
''' Start, connect, the tree, live scripts, settings and the code panes.
''' </summary>
Public Class StartAndBrowseTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so each test gets its own server,
    ''' which is seeded with a fresh Shop database by the constructor below.
    ''' </summary>
    Private ReadOnly server As New TestServer()

    Public Sub New()
        ' Settings are reset before every test because tests write page size, folder options and
        ' tool paths, and these values would otherwise carry into the next test.
        AppSettings.Reset()
        ' Run sends every batch over one connection, so USE Shop applies to the batches after it.
        ' The GO lines keep CREATE SCHEMA and CREATE VIEW in batches of their own, as SQL Server
        ' requires. Later tests rely on Shop holding exactly two tables, one procedure, and
        ' Customer's IDENTITY and nvarchar(500) columns.
        server.Run("CREATE DATABASE Shop
GO
USE Shop
GO
CREATE SCHEMA sales
GO
CREATE TABLE dbo.Customer (CustomerID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50) NOT NULL, Notes nvarchar(500) NULL, Body nvarchar(max) NULL)
GO
CREATE TABLE sales.Orders (OrderID int NOT NULL, Amount decimal(10,2) NULL)
GO
CREATE VIEW sales.BigOrders AS SELECT OrderID FROM sales.Orders WHERE Amount > 100
GO
CREATE PROCEDURE dbo.GetCustomer @ID int AS SELECT Name FROM dbo.Customer WHERE CustomerID = @ID", "master")
    End Sub

    Private Function MainForm() As DDLHistoryTool
        ' The form is shown and pumped once so that its Load handlers run before a test reads
        ' controls; callers dispose it with Using.
        Dim form As New DDLHistoryTool()
        form.Show()
        Pump()
        Return form
    End Function

    ''' <summary>A shell script standing in for an outside program: it writes its arguments to a file.</summary>
    Private Shared Function Recorder(ByRef outputFile As String) As String
        ' Appending .sh gives a new path, and WriteAllText creates that file there.
        Dim script = Path.GetTempFileName() & ".sh"
        outputFile = Path.GetTempFileName()
        ' printf repeats its format for each argument, so every argument lands on a line of its
        ' own and a quoted argument with spaces stays one line; tests count these lines.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > '" & outputFile & "'" & vbLf)
        ' The execute bit is needed before the program can launch the script, and waiting ensures
        ' chmod has finished before the path is returned.
        Process.Start("chmod", "+x " & script).WaitForExit()
        ' The output file is deleted so that File.Exists turns true only once the script has
        ' actually run, which is what callers poll for.
        File.Delete(outputFile)
        Return script
    End Function

    <Fact>
    Public Sub Start_OpensTheMainWindowWithThePageSizeAndEmptyPanes()
        ' The page size is set before the form exists, so the combo box must take it from the
        ' stored setting at load.
        AppSettings.PageSize = 20
        Using form = MainForm()
            Assert.Equal("20", Field(Of ToolStripComboBox)(form, "tscPageSize").SelectedItem)
            Assert.True(Field(Of PictureBox)(form, "picLogo").Visible)
            Assert.True(Field(Of SplitContainer)(form, "SplitCode").Panel2Collapsed)
            ' The extra Pump lets the worker's completion handler run; Unanswered stays empty only
            ' if no message box had to be closed by the watchdog.
            Pump(Function() Not Field(Of System.ComponentModel.BackgroundWorker)(form, "bwVersionCheck").IsBusy)
            Pump()
            Assert.Empty(Unanswered)
        End Using
    End Sub

    <Fact>
    Public Sub Connect_ReportsEmptyFieldsAndBadServersAndAcceptsALogin()
        Using dialog As New SQLConnect()
            Field(Of TextBox)(dialog, "txtServer").Text = "127.0.0.1," & server.Port
            ' Only the server is filled, so the dialog reports the missing fields and must stay
            ' open with DialogResult None.
            Assert.Contains("Please enter the server, the login and the password", Answering(Sub() Click(dialog, "bttnConnect_Click")))
            Assert.Equal(DialogResult.None, dialog.DialogResult)

            Field(Of TextBox)(dialog, "txtLogin").Text = "sa"
            Field(Of TextBox)(dialog, "txtPassword").Text = "secret"
            Field(Of TextBox)(dialog, "txtServer").Text = "127.0.0.1,1"
            ' Nothing listens on port 1, so the connection fails; Single also checks that exactly
            ' one message was shown.
            Assert.StartsWith("Unable to connect to 127.0.0.1,1", Answering(Sub() Click(dialog, "bttnConnect_Click")).Single())
            Assert.Equal(DialogResult.None, dialog.DialogResult)

            Field(Of TextBox)(dialog, "txtServer").Text = "127.0.0.1," & server.Port
            Assert.Empty(Answering(Sub() Click(dialog, "bttnConnect_Click")))
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
            Assert.Contains("User ID=sa", dialog.ConnectionString)
        End Using
    End Sub

    <Fact>
    Public Sub SaveConnections_AreProtectedAndBackAtTheNextStart()
        Using form = MainForm()
            Field(Of SQLTree)(form, "SqlTree1").AddConnection(server.ConnectionString())
            Click(form, "SaveConnectionsToolStripMenuItem_Click")
        End Using
        ' The form was disposed by End Using after saving; the stored entry must not hold the
        ' password as plain text.
        Assert.DoesNotContain("secret", AppSettings.Connections(0))
        Using form = MainForm()
            Dim roots = Field(Of TreeView)(Field(Of SQLTree)(form, "SqlTree1"), "TreeView1").Nodes
            ' The root node shows only the server address, not the full connection string.
            Assert.Equal("127.0.0.1," & server.Port, roots.Cast(Of TreeNode)().Single().Text)
        End Using
    End Sub

    <Fact>
    Public Sub Tree_RefreshShowsNewDatabasesCollapseKeepsTheSelectionAndDisconnectRemovesTheServer()
        Dim tree As New SQLTree()
        tree.AddConnection(server.ConnectionString())
        Dim tables = Expand(tree, "127.0.0.1," & server.Port, "Shop", "Tables")
        SelectNode(tree, tables.Nodes(0))
        ' Assert.Same checks node identity, so collapsing must keep the existing nodes rather than
        ' rebuild them. It keeps the selected path (Tables) expanded and closes other branches
        ' such as master.
        tree.CollapseContext()
        Assert.Same(tables.Nodes(0), tree.SelectedNode)
        Assert.False(Expand(tree, "127.0.0.1," & server.Port).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "master").IsExpanded)
        Assert.True(tables.IsExpanded)

        server.Run("CREATE DATABASE Later")
        ' Expand is called again from the root because refreshing may replace the nodes held
        ' earlier.
        tree.RefreshTree()
        Assert.Contains("Later", Expand(tree, "127.0.0.1," & server.Port).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))

        SelectNode(tree, Expand(tree, "127.0.0.1," & server.Port, "Later"))
        ' Disconnect drops the server of the selected node; with a single server the tree ends
        ' empty.
        tree.Disconnect()
        Assert.Empty(Field(Of TreeView)(tree, "TreeView1").Nodes)
    End Sub

    <Fact>
    Public Sub Browse_ShowsTheLiveScriptOfTheSelectedObjectWithItsTitle()
        Using form = MainForm()
            Dim tree = Field(Of SQLTree)(form, "SqlTree1")
            tree.AddConnection(server.ConnectionString())
            Dim procs = Expand(tree, "127.0.0.1," & server.Port, "Shop", "Programmability", "Stored Procedures")
            ' Shop has one procedure, so the first node is GetCustomer.
            SelectNode(tree, procs.Nodes(0))
            Assert.Contains("CREATE PROCEDURE dbo.GetCustomer", Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode1").Text)
            ' The title is server, database and schema-qualified name joined by dots, then a new
            ' line and LIVE.
            Assert.Equal("127.0.0.1," & server.Port & ".Shop.dbo.GetCustomer" & vbCrLf & "LIVE", Field(Of Label)(form, "lblTSQL").Text)

            ' With the reset settings, tables sit directly under Tables as schema-qualified names,
            ' so they are found by text.
            SelectNode(tree, Expand(tree, "127.0.0.1," & server.Port, "Shop", "Tables").Nodes.Cast(Of SQLTreeNode)().First(Function(n) n.Text = "dbo.Customer"))
            Dim script = Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode1").Text
            Assert.Contains("[CustomerID] [int] IDENTITY(1,1) NOT NULL", script)
            Assert.Contains("[Notes] [nvarchar](500) NULL", script)
            ' The script, with its filegroup clause, creates the dropped table again.
            server.Run("DROP TABLE dbo.Customer", "Shop")
            server.Run(script, "Shop")
            ' A count of 1 shows the generated script ran without error and rebuilt the table.
            Assert.Equal(1, server.Scalar("SELECT COUNT(*) FROM sys.tables WHERE name = 'Customer'", "Shop"))
        End Using
    End Sub

    <Fact>
    Public Sub Folders_GroupObjectsBySchemaAndLetterPerSettings()
        AppSettings.SchemaFolders = False
        Dim tree As New SQLTree()
        tree.AddConnection(server.ConnectionString())
        ' With schema folders off, tables are listed flat in this order.
        Assert.Equal({"dbo.Customer", "sales.Orders"}, Expand(tree, "127.0.0.1," & server.Port, "Shop", "Tables").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))

        AppSettings.SchemaFolders = True
        ' A minimum of 1 gives each schema a folder even when it holds a single object, and 0
        ' makes letter folders appear always.
        AppSettings.SchemaFolderMinObjectCount = 1
        AppSettings.AlphabetFolders = True
        AppSettings.AlphabetFoldersMinObjectCount = 0
        ' Settings take effect only when the tree is refreshed.
        tree.RefreshTree()
        Dim tables = Expand(tree, "127.0.0.1," & server.Port, "Shop", "Tables")
        Assert.Equal({"dbo", "sales"}, tables.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal("C", tables.Nodes(0).Nodes(0).Text)
        ' Inside schema and letter folders, the name appears without its schema prefix.
        Assert.Equal("Customer", tables.Nodes(0).Nodes(0).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub Settings_AreSavedAndUsedByTheMainWindow()
        Using dialog As New Settings()
            ' The dialog is shown so its Load fills the controls before the test changes them;
            ' numMaxRows is saved as PageSize.
            dialog.Show()
            Field(Of NumericUpDown)(dialog, "numMaxRows").Value = 30
            Field(Of CheckBox)(dialog, "chkLineNumbers").Checked = False
            Field(Of CheckBox)(dialog, "chkSchemaFolders").Checked = False
            Field(Of CheckBox)(dialog, "chkAlphabetFolders").Checked = True
            Field(Of TextBox)(dialog, "txtSSMSPath").Text = "/usr/bin/ssms"
            ' The browse button opens a modal dialog; cancelling it leaves the typed path in
            ' place.
            Answering(Sub() Click(dialog, "bttnOpenSSMS_Click"), DialogResult.Cancel)
            Click(dialog, "bttnOK_Click")
        End Using
        Assert.Equal(30, AppSettings.PageSize)
        Assert.False(AppSettings.LineNumbers)
        Assert.False(AppSettings.AlphabetFolders)
        Assert.Equal("/usr/bin/ssms", AppSettings.SSMSPath)
        ' A new main form must pick up the saved page size and line-number choice.
        Using form = MainForm()
            Assert.Equal("30", Field(Of ToolStripComboBox)(form, "tscPageSize").SelectedItem)
            Assert.False(Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode1").ShowLineNumbers)
        End Using
    End Sub

    <Fact>
    Public Sub SecondPane_CopiesClearsAndComparesBothPanesWithDiffMerge()
        Using form = MainForm()
            Dim code1 = Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode1")
            Dim code2 = Field(Of ICSharpCode.TextEditor.TextEditorControl)(form, "txtCode2")
            ' SetCode1 takes the code, a value left as Nothing here, and the title shown for the
            ' pane.
            [Call](form, "SetCode1", "SELECT 1", Nothing, "first")
            ' Copying puts pane 1's code and title into the second pane and opens that pane.
            Click(form, "tsbClipboard_Click")
            Assert.Equal("SELECT 1", code2.Text)
            Assert.Equal("first", Field(Of Label)(form, "lblClipboard").Text)
            Assert.False(Field(Of SplitContainer)(form, "SplitCode").Panel2Collapsed)

            [Call](form, "SetCode1", "SELECT 2", Nothing, "second")
            AppSettings.DiffMergePath = "/nonexistent/diffmerge"
            ' With a missing program the form asks about installing it; answering No stops it
            ' there.
            Assert.StartsWith("It appears that the DiffMerge application isn't installed", Answering(Sub() Click(form, "tsbDiffMerge_Click"), DialogResult.No).Single())

            Dim argsFile As String = Nothing
            AppSettings.DiffMergePath = Recorder(argsFile)
            Click(form, "tsbDiffMerge_Click")
            ' The recorder writes two lines, one file path per pane.
            Pump(Function() File.Exists(argsFile) AndAlso File.ReadAllLines(argsFile).Length = 2)
            Dim files = File.ReadAllLines(argsFile)
            ' The first file holds the current pane 1 code, and the second holds the copied code
            ' together with its title.
            Assert.Contains("SELECT 2", File.ReadAllText(files(0)))
            Assert.Contains("SELECT 1", File.ReadAllText(files(1)))
            Assert.Contains("first", File.ReadAllText(files(1)))

            ' Clearing empties the second pane and collapses it again.
            Click(form, "tsbClearClipboard_Click")
            Assert.Equal("", code2.Text)
            Assert.True(Field(Of SplitContainer)(form, "SplitCode").Panel2Collapsed)
        End Using
    End Sub

    <Fact>
    Public Sub Zoom_HidesAndShowsTheTree()
        Using form = MainForm()
            ' The handler toggles, so a second click restores the tree.
            Click(form, "tsbBigDif_Click")
            Assert.True(Field(Of SplitContainer)(form, "splitTree").Panel1Collapsed)
            Click(form, "tsbBigDif_Click")
            Assert.False(Field(Of SplitContainer)(form, "splitTree").Panel1Collapsed)
        End Using
    End Sub

    <Fact>
    Public Sub OpenInSSMS_PassesTheCodeFileAndTheConnection()
        Dim argsFile As String = Nothing
        ' The path is set before the form is created, so the button uses the recorder.
        AppSettings.SSMSPath = Recorder(argsFile)
        Using form = MainForm()
            Dim tree = Field(Of SQLTree)(form, "SqlTree1")
            tree.AddConnection(server.ConnectionString())
            SelectNode(tree, Expand(tree, "127.0.0.1," & server.Port, "Shop", "Programmability", "Stored Procedures").Nodes(0))
            Click(form, "tsbSSMS_Click")
            ' Nine lines are expected: the code file, then four flag and value pairs. The wait
            ' stays inside Using so the form is alive while the script runs.
            Pump(Function() File.Exists(argsFile) AndAlso File.ReadAllLines(argsFile).Length = 9)
        End Using
        Dim args = File.ReadAllLines(argsFile)
        ' Skip(1) drops the code file path, leaving the connection arguments.
        Assert.Equal({"-S", "127.0.0.1," & server.Port, "-d", "Shop", "-U", "sa", "-P", "secret"}, args.Skip(1))
        Assert.Contains("CREATE PROCEDURE dbo.GetCustomer", File.ReadAllText(args(0)))
    End Sub

    <Fact>
    Public Sub About_ShowsTheVersionAndANewerOne()
        ' LatestVersion is set in the initializer, before Show, so loading can display it.
        Using about As New About() With {.LatestVersion = "9.9.9.9"}
            about.Show()
            Assert.Equal("Version " & GetType(About).Assembly.GetName().Version.ToString(), Field(Of Label)(about, "lblVersion").Text)
            Assert.Equal("A newer version is available: 9.9.9.9", Field(Of Label)(about, "lblLatestVersion").Text)
        End Using
    End Sub
End Class
