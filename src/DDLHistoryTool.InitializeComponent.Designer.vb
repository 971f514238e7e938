Partial Class DDLHistoryTool
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DDLHistoryTool))
        Me.splitTree = New System.Windows.Forms.SplitContainer()
        Me.SqlTree1 = New SQLCodeHistoryTool.SQLTree()
        Me.SplitHistory = New System.Windows.Forms.SplitContainer()
        Me.SplitCode = New System.Windows.Forms.SplitContainer()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.pnlRedGate = New System.Windows.Forms.Panel()
        Me.bttnSyncScript = New System.Windows.Forms.Button()
        Me.bttnOpenRedGateProject = New System.Windows.Forms.Button()
        Me.ReportViewer1 = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.txtCode1 = New ICSharpCode.TextEditor.TextEditorControl()
        Me.lblTSQL = New System.Windows.Forms.Label()
        Me.txtCode2 = New ICSharpCode.TextEditor.TextEditorControl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblClipboard = New System.Windows.Forms.Label()
        Me.tabHistory = New System.Windows.Forms.TabControl()
        Me.tabDDLHistory = New System.Windows.Forms.TabPage()
        Me.gvHistory = New System.Windows.Forms.DataGridView()
        Me.AuditDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ServerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DatabaseName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LoginName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EventType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SchemaName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.XMLEventData = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.EventID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.picDDLHistoryWait = New System.Windows.Forms.PictureBox()
        Me.pnlMaxRows = New System.Windows.Forms.Panel()
        Me.tsHistory = New System.Windows.Forms.ToolStrip()
        Me.tsbFirst = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrevious = New System.Windows.Forms.ToolStripButton()
        Me.tslPageNumber = New System.Windows.Forms.ToolStripLabel()
        Me.tsbNext = New System.Windows.Forms.ToolStripButton()
        Me.tsbMoveLast = New System.Windows.Forms.ToolStripButton()
        Me.tscPageSize = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbFilter2 = New System.Windows.Forms.ToolStripButton()
        Me.tsbRefreshTable = New System.Windows.Forms.ToolStripButton()
        Me.tabSnapshotHistory = New System.Windows.Forms.TabPage()
        Me.gvSnapshotHistory = New System.Windows.Forms.DataGridView()
        Me.SnapshotID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SnapshotName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SnapshotDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SnapshotCreatedBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DDLRef = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Notes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ctxCopy = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyALLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComparePreviousToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DummyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompareLiveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveConnectionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbConnect = New System.Windows.Forms.ToolStripButton()
        Me.tsbDisconnect = New System.Windows.Forms.ToolStripButton()
        Me.tsbClipboard = New System.Windows.Forms.ToolStripButton()
        Me.tsbFilter = New System.Windows.Forms.ToolStripButton()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbDiffMerge = New System.Windows.Forms.ToolStripButton()
        Me.tsbSSMS = New System.Windows.Forms.ToolStripButton()
        Me.tsbCollapse = New System.Windows.Forms.ToolStrip()
        Me.tsbCollapseTree = New System.Windows.Forms.ToolStripButton()
        Me.tsbClearClipboard = New System.Windows.Forms.ToolStripButton()
        Me.tsbBigDif = New System.Windows.Forms.ToolStripButton()
        Me.tsbDDLSnapshot = New System.Windows.Forms.ToolStripButton()
        Me.tsbExport = New System.Windows.Forms.ToolStripButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.bwVersionCheck = New System.ComponentModel.BackgroundWorker()
        CType(Me.splitTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitTree.Panel1.SuspendLayout()
        Me.splitTree.Panel2.SuspendLayout()
        Me.splitTree.SuspendLayout()
        CType(Me.SplitHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitHistory.Panel1.SuspendLayout()
        Me.SplitHistory.Panel2.SuspendLayout()
        Me.SplitHistory.SuspendLayout()
        CType(Me.SplitCode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitCode.Panel1.SuspendLayout()
        Me.SplitCode.Panel2.SuspendLayout()
        Me.SplitCode.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRedGate.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHistory.SuspendLayout()
        Me.tabDDLHistory.SuspendLayout()
        CType(Me.gvHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDDLHistoryWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMaxRows.SuspendLayout()
        Me.tsHistory.SuspendLayout()
        Me.tabSnapshotHistory.SuspendLayout()
        CType(Me.gvSnapshotHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxCopy.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.tsbCollapse.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitTree
        '
        Me.splitTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitTree.Location = New System.Drawing.Point(0, 49)
        Me.splitTree.Name = "splitTree"
        '
        'splitTree.Panel1
        '
        Me.splitTree.Panel1.Controls.Add(Me.SqlTree1)
        '
        'splitTree.Panel2
        '
        Me.splitTree.Panel2.Controls.Add(Me.SplitHistory)
        Me.splitTree.Size = New System.Drawing.Size(801, 498)
        Me.splitTree.SplitterDistance = 265
        Me.splitTree.SplitterWidth = 6
        Me.splitTree.TabIndex = 2
        '
        'SqlTree1
        '
        Me.SqlTree1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlTree1.Location = New System.Drawing.Point(0, 0)
        Me.SqlTree1.Name = "SqlTree1"
        Me.SqlTree1.Size = New System.Drawing.Size(265, 498)
        Me.SqlTree1.TabIndex = 0
        '
        'SplitHistory
        '
        Me.SplitHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitHistory.Location = New System.Drawing.Point(0, 0)
        Me.SplitHistory.Name = "SplitHistory"
        Me.SplitHistory.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitHistory.Panel1
        '
        Me.SplitHistory.Panel1.Controls.Add(Me.SplitCode)
        '
        'SplitHistory.Panel2
        '
        Me.SplitHistory.Panel2.Controls.Add(Me.tabHistory)
        Me.SplitHistory.Size = New System.Drawing.Size(530, 498)
        Me.SplitHistory.SplitterDistance = 305
        Me.SplitHistory.TabIndex = 1
        '
        'SplitCode
        '
        Me.SplitCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitCode.Location = New System.Drawing.Point(0, 0)
        Me.SplitCode.Name = "SplitCode"
        '
        'SplitCode.Panel1
        '
        Me.SplitCode.Panel1.Controls.Add(Me.picLogo)
        Me.SplitCode.Panel1.Controls.Add(Me.WebBrowser1)
        Me.SplitCode.Panel1.Controls.Add(Me.pnlRedGate)
        Me.SplitCode.Panel1.Controls.Add(Me.ReportViewer1)
        Me.SplitCode.Panel1.Controls.Add(Me.txtCode1)
        Me.SplitCode.Panel1.Controls.Add(Me.lblTSQL)
        '
        'SplitCode.Panel2
        '
        Me.SplitCode.Panel2.Controls.Add(Me.txtCode2)
        Me.SplitCode.Panel2.Controls.Add(Me.Panel1)
        Me.SplitCode.Panel2Collapsed = True
        Me.SplitCode.Size = New System.Drawing.Size(530, 305)
        Me.SplitCode.SplitterDistance = 256
        Me.SplitCode.TabIndex = 0
        '
        'picLogo
        '
        Me.picLogo.BackColor = System.Drawing.Color.White
        Me.picLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picLogo.Image = My.Resources.Resources.syrivan_tsqlddlcodehistorytool1
        Me.picLogo.Location = New System.Drawing.Point(0, 82)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(530, 223)
        Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picLogo.TabIndex = 8
        Me.picLogo.TabStop = False
        Me.picLogo.Visible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 82)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        Me.WebBrowser1.Size = New System.Drawing.Size(530, 223)
        Me.WebBrowser1.TabIndex = 5
        Me.WebBrowser1.Visible = False
        '
        'pnlRedGate
        '
        Me.pnlRedGate.Controls.Add(Me.bttnSyncScript)
        Me.pnlRedGate.Controls.Add(Me.bttnOpenRedGateProject)
        Me.pnlRedGate.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRedGate.Location = New System.Drawing.Point(0, 32)
        Me.pnlRedGate.Name = "pnlRedGate"
        Me.pnlRedGate.Size = New System.Drawing.Size(530, 50)
        Me.pnlRedGate.TabIndex = 7
        Me.pnlRedGate.Visible = False
        '
        'bttnSyncScript
        '
        Me.bttnSyncScript.Image = My.Resources.Resources.scroll_replace
        Me.bttnSyncScript.Location = New System.Drawing.Point(171, 5)
        Me.bttnSyncScript.Name = "bttnSyncScript"
        Me.bttnSyncScript.Size = New System.Drawing.Size(158, 39)
        Me.bttnSyncScript.TabIndex = 7
        Me.bttnSyncScript.Text = "Synchronization Script"
        Me.bttnSyncScript.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bttnSyncScript.UseVisualStyleBackColor = True
        '
        'bttnOpenRedGateProject
        '
        Me.bttnOpenRedGateProject.Image = My.Resources.Resources.sql_compare_icon
        Me.bttnOpenRedGateProject.Location = New System.Drawing.Point(7, 5)
        Me.bttnOpenRedGateProject.Name = "bttnOpenRedGateProject"
        Me.bttnOpenRedGateProject.Size = New System.Drawing.Size(158, 39)
        Me.bttnOpenRedGateProject.TabIndex = 6
        Me.bttnOpenRedGateProject.Text = "Open Project"
        Me.bttnOpenRedGateProject.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bttnOpenRedGateProject.UseVisualStyleBackColor = True
        '
        'ReportViewer1
        '
        Me.ReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportViewer1.LocalReport.ReportEmbeddedResource = "SQLCodeHistoryTool.SnapshotReport.rdlc"
        Me.ReportViewer1.Location = New System.Drawing.Point(0, 32)
        Me.ReportViewer1.Name = "ReportViewer1"
        Me.ReportViewer1.ShowToolBar = False
        Me.ReportViewer1.Size = New System.Drawing.Size(530, 273)
        Me.ReportViewer1.TabIndex = 4
        Me.ReportViewer1.Visible = False
        '
        'txtCode1
        '
        Me.txtCode1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCode1.IsReadOnly = False
        Me.txtCode1.Location = New System.Drawing.Point(0, 32)
        Me.txtCode1.Name = "txtCode1"
        Me.txtCode1.ShowLineNumbers = False
        Me.txtCode1.ShowVRuler = False
        Me.txtCode1.Size = New System.Drawing.Size(530, 273)
        Me.txtCode1.TabIndex = 3
        '
        'lblTSQL
        '
        Me.lblTSQL.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTSQL.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTSQL.Location = New System.Drawing.Point(0, 0)
        Me.lblTSQL.Name = "lblTSQL"
        Me.lblTSQL.Size = New System.Drawing.Size(530, 32)
        Me.lblTSQL.TabIndex = 1
        Me.lblTSQL.Text = "T-SQL Code"
        Me.lblTSQL.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtCode2
        '
        Me.txtCode2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCode2.IsReadOnly = False
        Me.txtCode2.Location = New System.Drawing.Point(0, 32)
        Me.txtCode2.Name = "txtCode2"
        Me.txtCode2.ShowVRuler = False
        Me.txtCode2.Size = New System.Drawing.Size(96, 68)
        Me.txtCode2.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.lblClipboard)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(96, 32)
        Me.Panel1.TabIndex = 4
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBox1.Image = My.Resources.Resources.clipboard1
        Me.PictureBox1.Location = New System.Drawing.Point(72, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'lblClipboard
        '
        Me.lblClipboard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblClipboard.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblClipboard.Location = New System.Drawing.Point(0, 0)
        Me.lblClipboard.Name = "lblClipboard"
        Me.lblClipboard.Size = New System.Drawing.Size(96, 32)
        Me.lblClipboard.TabIndex = 2
        Me.lblClipboard.Text = "T-SQL Clipboard" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<Empty>"
        Me.lblClipboard.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tabHistory
        '
        Me.tabHistory.Controls.Add(Me.tabDDLHistory)
        Me.tabHistory.Controls.Add(Me.tabSnapshotHistory)
        Me.tabHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabHistory.Location = New System.Drawing.Point(0, 0)
        Me.tabHistory.Multiline = True
        Me.tabHistory.Name = "tabHistory"
        Me.tabHistory.SelectedIndex = 0
        Me.tabHistory.Size = New System.Drawing.Size(530, 189)
        Me.tabHistory.TabIndex = 4
        '
        'tabDDLHistory
        '
        Me.tabDDLHistory.BackColor = System.Drawing.Color.Gainsboro
        Me.tabDDLHistory.Controls.Add(Me.gvHistory)
        Me.tabDDLHistory.Controls.Add(Me.picDDLHistoryWait)
        Me.tabDDLHistory.Controls.Add(Me.pnlMaxRows)
        Me.tabDDLHistory.Location = New System.Drawing.Point(4, 22)
        Me.tabDDLHistory.Name = "tabDDLHistory"
        Me.tabDDLHistory.Padding = New System.Windows.Forms.Padding(3)
        Me.tabDDLHistory.Size = New System.Drawing.Size(522, 163)
        Me.tabDDLHistory.TabIndex = 0
        Me.tabDDLHistory.Text = "DDL History"
        '
        'gvHistory
        '
        Me.gvHistory.AllowUserToAddRows = False
        Me.gvHistory.AllowUserToDeleteRows = False
        Me.gvHistory.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.gvHistory.BackgroundColor = System.Drawing.Color.Gainsboro
        Me.gvHistory.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvHistory.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gvHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvHistory.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AuditDate, Me.ServerName, Me.DatabaseName, Me.LoginName, Me.EventType, Me.ObjectType, Me.SchemaName, Me.ObjectName, Me.XMLEventData, Me.EventID})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gvHistory.DefaultCellStyle = DataGridViewCellStyle2
        Me.gvHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvHistory.Location = New System.Drawing.Point(3, 3)
        Me.gvHistory.Name = "gvHistory"
        Me.gvHistory.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvHistory.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.gvHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gvHistory.Size = New System.Drawing.Size(516, 132)
        Me.gvHistory.TabIndex = 0
        '
        'AuditDate
        '
        Me.AuditDate.DataPropertyName = "EventDate"
        Me.AuditDate.HeaderText = "Event Date"
        Me.AuditDate.Name = "AuditDate"
        Me.AuditDate.ReadOnly = True
        Me.AuditDate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.AuditDate.Width = 60
        '
        'ServerName
        '
        Me.ServerName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.ServerName.DataPropertyName = "ServerName"
        Me.ServerName.HeaderText = "ServerName"
        Me.ServerName.Name = "ServerName"
        Me.ServerName.ReadOnly = True
        Me.ServerName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ServerName.Width = 72
        '
        'DatabaseName
        '
        Me.DatabaseName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DatabaseName.DataPropertyName = "DatabaseName"
        Me.DatabaseName.HeaderText = "Database Name"
        Me.DatabaseName.Name = "DatabaseName"
        Me.DatabaseName.ReadOnly = True
        Me.DatabaseName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DatabaseName.Width = 81
        '
        'LoginName
        '
        Me.LoginName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.LoginName.DataPropertyName = "LoginName"
        Me.LoginName.HeaderText = "Login Name"
        Me.LoginName.Name = "LoginName"
        Me.LoginName.ReadOnly = True
        Me.LoginName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.LoginName.Width = 63
        '
        'EventType
        '
        Me.EventType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.EventType.DataPropertyName = "EventType"
        Me.EventType.HeaderText = "Event Type"
        Me.EventType.Name = "EventType"
        Me.EventType.ReadOnly = True
        Me.EventType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.EventType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.EventType.Width = 61
        '
        'ObjectType
        '
        Me.ObjectType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.ObjectType.DataPropertyName = "ObjectType"
        Me.ObjectType.HeaderText = "Object Type"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.ReadOnly = True
        Me.ObjectType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ObjectType.Width = 64
        '
        'SchemaName
        '
        Me.SchemaName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.SchemaName.DataPropertyName = "SchemaName"
        Me.SchemaName.HeaderText = "Schema Name"
        Me.SchemaName.Name = "SchemaName"
        Me.SchemaName.ReadOnly = True
        Me.SchemaName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SchemaName.Width = 75
        '
        'ObjectName
        '
        Me.ObjectName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.ObjectName.DataPropertyName = "ObjectName"
        Me.ObjectName.HeaderText = "Object Name"
        Me.ObjectName.Name = "ObjectName"
        Me.ObjectName.ReadOnly = True
        Me.ObjectName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ObjectName.Width = 68
        '
        'XMLEventData
        '
        Me.XMLEventData.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.XMLEventData.HeaderText = "XML Event Data"
        Me.XMLEventData.Name = "XMLEventData"
        Me.XMLEventData.ReadOnly = True
        Me.XMLEventData.Text = "View Event Data"
        Me.XMLEventData.UseColumnTextForLinkValue = True
        Me.XMLEventData.Width = 83
        '
        'EventID
        '
        Me.EventID.DataPropertyName = "EventID"
        Me.EventID.HeaderText = "EventID"
        Me.EventID.Name = "EventID"
        Me.EventID.ReadOnly = True
        Me.EventID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.EventID.Visible = False
        Me.EventID.Width = 52
        '
        'picDDLHistoryWait
        '
        Me.picDDLHistoryWait.BackColor = System.Drawing.Color.Gainsboro
        Me.picDDLHistoryWait.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picDDLHistoryWait.Image = My.Resources.Resources.loading
        Me.picDDLHistoryWait.Location = New System.Drawing.Point(3, 3)
        Me.picDDLHistoryWait.Name = "picDDLHistoryWait"
        Me.picDDLHistoryWait.Size = New System.Drawing.Size(516, 132)
        Me.picDDLHistoryWait.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picDDLHistoryWait.TabIndex = 4
        Me.picDDLHistoryWait.TabStop = False
        Me.picDDLHistoryWait.Visible = False
        '
        'pnlMaxRows
        '
        Me.pnlMaxRows.Controls.Add(Me.tsHistory)
        Me.pnlMaxRows.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMaxRows.Location = New System.Drawing.Point(3, 135)
        Me.pnlMaxRows.Name = "pnlMaxRows"
        Me.pnlMaxRows.Size = New System.Drawing.Size(516, 25)
        Me.pnlMaxRows.TabIndex = 3
        '
        'tsHistory
        '
        Me.tsHistory.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFirst, Me.tsbPrevious, Me.tslPageNumber, Me.tsbNext, Me.tsbMoveLast, Me.tscPageSize, Me.ToolStripLabel1, Me.ToolStripSeparator3, Me.tsbFilter2, Me.tsbRefreshTable})
        Me.tsHistory.Location = New System.Drawing.Point(0, 0)
        Me.tsHistory.Name = "tsHistory"
        Me.tsHistory.Size = New System.Drawing.Size(516, 25)
        Me.tsHistory.TabIndex = 3
        Me.tsHistory.Text = "ToolStrip1"
        '
        'tsbFirst
        '
        Me.tsbFirst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFirst.Enabled = False
        Me.tsbFirst.Image = My.Resources.Resources.navigate_left2
        Me.tsbFirst.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFirst.Name = "tsbFirst"
        Me.tsbFirst.Size = New System.Drawing.Size(23, 22)
        Me.tsbFirst.Text = "First Page"
        '
        'tsbPrevious
        '
        Me.tsbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevious.Enabled = False
        Me.tsbPrevious.Image = My.Resources.Resources.navigate_left
        Me.tsbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPrevious.Name = "tsbPrevious"
        Me.tsbPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbPrevious.Text = "Previous Page"
        '
        'tslPageNumber
        '
        Me.tslPageNumber.Name = "tslPageNumber"
        Me.tslPageNumber.Size = New System.Drawing.Size(50, 22)
        Me.tslPageNumber.Text = "Page {0}"
        '
        'tsbNext
        '
        Me.tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNext.Enabled = False
        Me.tsbNext.Image = My.Resources.Resources.navigate_right
        Me.tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNext.Name = "tsbNext"
        Me.tsbNext.Size = New System.Drawing.Size(23, 22)
        Me.tsbNext.Text = "Next Page"
        '
        'tsbMoveLast
        '
        Me.tsbMoveLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbMoveLast.Enabled = False
        Me.tsbMoveLast.Image = My.Resources.Resources.navigate_right2
        Me.tsbMoveLast.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMoveLast.Name = "tsbMoveLast"
        Me.tsbMoveLast.Size = New System.Drawing.Size(23, 22)
        Me.tsbMoveLast.Text = "Last Page"
        '
        'tscPageSize
        '
        Me.tscPageSize.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tscPageSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscPageSize.Items.AddRange(New Object() {"10", "20", "30", "40", "50", "100", "200", "500", "1000", "ALL"})
        Me.tscPageSize.Name = "tscPageSize"
        Me.tscPageSize.Size = New System.Drawing.Size(75, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(56, 22)
        Me.ToolStripLabel1.Text = "Page Size"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbFilter2
        '
        Me.tsbFilter2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilter2.Image = My.Resources.Resources.funnel
        Me.tsbFilter2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilter2.Name = "tsbFilter2"
        Me.tsbFilter2.Size = New System.Drawing.Size(23, 22)
        Me.tsbFilter2.Text = "Filter"
        '
        'tsbRefreshTable
        '
        Me.tsbRefreshTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRefreshTable.Image = My.Resources.Resources.table_refresh
        Me.tsbRefreshTable.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefreshTable.Name = "tsbRefreshTable"
        Me.tsbRefreshTable.Size = New System.Drawing.Size(23, 22)
        Me.tsbRefreshTable.Text = "Refresh"
        '
        'tabSnapshotHistory
        '
        Me.tabSnapshotHistory.Controls.Add(Me.gvSnapshotHistory)
        Me.tabSnapshotHistory.Location = New System.Drawing.Point(4, 22)
        Me.tabSnapshotHistory.Name = "tabSnapshotHistory"
        Me.tabSnapshotHistory.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSnapshotHistory.Size = New System.Drawing.Size(522, 163)
        Me.tabSnapshotHistory.TabIndex = 1
        Me.tabSnapshotHistory.Text = "Snapshot History"
        Me.tabSnapshotHistory.UseVisualStyleBackColor = True
        '
        'gvSnapshotHistory
        '
        Me.gvSnapshotHistory.AllowUserToAddRows = False
        Me.gvSnapshotHistory.AllowUserToDeleteRows = False
        Me.gvSnapshotHistory.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.gvSnapshotHistory.BackgroundColor = System.Drawing.Color.Gainsboro
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvSnapshotHistory.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.gvSnapshotHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvSnapshotHistory.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SnapshotID, Me.SnapshotName, Me.SnapshotDate, Me.SnapshotCreatedBy, Me.DDLRef, Me.Notes})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gvSnapshotHistory.DefaultCellStyle = DataGridViewCellStyle5
        Me.gvSnapshotHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvSnapshotHistory.Location = New System.Drawing.Point(3, 3)
        Me.gvSnapshotHistory.Name = "gvSnapshotHistory"
        Me.gvSnapshotHistory.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvSnapshotHistory.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.gvSnapshotHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gvSnapshotHistory.Size = New System.Drawing.Size(516, 157)
        Me.gvSnapshotHistory.TabIndex = 0
        '
        'SnapshotID
        '
        Me.SnapshotID.HeaderText = "SnapshotID"
        Me.SnapshotID.Name = "SnapshotID"
        Me.SnapshotID.ReadOnly = True
        Me.SnapshotID.Visible = False
        Me.SnapshotID.Width = 88
        '
        'SnapshotName
        '
        Me.SnapshotName.DataPropertyName = "SnapshotName"
        Me.SnapshotName.HeaderText = "Snapshot Name"
        Me.SnapshotName.Name = "SnapshotName"
        Me.SnapshotName.ReadOnly = True
        Me.SnapshotName.Width = 99
        '
        'SnapshotDate
        '
        Me.SnapshotDate.DataPropertyName = "SnapshotDate"
        Me.SnapshotDate.HeaderText = "SnapshotDate"
        Me.SnapshotDate.Name = "SnapshotDate"
        Me.SnapshotDate.ReadOnly = True
        '
        'SnapshotCreatedBy
        '
        Me.SnapshotCreatedBy.DataPropertyName = "SnapshotCreatedBy"
        Me.SnapshotCreatedBy.HeaderText = "Snapshot Created By"
        Me.SnapshotCreatedBy.Name = "SnapshotCreatedBy"
        Me.SnapshotCreatedBy.ReadOnly = True
        Me.SnapshotCreatedBy.Width = 110
        '
        'DDLRef
        '
        Me.DDLRef.DataPropertyName = "DDLRef"
        Me.DDLRef.HeaderText = "DDL Ref"
        Me.DDLRef.Name = "DDLRef"
        Me.DDLRef.ReadOnly = True
        Me.DDLRef.Width = 69
        '
        'Notes
        '
        Me.Notes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Notes.DataPropertyName = "Notes"
        Me.Notes.HeaderText = "Notes"
        Me.Notes.Name = "Notes"
        Me.Notes.ReadOnly = True
        '
        'ctxCopy
        '
        Me.ctxCopy.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctxCopy.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.CopyALLToolStripMenuItem, Me.ComparePreviousToolStripMenuItem, Me.CompareLiveToolStripMenuItem})
        Me.ctxCopy.Name = "ctxCopy"
        Me.ctxCopy.Size = New System.Drawing.Size(172, 92)
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = My.Resources.Resources.copy
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'CopyALLToolStripMenuItem
        '
        Me.CopyALLToolStripMenuItem.Image = My.Resources.Resources.copy
        Me.CopyALLToolStripMenuItem.Name = "CopyALLToolStripMenuItem"
        Me.CopyALLToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.CopyALLToolStripMenuItem.Text = "Copy ALL"
        '
        'ComparePreviousToolStripMenuItem
        '
        Me.ComparePreviousToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DummyToolStripMenuItem})
        Me.ComparePreviousToolStripMenuItem.Image = My.Resources.Resources.compareversionsHS
        Me.ComparePreviousToolStripMenuItem.Name = "ComparePreviousToolStripMenuItem"
        Me.ComparePreviousToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.ComparePreviousToolStripMenuItem.Text = "Compare Previous"
        '
        'DummyToolStripMenuItem
        '
        Me.DummyToolStripMenuItem.Name = "DummyToolStripMenuItem"
        Me.DummyToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.DummyToolStripMenuItem.Text = "{{dummy}}"
        '
        'CompareLiveToolStripMenuItem
        '
        Me.CompareLiveToolStripMenuItem.Image = My.Resources.Resources.compareversionsHS
        Me.CompareLiveToolStripMenuItem.Name = "CompareLiveToolStripMenuItem"
        Me.CompareLiveToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.CompareLiveToolStripMenuItem.Text = "Compare Live"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(801, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem, Me.DisconnectToolStripMenuItem, Me.SaveConnectionsToolStripMenuItem, Me.ToolStripSeparator1, Me.SettingsToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ConnectToolStripMenuItem
        '
        Me.ConnectToolStripMenuItem.Image = My.Resources.Resources.server_client
        Me.ConnectToolStripMenuItem.Name = "ConnectToolStripMenuItem"
        Me.ConnectToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ConnectToolStripMenuItem.Text = "&Connect"
        '
        'DisconnectToolStripMenuItem
        '
        Me.DisconnectToolStripMenuItem.Image = My.Resources.Resources.server_client_disconnect
        Me.DisconnectToolStripMenuItem.Name = "DisconnectToolStripMenuItem"
        Me.DisconnectToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.DisconnectToolStripMenuItem.Text = "&Disconnect"
        '
        'SaveConnectionsToolStripMenuItem
        '
        Me.SaveConnectionsToolStripMenuItem.Image = My.Resources.Resources.disk_blue
        Me.SaveConnectionsToolStripMenuItem.Name = "SaveConnectionsToolStripMenuItem"
        Me.SaveConnectionsToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.SaveConnectionsToolStripMenuItem.Text = "Save Connections"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(165, 6)
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Image = My.Resources.Resources.gear
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.SettingsToolStripMenuItem.Text = "Settings"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(165, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = My.Resources.Resources.about
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'tsbConnect
        '
        Me.tsbConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbConnect.Image = My.Resources.Resources.server_client
        Me.tsbConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbConnect.Name = "tsbConnect"
        Me.tsbConnect.Size = New System.Drawing.Size(23, 22)
        Me.tsbConnect.Text = "Connect"
        '
        'tsbDisconnect
        '
        Me.tsbDisconnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDisconnect.Image = My.Resources.Resources.server_client_disconnect
        Me.tsbDisconnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDisconnect.Name = "tsbDisconnect"
        Me.tsbDisconnect.Size = New System.Drawing.Size(23, 22)
        Me.tsbDisconnect.Text = "Disconnect"
        '
        'tsbClipboard
        '
        Me.tsbClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClipboard.Enabled = False
        Me.tsbClipboard.Image = My.Resources.Resources.clipboard
        Me.tsbClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClipboard.Name = "tsbClipboard"
        Me.tsbClipboard.Size = New System.Drawing.Size(23, 22)
        Me.tsbClipboard.Text = "Copy to clipboard"
        '
        'tsbFilter
        '
        Me.tsbFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilter.Enabled = False
        Me.tsbFilter.Image = My.Resources.Resources.funnel
        Me.tsbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilter.Name = "tsbFilter"
        Me.tsbFilter.Size = New System.Drawing.Size(23, 22)
        Me.tsbFilter.Text = "Filter History"
        '
        'tsbRefresh
        '
        Me.tsbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRefresh.Image = My.Resources.Resources.recycle
        Me.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Size = New System.Drawing.Size(23, 22)
        Me.tsbRefresh.Text = "Refresh Tree"
        '
        'tsbDiffMerge
        '
        Me.tsbDiffMerge.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDiffMerge.Enabled = False
        Me.tsbDiffMerge.Image = My.Resources.Resources.compareversionsHS
        Me.tsbDiffMerge.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDiffMerge.Name = "tsbDiffMerge"
        Me.tsbDiffMerge.Size = New System.Drawing.Size(23, 22)
        Me.tsbDiffMerge.Text = "Compare using DiffMerge"
        '
        'tsbSSMS
        '
        Me.tsbSSMS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSSMS.Enabled = False
        Me.tsbSSMS.Image = My.Resources.Resources.appwindow_database_16
        Me.tsbSSMS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSSMS.Name = "tsbSSMS"
        Me.tsbSSMS.Size = New System.Drawing.Size(23, 22)
        Me.tsbSSMS.Text = "Open in SQL Server Management Studio"
        '
        'tsbCollapse
        '
        Me.tsbCollapse.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tsbCollapse.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbConnect, Me.tsbDisconnect, Me.tsbCollapseTree, Me.tsbRefresh, Me.tsbClipboard, Me.tsbClearClipboard, Me.tsbDiffMerge, Me.tsbFilter, Me.tsbBigDif, Me.tsbSSMS, Me.tsbDDLSnapshot, Me.tsbExport})
        Me.tsbCollapse.Location = New System.Drawing.Point(0, 24)
        Me.tsbCollapse.Name = "tsbCollapse"
        Me.tsbCollapse.Size = New System.Drawing.Size(801, 25)
        Me.tsbCollapse.TabIndex = 1
        Me.tsbCollapse.Text = "Collapse Tree"
        '
        'tsbCollapseTree
        '
        Me.tsbCollapseTree.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCollapseTree.Image = CType(resources.GetObject("tsbCollapseTree.Image"), System.Drawing.Image)
        Me.tsbCollapseTree.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCollapseTree.Name = "tsbCollapseTree"
        Me.tsbCollapseTree.Size = New System.Drawing.Size(23, 22)
        Me.tsbCollapseTree.Text = "Collapse Tree"
        '
        'tsbClearClipboard
        '
        Me.tsbClearClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClearClipboard.Enabled = False
        Me.tsbClearClipboard.Image = CType(resources.GetObject("tsbClearClipboard.Image"), System.Drawing.Image)
        Me.tsbClearClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearClipboard.Name = "tsbClearClipboard"
        Me.tsbClearClipboard.Size = New System.Drawing.Size(23, 22)
        Me.tsbClearClipboard.Text = "Clear Clipboard"
        '
        'tsbBigDif
        '
        Me.tsbBigDif.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBigDif.Image = My.Resources.Resources.zoom_in
        Me.tsbBigDif.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBigDif.Name = "tsbBigDif"
        Me.tsbBigDif.Size = New System.Drawing.Size(23, 22)
        Me.tsbBigDif.Text = "Zoom"
        '
        'tsbDDLSnapshot
        '
        Me.tsbDDLSnapshot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDDLSnapshot.Enabled = False
        Me.tsbDDLSnapshot.Image = My.Resources.Resources.camera
        Me.tsbDDLSnapshot.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDDLSnapshot.Name = "tsbDDLSnapshot"
        Me.tsbDDLSnapshot.Size = New System.Drawing.Size(23, 22)
        Me.tsbDDLSnapshot.Text = "Create DDL Snapshot"
        '
        'tsbExport
        '
        Me.tsbExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExport.Enabled = False
        Me.tsbExport.Image = My.Resources.Resources.export1
        Me.tsbExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExport.Name = "tsbExport"
        Me.tsbExport.Size = New System.Drawing.Size(23, 22)
        Me.tsbExport.Text = "Export"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Magenta
        Me.ImageList1.Images.SetKeyName(0, "VSObject_Event.bmp")
        '
        'DDLHistoryTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(801, 547)
        Me.Controls.Add(Me.splitTree)
        Me.Controls.Add(Me.tsbCollapse)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(450, 330)
        Me.Name = "DDLHistoryTool"
        Me.Text = "TSQL DDL Code History Tool"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.splitTree.Panel1.ResumeLayout(False)
        Me.splitTree.Panel2.ResumeLayout(False)
        CType(Me.splitTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitTree.ResumeLayout(False)
        Me.SplitHistory.Panel1.ResumeLayout(False)
        Me.SplitHistory.Panel2.ResumeLayout(False)
        CType(Me.SplitHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitHistory.ResumeLayout(False)
        Me.SplitCode.Panel1.ResumeLayout(False)
        Me.SplitCode.Panel2.ResumeLayout(False)
        CType(Me.SplitCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitCode.ResumeLayout(False)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRedGate.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHistory.ResumeLayout(False)
        Me.tabDDLHistory.ResumeLayout(False)
        CType(Me.gvHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDDLHistoryWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMaxRows.ResumeLayout(False)
        Me.pnlMaxRows.PerformLayout()
        Me.tsHistory.ResumeLayout(False)
        Me.tsHistory.PerformLayout()
        Me.tabSnapshotHistory.ResumeLayout(False)
        CType(Me.gvSnapshotHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxCopy.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.tsbCollapse.ResumeLayout(False)
        Me.tsbCollapse.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
