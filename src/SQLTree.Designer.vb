<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SQLTree
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEventNotification = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuQuickCompare = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSnapshot = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedGateExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TreeView1
        '
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.HideSelection = False
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = 0
        Me.TreeView1.Size = New System.Drawing.Size(250, 400)
        Me.TreeView1.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSetup, Me.mnuEventNotification, Me.mnuQuickCompare, Me.mnuEditSnapshot, Me.mnuRedGateExport})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(220, 114)
        '
        'mnuSetup
        '
        Me.mnuSetup.Name = "mnuSetup"
        Me.mnuSetup.Size = New System.Drawing.Size(219, 22)
        Me.mnuSetup.Text = "Setup Code History..."
        '
        'mnuEventNotification
        '
        Me.mnuEventNotification.Name = "mnuEventNotification"
        Me.mnuEventNotification.Size = New System.Drawing.Size(219, 22)
        Me.mnuEventNotification.Text = "Event Notification Setup..."
        '
        'mnuQuickCompare
        '
        Me.mnuQuickCompare.DropDownItems.Add("...")
        Me.mnuQuickCompare.Name = "mnuQuickCompare"
        Me.mnuQuickCompare.Size = New System.Drawing.Size(219, 22)
        Me.mnuQuickCompare.Text = "Quick Compare"
        '
        'mnuEditSnapshot
        '
        Me.mnuEditSnapshot.Name = "mnuEditSnapshot"
        Me.mnuEditSnapshot.Size = New System.Drawing.Size(219, 22)
        Me.mnuEditSnapshot.Text = "Edit Snapshot..."
        '
        'mnuRedGateExport
        '
        Me.mnuRedGateExport.Name = "mnuRedGateExport"
        Me.mnuRedGateExport.Size = New System.Drawing.Size(219, 22)
        Me.mnuRedGateExport.Text = "Red Gate Export..."
        '
        'SQLTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TreeView1)
        Me.Name = "SQLTree"
        Me.Size = New System.Drawing.Size(250, 400)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEventNotification As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuickCompare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditSnapshot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedGateExport As System.Windows.Forms.ToolStripMenuItem

End Class
