<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Settings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDiffmergePath = New System.Windows.Forms.TextBox()
        Me.bttnOpenDiffmerge = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSSMSPath = New System.Windows.Forms.TextBox()
        Me.bttnOpenSSMS = New System.Windows.Forms.Button()
        Me.bttnDiffMergeDownload = New System.Windows.Forms.Button()
        Me.numMaxRows = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.bttnOK = New System.Windows.Forms.Button()
        Me.bttnCancel = New System.Windows.Forms.Button()
        Me.chkSchemaFolders = New System.Windows.Forms.CheckBox()
        Me.chkAlphabetFolders = New System.Windows.Forms.CheckBox()
        Me.chkLineNumbers = New System.Windows.Forms.CheckBox()
        Me.txtQuickCompareTemp = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.bttnOpenQCTempPath = New System.Windows.Forms.Button()
        Me.bttnExportPath = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtExportPath = New System.Windows.Forms.TextBox()
        Me.tabSettings = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.tabTree = New System.Windows.Forms.TabPage()
        Me.numSchemaMinObjectCount = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.numAlphabetMinObjectCount = New System.Windows.Forms.NumericUpDown()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.chkAutoDiffMerge = New System.Windows.Forms.CheckBox()
        Me.chkEnableRedgate = New System.Windows.Forms.CheckBox()
        Me.bttnRedGateDownload = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.bttnOpenSQLCompare = New System.Windows.Forms.Button()
        Me.txtSQLCompare = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.numMaxRows, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSettings.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.tabTree.SuspendLayout()
        CType(Me.numSchemaMinObjectCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAlphabetMinObjectCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Diff Merge Tool:"
        Me.ToolTip1.SetToolTip(Me.Label1, "Tool to use for difference comparisons (Path to exe)")
        '
        'txtDiffmergePath
        '
        Me.txtDiffmergePath.Location = New System.Drawing.Point(196, 10)
        Me.txtDiffmergePath.Name = "txtDiffmergePath"
        Me.txtDiffmergePath.Size = New System.Drawing.Size(247, 20)
        Me.txtDiffmergePath.TabIndex = 1
        '
        'bttnOpenDiffmerge
        '
        Me.bttnOpenDiffmerge.Image = My.Resources.Resources.folder
        Me.bttnOpenDiffmerge.Location = New System.Drawing.Point(449, 7)
        Me.bttnOpenDiffmerge.Name = "bttnOpenDiffmerge"
        Me.bttnOpenDiffmerge.Size = New System.Drawing.Size(25, 25)
        Me.bttnOpenDiffmerge.TabIndex = 2
        Me.bttnOpenDiffmerge.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "SQL Server Management Studio"
        Me.ToolTip1.SetToolTip(Me.Label2, "Path to SQL Server Management Studio Tool")
        '
        'txtSSMSPath
        '
        Me.txtSSMSPath.Location = New System.Drawing.Point(196, 57)
        Me.txtSSMSPath.Name = "txtSSMSPath"
        Me.txtSSMSPath.Size = New System.Drawing.Size(247, 20)
        Me.txtSSMSPath.TabIndex = 4
        '
        'bttnOpenSSMS
        '
        Me.bttnOpenSSMS.Image = My.Resources.Resources.folder
        Me.bttnOpenSSMS.Location = New System.Drawing.Point(449, 54)
        Me.bttnOpenSSMS.Name = "bttnOpenSSMS"
        Me.bttnOpenSSMS.Size = New System.Drawing.Size(25, 25)
        Me.bttnOpenSSMS.TabIndex = 5
        Me.bttnOpenSSMS.UseVisualStyleBackColor = True
        '
        'bttnDiffMergeDownload
        '
        Me.bttnDiffMergeDownload.Image = My.Resources.Resources.download
        Me.bttnDiffMergeDownload.Location = New System.Drawing.Point(480, 6)
        Me.bttnDiffMergeDownload.Name = "bttnDiffMergeDownload"
        Me.bttnDiffMergeDownload.Size = New System.Drawing.Size(25, 25)
        Me.bttnDiffMergeDownload.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.bttnDiffMergeDownload, "Click to download SourceGear DiffMerge")
        Me.bttnDiffMergeDownload.UseVisualStyleBackColor = True
        '
        'numMaxRows
        '
        Me.numMaxRows.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numMaxRows.Location = New System.Drawing.Point(175, 62)
        Me.numMaxRows.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numMaxRows.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numMaxRows.Name = "numMaxRows"
        Me.numMaxRows.Size = New System.Drawing.Size(97, 20)
        Me.numMaxRows.TabIndex = 28
        Me.numMaxRows.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 13)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Default Page Size:"
        Me.ToolTip1.SetToolTip(Me.Label3, "Default maximum number of rows to show in the DDL history grid.")
        '
        'bttnOK
        '
        Me.bttnOK.Location = New System.Drawing.Point(384, 226)
        Me.bttnOK.Name = "bttnOK"
        Me.bttnOK.Size = New System.Drawing.Size(75, 23)
        Me.bttnOK.TabIndex = 30
        Me.bttnOK.Text = "OK"
        Me.bttnOK.UseVisualStyleBackColor = True
        '
        'bttnCancel
        '
        Me.bttnCancel.Location = New System.Drawing.Point(465, 226)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(75, 23)
        Me.bttnCancel.TabIndex = 31
        Me.bttnCancel.Text = "Cancel"
        Me.bttnCancel.UseVisualStyleBackColor = True
        '
        'chkSchemaFolders
        '
        Me.chkSchemaFolders.AutoSize = True
        Me.chkSchemaFolders.Location = New System.Drawing.Point(6, 13)
        Me.chkSchemaFolders.Name = "chkSchemaFolders"
        Me.chkSchemaFolders.Size = New System.Drawing.Size(102, 17)
        Me.chkSchemaFolders.TabIndex = 32
        Me.chkSchemaFolders.Text = "Schema Folders"
        Me.ToolTip1.SetToolTip(Me.chkSchemaFolders, resources.GetString("chkSchemaFolders.ToolTip"))
        Me.chkSchemaFolders.UseVisualStyleBackColor = True
        '
        'chkAlphabetFolders
        '
        Me.chkAlphabetFolders.AutoSize = True
        Me.chkAlphabetFolders.Enabled = False
        Me.chkAlphabetFolders.Location = New System.Drawing.Point(6, 57)
        Me.chkAlphabetFolders.Name = "chkAlphabetFolders"
        Me.chkAlphabetFolders.Size = New System.Drawing.Size(105, 17)
        Me.chkAlphabetFolders.TabIndex = 33
        Me.chkAlphabetFolders.Text = "Alphabet Folders"
        Me.ToolTip1.SetToolTip(Me.chkAlphabetFolders, resources.GetString("chkAlphabetFolders.ToolTip"))
        Me.chkAlphabetFolders.UseVisualStyleBackColor = True
        '
        'chkLineNumbers
        '
        Me.chkLineNumbers.AutoSize = True
        Me.chkLineNumbers.Location = New System.Drawing.Point(175, 88)
        Me.chkLineNumbers.Name = "chkLineNumbers"
        Me.chkLineNumbers.Size = New System.Drawing.Size(89, 17)
        Me.chkLineNumbers.TabIndex = 34
        Me.chkLineNumbers.Text = "Line numbers"
        Me.ToolTip1.SetToolTip(Me.chkLineNumbers, "Show line numbers in code windows")
        Me.chkLineNumbers.UseVisualStyleBackColor = True
        '
        'txtQuickCompareTemp
        '
        Me.txtQuickCompareTemp.Location = New System.Drawing.Point(175, 10)
        Me.txtQuickCompareTemp.Name = "txtQuickCompareTemp"
        Me.txtQuickCompareTemp.Size = New System.Drawing.Size(268, 20)
        Me.txtQuickCompareTemp.TabIndex = 35
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 13)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Temp Path"
        Me.ToolTip1.SetToolTip(Me.Label4, "The temporary export location used by the Quick Compare feature")
        '
        'bttnOpenQCTempPath
        '
        Me.bttnOpenQCTempPath.Image = My.Resources.Resources.folder
        Me.bttnOpenQCTempPath.Location = New System.Drawing.Point(449, 7)
        Me.bttnOpenQCTempPath.Name = "bttnOpenQCTempPath"
        Me.bttnOpenQCTempPath.Size = New System.Drawing.Size(25, 25)
        Me.bttnOpenQCTempPath.TabIndex = 37
        Me.bttnOpenQCTempPath.UseVisualStyleBackColor = True
        '
        'bttnExportPath
        '
        Me.bttnExportPath.Image = My.Resources.Resources.folder
        Me.bttnExportPath.Location = New System.Drawing.Point(449, 33)
        Me.bttnExportPath.Name = "bttnExportPath"
        Me.bttnExportPath.Size = New System.Drawing.Size(25, 25)
        Me.bttnExportPath.TabIndex = 40
        Me.bttnExportPath.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(99, 13)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Export Default Path"
        Me.ToolTip1.SetToolTip(Me.Label5, "Default export location for manual exports")
        '
        'txtExportPath
        '
        Me.txtExportPath.Location = New System.Drawing.Point(175, 36)
        Me.txtExportPath.Name = "txtExportPath"
        Me.txtExportPath.Size = New System.Drawing.Size(268, 20)
        Me.txtExportPath.TabIndex = 38
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me.TabPage1)
        Me.tabSettings.Controls.Add(Me.tabTree)
        Me.tabSettings.Controls.Add(Me.TabPage2)
        Me.tabSettings.Location = New System.Drawing.Point(12, 12)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.SelectedIndex = 0
        Me.tabSettings.Size = New System.Drawing.Size(528, 208)
        Me.tabSettings.TabIndex = 41
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.bttnExportPath)
        Me.TabPage1.Controls.Add(Me.chkLineNumbers)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtQuickCompareTemp)
        Me.TabPage1.Controls.Add(Me.numMaxRows)
        Me.TabPage1.Controls.Add(Me.bttnOpenQCTempPath)
        Me.TabPage1.Controls.Add(Me.txtExportPath)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(520, 182)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Main"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'tabTree
        '
        Me.tabTree.Controls.Add(Me.numSchemaMinObjectCount)
        Me.tabTree.Controls.Add(Me.Label7)
        Me.tabTree.Controls.Add(Me.Label6)
        Me.tabTree.Controls.Add(Me.numAlphabetMinObjectCount)
        Me.tabTree.Controls.Add(Me.chkSchemaFolders)
        Me.tabTree.Controls.Add(Me.chkAlphabetFolders)
        Me.tabTree.Location = New System.Drawing.Point(4, 22)
        Me.tabTree.Name = "tabTree"
        Me.tabTree.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTree.Size = New System.Drawing.Size(520, 182)
        Me.tabTree.TabIndex = 1
        Me.tabTree.Text = "Tree"
        Me.tabTree.UseVisualStyleBackColor = True
        '
        'numSchemaMinObjectCount
        '
        Me.numSchemaMinObjectCount.Enabled = False
        Me.numSchemaMinObjectCount.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numSchemaMinObjectCount.Location = New System.Drawing.Point(163, 31)
        Me.numSchemaMinObjectCount.Maximum = New Decimal(New Integer() {50000, 0, 0, 0})
        Me.numSchemaMinObjectCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numSchemaMinObjectCount.Name = "numSchemaMinObjectCount"
        Me.numSchemaMinObjectCount.Size = New System.Drawing.Size(97, 20)
        Me.numSchemaMinObjectCount.TabIndex = 38
        Me.numSchemaMinObjectCount.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(44, 33)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(113, 13)
        Me.Label7.TabIndex = 37
        Me.Label7.Text = "Minimum object count:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(44, 78)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Minimum object count:"
        '
        'numAlphabetMinObjectCount
        '
        Me.numAlphabetMinObjectCount.Enabled = False
        Me.numAlphabetMinObjectCount.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numAlphabetMinObjectCount.Location = New System.Drawing.Point(163, 76)
        Me.numAlphabetMinObjectCount.Maximum = New Decimal(New Integer() {50000, 0, 0, 0})
        Me.numAlphabetMinObjectCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numAlphabetMinObjectCount.Name = "numAlphabetMinObjectCount"
        Me.numAlphabetMinObjectCount.Size = New System.Drawing.Size(97, 20)
        Me.numAlphabetMinObjectCount.TabIndex = 35
        Me.numAlphabetMinObjectCount.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkAutoDiffMerge)
        Me.TabPage2.Controls.Add(Me.chkEnableRedgate)
        Me.TabPage2.Controls.Add(Me.bttnRedGateDownload)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.bttnOpenSQLCompare)
        Me.TabPage2.Controls.Add(Me.txtSQLCompare)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.txtDiffmergePath)
        Me.TabPage2.Controls.Add(Me.txtSSMSPath)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.bttnDiffMergeDownload)
        Me.TabPage2.Controls.Add(Me.bttnOpenDiffmerge)
        Me.TabPage2.Controls.Add(Me.bttnOpenSSMS)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(520, 182)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Tools"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkAutoDiffMerge
        '
        Me.chkAutoDiffMerge.AutoSize = True
        Me.chkAutoDiffMerge.Location = New System.Drawing.Point(196, 36)
        Me.chkAutoDiffMerge.Name = "chkAutoDiffMerge"
        Me.chkAutoDiffMerge.Size = New System.Drawing.Size(172, 17)
        Me.chkAutoDiffMerge.TabIndex = 12
        Me.chkAutoDiffMerge.Text = "Automatically launch diff merge"
        Me.ToolTip1.SetToolTip(Me.chkAutoDiffMerge, "Launch diffmerge automatically when running a quick compare")
        Me.chkAutoDiffMerge.UseVisualStyleBackColor = True
        '
        'chkEnableRedgate
        '
        Me.chkEnableRedgate.AutoSize = True
        Me.chkEnableRedgate.Location = New System.Drawing.Point(175, 87)
        Me.chkEnableRedgate.Name = "chkEnableRedgate"
        Me.chkEnableRedgate.Size = New System.Drawing.Size(15, 14)
        Me.chkEnableRedgate.TabIndex = 11
        Me.chkEnableRedgate.UseVisualStyleBackColor = True
        '
        'bttnRedGateDownload
        '
        Me.bttnRedGateDownload.Image = My.Resources.Resources.download
        Me.bttnRedGateDownload.Location = New System.Drawing.Point(480, 81)
        Me.bttnRedGateDownload.Name = "bttnRedGateDownload"
        Me.bttnRedGateDownload.Size = New System.Drawing.Size(25, 25)
        Me.bttnRedGateDownload.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.bttnRedGateDownload, "Click to download SourceGear DiffMerge")
        Me.bttnRedGateDownload.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 87)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(125, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Red Gate SQL Compare:"
        '
        'bttnOpenSQLCompare
        '
        Me.bttnOpenSQLCompare.Image = My.Resources.Resources.folder
        Me.bttnOpenSQLCompare.Location = New System.Drawing.Point(449, 81)
        Me.bttnOpenSQLCompare.Name = "bttnOpenSQLCompare"
        Me.bttnOpenSQLCompare.Size = New System.Drawing.Size(25, 25)
        Me.bttnOpenSQLCompare.TabIndex = 8
        Me.bttnOpenSQLCompare.UseVisualStyleBackColor = True
        '
        'txtSQLCompare
        '
        Me.txtSQLCompare.Location = New System.Drawing.Point(196, 84)
        Me.txtSQLCompare.Name = "txtSQLCompare"
        Me.txtSQLCompare.Size = New System.Drawing.Size(247, 20)
        Me.txtSQLCompare.TabIndex = 7
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'Settings
        '
        Me.AcceptButton = Me.bttnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(552, 259)
        Me.Controls.Add(Me.tabSettings)
        Me.Controls.Add(Me.bttnCancel)
        Me.Controls.Add(Me.bttnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        CType(Me.numMaxRows, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSettings.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.tabTree.ResumeLayout(False)
        Me.tabTree.PerformLayout()
        CType(Me.numSchemaMinObjectCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAlphabetMinObjectCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDiffmergePath As System.Windows.Forms.TextBox
    Friend WithEvents bttnOpenDiffmerge As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSSMSPath As System.Windows.Forms.TextBox
    Friend WithEvents bttnOpenSSMS As System.Windows.Forms.Button
    Friend WithEvents bttnDiffMergeDownload As System.Windows.Forms.Button
    Friend WithEvents numMaxRows As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bttnOK As System.Windows.Forms.Button
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents chkSchemaFolders As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlphabetFolders As System.Windows.Forms.CheckBox
    Friend WithEvents chkLineNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents txtQuickCompareTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents bttnOpenQCTempPath As System.Windows.Forms.Button
    Friend WithEvents bttnExportPath As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtExportPath As System.Windows.Forms.TextBox
    Friend WithEvents tabSettings As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tabTree As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents numAlphabetMinObjectCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents numSchemaMinObjectCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents bttnOpenSQLCompare As System.Windows.Forms.Button
    Friend WithEvents txtSQLCompare As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents bttnRedGateDownload As System.Windows.Forms.Button
    Friend WithEvents chkEnableRedgate As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoDiffMerge As System.Windows.Forms.CheckBox
End Class
