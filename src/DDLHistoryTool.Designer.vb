<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DDLHistoryTool
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents splitTree As System.Windows.Forms.SplitContainer
    Friend WithEvents SqlTree1 As SQLTree
    Friend WithEvents SplitHistory As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitCode As System.Windows.Forms.SplitContainer
    Friend WithEvents gvHistory As System.Windows.Forms.DataGridView
    Friend WithEvents lblTSQL As System.Windows.Forms.Label
    Friend WithEvents lblClipboard As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveConnectionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxCopy As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbConnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDisconnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbClipboard As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDiffMerge As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSSMS As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCollapse As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbCollapseTree As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtCode1 As ICSharpCode.TextEditor.TextEditorControl
    Friend WithEvents txtCode2 As ICSharpCode.TextEditor.TextEditorControl
    Friend WithEvents tsbClearClipboard As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbBigDif As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDDLSnapshot As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbExport As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlMaxRows As System.Windows.Forms.Panel
    Friend WithEvents tabHistory As System.Windows.Forms.TabControl
    Friend WithEvents tabDDLHistory As System.Windows.Forms.TabPage
    Friend WithEvents tabSnapshotHistory As System.Windows.Forms.TabPage
    Friend WithEvents gvSnapshotHistory As System.Windows.Forms.DataGridView
    Friend WithEvents ReportViewer1 As Microsoft.Reporting.WinForms.ReportViewer
    Friend WithEvents SnapshotID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SnapshotName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SnapshotDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SnapshotCreatedBy As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DDLRef As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Notes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents picDDLHistoryWait As System.Windows.Forms.PictureBox
    Friend WithEvents tsHistory As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents tslPageNumber As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbFirst As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMoveLast As System.Windows.Forms.ToolStripButton
    Friend WithEvents tscPageSize As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents bttnOpenRedGateProject As System.Windows.Forms.Button
    Friend WithEvents pnlRedGate As System.Windows.Forms.Panel
    Friend WithEvents bttnSyncScript As System.Windows.Forms.Button
    Friend WithEvents AuditDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DatabaseName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LoginName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EventType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SchemaName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents XMLEventData As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents EventID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tsbFilter2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ComparePreviousToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DummyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents CompareLiveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyALLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tsbRefreshTable As System.Windows.Forms.ToolStripButton
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents bwVersionCheck As System.ComponentModel.BackgroundWorker
    Private WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser

    Dim filter As DDLCodeHistoryFilter
    Private snapshotImage As Image = My.Resources.camera1
    Private currentImage As Image = My.Resources.scroll
    Private historyImage As Image = My.Resources.history1
    Private IgnoreHistorySelectionChangedEvent As Boolean = False
    Private IgnoreSnapshotHistorySelectionChangedEvent As Boolean = False
    Dim dtHistory As System.Data.DataTable

    Private bwDDLHistory As AbortableBackgroundWorker
    Private historyError As Exception


    Private redgateProject, redgateSyncScript As String

    Private latestVersion As String
End Class
