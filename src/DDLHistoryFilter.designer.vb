<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DDLHistoryFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DDLHistoryFilter))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtmFrom = New System.Windows.Forms.DateTimePicker()
        Me.dtmTo = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkAuditDate = New System.Windows.Forms.CheckBox()
        Me.bttnApply = New System.Windows.Forms.Button()
        Me.bttnCancel = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lnkObjectType = New System.Windows.Forms.LinkLabel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkEventType = New System.Windows.Forms.LinkLabel()
        Me.lnkDatabases = New System.Windows.Forms.LinkLabel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lnkServers = New System.Windows.Forms.LinkLabel()
        Me.lnkLoginName = New System.Windows.Forms.LinkLabel()
        Me.lnkSchemas = New System.Windows.Forms.LinkLabel()
        Me.lnkObjectName = New System.Windows.Forms.LinkLabel()
        Me.lnkTargetObjectName = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Object Type:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 167)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Schema Name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 192)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Object Name:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 217)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Login Name:"
        '
        'dtmFrom
        '
        Me.dtmFrom.Enabled = False
        Me.dtmFrom.Location = New System.Drawing.Point(175, 12)
        Me.dtmFrom.Name = "dtmFrom"
        Me.dtmFrom.Size = New System.Drawing.Size(169, 20)
        Me.dtmFrom.TabIndex = 2
        '
        'dtmTo
        '
        Me.dtmTo.Enabled = False
        Me.dtmTo.Location = New System.Drawing.Point(175, 38)
        Me.dtmTo.Name = "dtmTo"
        Me.dtmTo.Size = New System.Drawing.Size(169, 20)
        Me.dtmTo.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Audit Date:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(109, 12)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(49, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Between"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(109, 38)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(25, 13)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "and"
        '
        'chkAuditDate
        '
        Me.chkAuditDate.AutoSize = True
        Me.chkAuditDate.Location = New System.Drawing.Point(350, 18)
        Me.chkAuditDate.Name = "chkAuditDate"
        Me.chkAuditDate.Size = New System.Drawing.Size(15, 14)
        Me.chkAuditDate.TabIndex = 1
        Me.chkAuditDate.UseVisualStyleBackColor = True
        '
        'bttnApply
        '
        Me.bttnApply.Location = New System.Drawing.Point(211, 282)
        Me.bttnApply.Name = "bttnApply"
        Me.bttnApply.Size = New System.Drawing.Size(75, 23)
        Me.bttnApply.TabIndex = 19
        Me.bttnApply.Text = "Apply Filter"
        Me.bttnApply.UseVisualStyleBackColor = True
        '
        'bttnCancel
        '
        Me.bttnCancel.Location = New System.Drawing.Point(290, 282)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(75, 23)
        Me.bttnCancel.TabIndex = 20
        Me.bttnCancel.Text = "Cancel"
        Me.bttnCancel.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(14, 242)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(106, 13)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Target Object Name:"
        '
        'lnkObjectType
        '
        Me.lnkObjectType.AutoSize = True
        Me.lnkObjectType.Location = New System.Drawing.Point(172, 117)
        Me.lnkObjectType.Name = "lnkObjectType"
        Me.lnkObjectType.Size = New System.Drawing.Size(26, 13)
        Me.lnkObjectType.TabIndex = 5
        Me.lnkObjectType.TabStop = True
        Me.lnkObjectType.Text = "{All}"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 142)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Event Type:"
        '
        'lnkEventType
        '
        Me.lnkEventType.AutoSize = True
        Me.lnkEventType.Location = New System.Drawing.Point(172, 142)
        Me.lnkEventType.Name = "lnkEventType"
        Me.lnkEventType.Size = New System.Drawing.Size(26, 13)
        Me.lnkEventType.TabIndex = 4
        Me.lnkEventType.TabStop = True
        Me.lnkEventType.Text = "{All}"
        '
        'lnkDatabases
        '
        Me.lnkDatabases.AutoSize = True
        Me.lnkDatabases.Location = New System.Drawing.Point(172, 92)
        Me.lnkDatabases.Name = "lnkDatabases"
        Me.lnkDatabases.Size = New System.Drawing.Size(26, 13)
        Me.lnkDatabases.TabIndex = 34
        Me.lnkDatabases.TabStop = True
        Me.lnkDatabases.Text = "{All}"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(14, 92)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(61, 13)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "Databases:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(14, 67)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(72, 13)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "Server Name:"
        '
        'lnkServers
        '
        Me.lnkServers.AutoSize = True
        Me.lnkServers.Location = New System.Drawing.Point(172, 67)
        Me.lnkServers.Name = "lnkServers"
        Me.lnkServers.Size = New System.Drawing.Size(26, 13)
        Me.lnkServers.TabIndex = 36
        Me.lnkServers.TabStop = True
        Me.lnkServers.Text = "{All}"
        '
        'lnkLoginName
        '
        Me.lnkLoginName.AutoSize = True
        Me.lnkLoginName.Location = New System.Drawing.Point(172, 217)
        Me.lnkLoginName.Name = "lnkLoginName"
        Me.lnkLoginName.Size = New System.Drawing.Size(26, 13)
        Me.lnkLoginName.TabIndex = 37
        Me.lnkLoginName.TabStop = True
        Me.lnkLoginName.Text = "{All}"
        '
        'lnkSchemas
        '
        Me.lnkSchemas.AutoSize = True
        Me.lnkSchemas.Location = New System.Drawing.Point(172, 167)
        Me.lnkSchemas.Name = "lnkSchemas"
        Me.lnkSchemas.Size = New System.Drawing.Size(26, 13)
        Me.lnkSchemas.TabIndex = 38
        Me.lnkSchemas.TabStop = True
        Me.lnkSchemas.Text = "{All}"
        '
        'lnkObjectName
        '
        Me.lnkObjectName.AutoSize = True
        Me.lnkObjectName.Location = New System.Drawing.Point(172, 192)
        Me.lnkObjectName.Name = "lnkObjectName"
        Me.lnkObjectName.Size = New System.Drawing.Size(26, 13)
        Me.lnkObjectName.TabIndex = 39
        Me.lnkObjectName.TabStop = True
        Me.lnkObjectName.Text = "{All}"
        '
        'lnkTargetObjectName
        '
        Me.lnkTargetObjectName.AutoSize = True
        Me.lnkTargetObjectName.Location = New System.Drawing.Point(172, 242)
        Me.lnkTargetObjectName.Name = "lnkTargetObjectName"
        Me.lnkTargetObjectName.Size = New System.Drawing.Size(26, 13)
        Me.lnkTargetObjectName.TabIndex = 40
        Me.lnkTargetObjectName.TabStop = True
        Me.lnkTargetObjectName.Text = "{All}"
        '
        'DDLHistoryFilter
        '
        Me.AcceptButton = Me.bttnApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 318)
        Me.Controls.Add(Me.lnkTargetObjectName)
        Me.Controls.Add(Me.lnkObjectName)
        Me.Controls.Add(Me.lnkSchemas)
        Me.Controls.Add(Me.lnkLoginName)
        Me.Controls.Add(Me.lnkServers)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lnkDatabases)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.lnkObjectType)
        Me.Controls.Add(Me.lnkEventType)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.bttnCancel)
        Me.Controls.Add(Me.bttnApply)
        Me.Controls.Add(Me.chkAuditDate)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.dtmTo)
        Me.Controls.Add(Me.dtmFrom)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DDLHistoryFilter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Filter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents dtmFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtmTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkAuditDate As System.Windows.Forms.CheckBox
    Friend WithEvents bttnApply As System.Windows.Forms.Button
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lnkObjectType As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkEventType As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkDatabases As System.Windows.Forms.LinkLabel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lnkServers As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkLoginName As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSchemas As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkObjectName As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkTargetObjectName As System.Windows.Forms.LinkLabel
End Class
