<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventNotificationSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EventNotificationSetup))
        Me.optRemove = New System.Windows.Forms.RadioButton()
        Me.optAddReplace = New System.Windows.Forms.RadioButton()
        Me.lnkEvents = New System.Windows.Forms.LinkLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bttnOK = New System.Windows.Forms.Button()
        Me.bttnCancel = New System.Windows.Forms.Button()
        Me.bttnPreview = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'optRemove
        '
        Me.optRemove.AutoSize = True
        Me.optRemove.Location = New System.Drawing.Point(99, 45)
        Me.optRemove.Name = "optRemove"
        Me.optRemove.Size = New System.Drawing.Size(152, 17)
        Me.optRemove.TabIndex = 0
        Me.optRemove.Text = "Remove Event Notification"
        Me.optRemove.UseVisualStyleBackColor = True
        '
        'optAddReplace
        '
        Me.optAddReplace.AutoSize = True
        Me.optAddReplace.Checked = True
        Me.optAddReplace.Location = New System.Drawing.Point(99, 12)
        Me.optAddReplace.Name = "optAddReplace"
        Me.optAddReplace.Size = New System.Drawing.Size(176, 17)
        Me.optAddReplace.TabIndex = 1
        Me.optAddReplace.TabStop = True
        Me.optAddReplace.Text = "Add/Replace Event Notification"
        Me.optAddReplace.UseVisualStyleBackColor = True
        '
        'lnkEvents
        '
        Me.lnkEvents.AutoSize = True
        Me.lnkEvents.Location = New System.Drawing.Point(96, 111)
        Me.lnkEvents.Name = "lnkEvents"
        Me.lnkEvents.Size = New System.Drawing.Size(180, 13)
        Me.lnkEvents.TabIndex = 2
        Me.lnkEvents.TabStop = True
        Me.lnkEvents.Text = "DDL_DATABASE_LEVEL_EVENTS"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(96, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Event Types:"
        '
        'bttnOK
        '
        Me.bttnOK.Location = New System.Drawing.Point(130, 164)
        Me.bttnOK.Name = "bttnOK"
        Me.bttnOK.Size = New System.Drawing.Size(75, 23)
        Me.bttnOK.TabIndex = 4
        Me.bttnOK.Text = "OK"
        Me.bttnOK.UseVisualStyleBackColor = True
        '
        'bttnCancel
        '
        Me.bttnCancel.Location = New System.Drawing.Point(211, 164)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(75, 23)
        Me.bttnCancel.TabIndex = 5
        Me.bttnCancel.Text = "Cancel"
        Me.bttnCancel.UseVisualStyleBackColor = True
        '
        'bttnPreview
        '
        Me.bttnPreview.Location = New System.Drawing.Point(12, 164)
        Me.bttnPreview.Name = "bttnPreview"
        Me.bttnPreview.Size = New System.Drawing.Size(75, 23)
        Me.bttnPreview.TabIndex = 6
        Me.bttnPreview.Text = "Preview"
        Me.bttnPreview.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.clock_preferences
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(58, 50)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'EventNotificationSetup
        '
        Me.AcceptButton = Me.bttnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(298, 204)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.bttnPreview)
        Me.Controls.Add(Me.bttnCancel)
        Me.Controls.Add(Me.bttnOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lnkEvents)
        Me.Controls.Add(Me.optAddReplace)
        Me.Controls.Add(Me.optRemove)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EventNotificationSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Event Notification"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optRemove As System.Windows.Forms.RadioButton
    Friend WithEvents optAddReplace As System.Windows.Forms.RadioButton
    Friend WithEvents lnkEvents As System.Windows.Forms.LinkLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents bttnOK As System.Windows.Forms.Button
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents bttnPreview As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
