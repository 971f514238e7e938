<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportConfig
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportConfig))
		Me.txtPath = New System.Windows.Forms.TextBox()
		Me.bttnOpenQCTempPath = New System.Windows.Forms.Button()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.txtFolder = New System.Windows.Forms.TextBox()
		Me.chkStoredProcedures = New System.Windows.Forms.CheckBox()
		Me.chkFunctions = New System.Windows.Forms.CheckBox()
		Me.chkTables = New System.Windows.Forms.CheckBox()
		Me.chkViews = New System.Windows.Forms.CheckBox()
		Me.chkDatabaseTriggers = New System.Windows.Forms.CheckBox()
		Me.chkAssemblies = New System.Windows.Forms.CheckBox()
		Me.chkAggregates = New System.Windows.Forms.CheckBox()
		Me.chkSynonyms = New System.Windows.Forms.CheckBox()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.chkTypes = New System.Windows.Forms.CheckBox()
		Me.chkAppRoles = New System.Windows.Forms.CheckBox()
		Me.chkRoles = New System.Windows.Forms.CheckBox()
		Me.chkUsers = New System.Windows.Forms.CheckBox()
		Me.chkSchemas = New System.Windows.Forms.CheckBox()
		Me.GroupBox2 = New System.Windows.Forms.GroupBox()
		Me.bttnExport = New System.Windows.Forms.Button()
		Me.bttnClose = New System.Windows.Forms.Button()
		Me.GroupBox1.SuspendLayout()
		Me.GroupBox2.SuspendLayout()
		Me.SuspendLayout()
		'
		'txtPath
		'
		Me.txtPath.Location = New System.Drawing.Point(106, 45)
		Me.txtPath.Name = "txtPath"
		Me.txtPath.Size = New System.Drawing.Size(219, 20)
		Me.txtPath.TabIndex = 1
		'
		'bttnOpenQCTempPath
		'
		Me.bttnOpenQCTempPath.Image = My.Resources.Resources.folder
		Me.bttnOpenQCTempPath.Location = New System.Drawing.Point(331, 42)
		Me.bttnOpenQCTempPath.Name = "bttnOpenQCTempPath"
		Me.bttnOpenQCTempPath.Size = New System.Drawing.Size(25, 25)
		Me.bttnOpenQCTempPath.TabIndex = 2
		Me.bttnOpenQCTempPath.UseVisualStyleBackColor = True
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(17, 48)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(53, 13)
		Me.Label1.TabIndex = 39
		Me.Label1.Text = "Create In:"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(17, 22)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(71, 13)
		Me.Label2.TabIndex = 40
		Me.Label2.Text = "Export Name:"
		'
		'txtFolder
		'
		Me.txtFolder.Location = New System.Drawing.Point(106, 19)
		Me.txtFolder.Name = "txtFolder"
		Me.txtFolder.Size = New System.Drawing.Size(219, 20)
		Me.txtFolder.TabIndex = 0
		'
		'chkStoredProcedures
		'
		Me.chkStoredProcedures.AutoSize = True
		Me.chkStoredProcedures.Checked = True
		Me.chkStoredProcedures.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkStoredProcedures.Location = New System.Drawing.Point(20, 19)
		Me.chkStoredProcedures.Name = "chkStoredProcedures"
		Me.chkStoredProcedures.Size = New System.Drawing.Size(114, 17)
		Me.chkStoredProcedures.TabIndex = 42
		Me.chkStoredProcedures.Text = "Stored Procedures"
		Me.chkStoredProcedures.UseVisualStyleBackColor = True
		'
		'chkFunctions
		'
		Me.chkFunctions.AutoSize = True
		Me.chkFunctions.Checked = True
		Me.chkFunctions.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkFunctions.Location = New System.Drawing.Point(20, 42)
		Me.chkFunctions.Name = "chkFunctions"
		Me.chkFunctions.Size = New System.Drawing.Size(72, 17)
		Me.chkFunctions.TabIndex = 43
		Me.chkFunctions.Text = "Functions"
		Me.chkFunctions.UseVisualStyleBackColor = True
		'
		'chkTables
		'
		Me.chkTables.AutoSize = True
		Me.chkTables.Checked = True
		Me.chkTables.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkTables.Location = New System.Drawing.Point(20, 65)
		Me.chkTables.Name = "chkTables"
		Me.chkTables.Size = New System.Drawing.Size(58, 17)
		Me.chkTables.TabIndex = 45
		Me.chkTables.Text = "Tables"
		Me.chkTables.UseVisualStyleBackColor = True
		'
		'chkViews
		'
		Me.chkViews.AutoSize = True
		Me.chkViews.Checked = True
		Me.chkViews.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkViews.Location = New System.Drawing.Point(20, 88)
		Me.chkViews.Name = "chkViews"
		Me.chkViews.Size = New System.Drawing.Size(54, 17)
		Me.chkViews.TabIndex = 46
		Me.chkViews.Text = "Views"
		Me.chkViews.UseVisualStyleBackColor = True
		'
		'chkDatabaseTriggers
		'
		Me.chkDatabaseTriggers.AutoSize = True
		Me.chkDatabaseTriggers.Checked = True
		Me.chkDatabaseTriggers.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkDatabaseTriggers.Location = New System.Drawing.Point(184, 88)
		Me.chkDatabaseTriggers.Name = "chkDatabaseTriggers"
		Me.chkDatabaseTriggers.Size = New System.Drawing.Size(113, 17)
		Me.chkDatabaseTriggers.TabIndex = 47
		Me.chkDatabaseTriggers.Text = "Database Triggers"
		Me.chkDatabaseTriggers.UseVisualStyleBackColor = True
		'
		'chkAssemblies
		'
		Me.chkAssemblies.AutoSize = True
		Me.chkAssemblies.Checked = True
		Me.chkAssemblies.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkAssemblies.Location = New System.Drawing.Point(184, 42)
		Me.chkAssemblies.Name = "chkAssemblies"
		Me.chkAssemblies.Size = New System.Drawing.Size(78, 17)
		Me.chkAssemblies.TabIndex = 48
		Me.chkAssemblies.Text = "Assemblies"
		Me.chkAssemblies.UseVisualStyleBackColor = True
		'
		'chkAggregates
		'
		Me.chkAggregates.AutoSize = True
		Me.chkAggregates.Checked = True
		Me.chkAggregates.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkAggregates.Location = New System.Drawing.Point(184, 65)
		Me.chkAggregates.Name = "chkAggregates"
		Me.chkAggregates.Size = New System.Drawing.Size(80, 17)
		Me.chkAggregates.TabIndex = 49
		Me.chkAggregates.Text = "Aggregates"
		Me.chkAggregates.UseVisualStyleBackColor = True
		'
		'chkSynonyms
		'
		Me.chkSynonyms.AutoSize = True
		Me.chkSynonyms.Checked = True
		Me.chkSynonyms.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkSynonyms.Location = New System.Drawing.Point(184, 19)
		Me.chkSynonyms.Name = "chkSynonyms"
		Me.chkSynonyms.Size = New System.Drawing.Size(74, 17)
		Me.chkSynonyms.TabIndex = 50
		Me.chkSynonyms.Text = "Synonyms"
		Me.chkSynonyms.UseVisualStyleBackColor = True
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.chkTypes)
		Me.GroupBox1.Controls.Add(Me.chkAppRoles)
		Me.GroupBox1.Controls.Add(Me.chkRoles)
		Me.GroupBox1.Controls.Add(Me.chkUsers)
		Me.GroupBox1.Controls.Add(Me.chkSchemas)
		Me.GroupBox1.Controls.Add(Me.chkStoredProcedures)
		Me.GroupBox1.Controls.Add(Me.chkDatabaseTriggers)
		Me.GroupBox1.Controls.Add(Me.chkAggregates)
		Me.GroupBox1.Controls.Add(Me.chkViews)
		Me.GroupBox1.Controls.Add(Me.chkSynonyms)
		Me.GroupBox1.Controls.Add(Me.chkTables)
		Me.GroupBox1.Controls.Add(Me.chkAssemblies)
		Me.GroupBox1.Controls.Add(Me.chkFunctions)
		Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(381, 186)
		Me.GroupBox1.TabIndex = 51
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "ObjectTypes"
		'
		'chkTypes
		'
		Me.chkTypes.AutoSize = True
		Me.chkTypes.Checked = True
		Me.chkTypes.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkTypes.Location = New System.Drawing.Point(19, 159)
		Me.chkTypes.Name = "chkTypes"
		Me.chkTypes.Size = New System.Drawing.Size(55, 17)
		Me.chkTypes.TabIndex = 55
		Me.chkTypes.Text = "Types"
		Me.chkTypes.UseVisualStyleBackColor = True
		'
		'chkAppRoles
		'
		Me.chkAppRoles.AutoSize = True
		Me.chkAppRoles.Checked = True
		Me.chkAppRoles.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkAppRoles.Location = New System.Drawing.Point(184, 135)
		Me.chkAppRoles.Name = "chkAppRoles"
		Me.chkAppRoles.Size = New System.Drawing.Size(108, 17)
		Me.chkAppRoles.TabIndex = 54
		Me.chkAppRoles.Text = "Application Roles"
		Me.chkAppRoles.UseVisualStyleBackColor = True
		'
		'chkRoles
		'
		Me.chkRoles.AutoSize = True
		Me.chkRoles.Checked = True
		Me.chkRoles.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkRoles.Location = New System.Drawing.Point(20, 136)
		Me.chkRoles.Name = "chkRoles"
		Me.chkRoles.Size = New System.Drawing.Size(102, 17)
		Me.chkRoles.TabIndex = 53
		Me.chkRoles.Text = "Database Roles"
		Me.chkRoles.UseVisualStyleBackColor = True
		'
		'chkUsers
		'
		Me.chkUsers.AutoSize = True
		Me.chkUsers.Checked = True
		Me.chkUsers.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkUsers.Location = New System.Drawing.Point(184, 112)
		Me.chkUsers.Name = "chkUsers"
		Me.chkUsers.Size = New System.Drawing.Size(53, 17)
		Me.chkUsers.TabIndex = 52
		Me.chkUsers.Text = "Users"
		Me.chkUsers.UseVisualStyleBackColor = True
		'
		'chkSchemas
		'
		Me.chkSchemas.AutoSize = True
		Me.chkSchemas.Checked = True
		Me.chkSchemas.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkSchemas.Location = New System.Drawing.Point(20, 112)
		Me.chkSchemas.Name = "chkSchemas"
		Me.chkSchemas.Size = New System.Drawing.Size(70, 17)
		Me.chkSchemas.TabIndex = 51
		Me.chkSchemas.Text = "Schemas"
		Me.chkSchemas.UseVisualStyleBackColor = True
		'
		'GroupBox2
		'
		Me.GroupBox2.Controls.Add(Me.txtPath)
		Me.GroupBox2.Controls.Add(Me.Label1)
		Me.GroupBox2.Controls.Add(Me.txtFolder)
		Me.GroupBox2.Controls.Add(Me.Label2)
		Me.GroupBox2.Controls.Add(Me.bttnOpenQCTempPath)
		Me.GroupBox2.Location = New System.Drawing.Point(12, 204)
		Me.GroupBox2.Name = "GroupBox2"
		Me.GroupBox2.Size = New System.Drawing.Size(381, 82)
		Me.GroupBox2.TabIndex = 52
		Me.GroupBox2.TabStop = False
		Me.GroupBox2.Text = "Export Destination"
		'
		'bttnExport
		'
		Me.bttnExport.Location = New System.Drawing.Point(237, 297)
		Me.bttnExport.Name = "bttnExport"
		Me.bttnExport.Size = New System.Drawing.Size(75, 23)
		Me.bttnExport.TabIndex = 53
		Me.bttnExport.Text = "OK"
		Me.bttnExport.UseVisualStyleBackColor = True
		'
		'bttnClose
		'
		Me.bttnClose.Location = New System.Drawing.Point(318, 297)
		Me.bttnClose.Name = "bttnClose"
		Me.bttnClose.Size = New System.Drawing.Size(75, 23)
		Me.bttnClose.TabIndex = 54
		Me.bttnClose.Text = "Cancel"
		Me.bttnClose.UseVisualStyleBackColor = True
		'
		'ExportConfig
		'
		Me.AcceptButton = Me.bttnExport
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(410, 332)
		Me.Controls.Add(Me.bttnClose)
		Me.Controls.Add(Me.bttnExport)
		Me.Controls.Add(Me.GroupBox2)
		Me.Controls.Add(Me.GroupBox1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "ExportConfig"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Export"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.GroupBox2.ResumeLayout(False)
		Me.GroupBox2.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents txtPath As System.Windows.Forms.TextBox
	Friend WithEvents bttnOpenQCTempPath As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtFolder As System.Windows.Forms.TextBox
	Friend WithEvents chkStoredProcedures As System.Windows.Forms.CheckBox
	Friend WithEvents chkFunctions As System.Windows.Forms.CheckBox
	Friend WithEvents chkTables As System.Windows.Forms.CheckBox
	Friend WithEvents chkViews As System.Windows.Forms.CheckBox
	Friend WithEvents chkDatabaseTriggers As System.Windows.Forms.CheckBox
	Friend WithEvents chkAssemblies As System.Windows.Forms.CheckBox
	Friend WithEvents chkAggregates As System.Windows.Forms.CheckBox
	Friend WithEvents chkSynonyms As System.Windows.Forms.CheckBox
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents bttnExport As System.Windows.Forms.Button
	Friend WithEvents bttnClose As System.Windows.Forms.Button
	Friend WithEvents chkRoles As System.Windows.Forms.CheckBox
	Friend WithEvents chkUsers As System.Windows.Forms.CheckBox
	Friend WithEvents chkSchemas As System.Windows.Forms.CheckBox
	Friend WithEvents chkAppRoles As System.Windows.Forms.CheckBox
	Friend WithEvents chkTypes As System.Windows.Forms.CheckBox
End Class
