<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupWizard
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
	Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SetupWizard))
	Me.TextBox1 = New System.Windows.Forms.TextBox()
	Me.Label1 = New System.Windows.Forms.Label()
	Me.txtLDF = New System.Windows.Forms.TextBox()
	Me.Label2 = New System.Windows.Forms.Label()
	Me.Label3 = New System.Windows.Forms.Label()
	Me.txtMDF = New System.Windows.Forms.TextBox()
	Me.chkDefault = New System.Windows.Forms.CheckBox()
	Me.Splitter1 = New System.Windows.Forms.Splitter()
	Me.bttnCreateDatabase = New System.Windows.Forms.Button()
	Me.Label4 = New System.Windows.Forms.Label()
	Me.PictureBox1 = New System.Windows.Forms.PictureBox()
	Me.bttnCancel = New System.Windows.Forms.Button()
	Me.bttnPreview = New System.Windows.Forms.Button()
	CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
	Me.SuspendLayout()
	'
	'TextBox1
	'
	Me.TextBox1.Enabled = False
	Me.TextBox1.Location = New System.Drawing.Point(172, 56)
	Me.TextBox1.Name = "TextBox1"
	Me.TextBox1.Size = New System.Drawing.Size(232, 20)
	Me.TextBox1.TabIndex = 0
	Me.TextBox1.Text = "zzCodeHistory"
	'
	'Label1
	'
	Me.Label1.AutoSize = True
	Me.Label1.Location = New System.Drawing.Point(65, 59)
	Me.Label1.Name = "Label1"
	Me.Label1.Size = New System.Drawing.Size(87, 13)
	Me.Label1.TabIndex = 1
	Me.Label1.Text = "Database Name:"
	'
	'txtLDF
	'
	Me.txtLDF.Enabled = False
	Me.txtLDF.Location = New System.Drawing.Point(172, 111)
	Me.txtLDF.MaxLength = 255
	Me.txtLDF.Name = "txtLDF"
	Me.txtLDF.Size = New System.Drawing.Size(232, 20)
	Me.txtLDF.TabIndex = 2
	'
	'Label2
	'
	Me.Label2.AutoSize = True
	Me.Label2.Location = New System.Drawing.Point(65, 114)
	Me.Label2.Name = "Label2"
	Me.Label2.Size = New System.Drawing.Size(74, 13)
	Me.Label2.TabIndex = 3
	Me.Label2.Text = "LDF File Path:"
	'
	'Label3
	'
	Me.Label3.AutoSize = True
	Me.Label3.Location = New System.Drawing.Point(65, 88)
	Me.Label3.Name = "Label3"
	Me.Label3.Size = New System.Drawing.Size(77, 13)
	Me.Label3.TabIndex = 4
	Me.Label3.Text = "MDF File Path:"
	'
	'txtMDF
	'
	Me.txtMDF.Enabled = False
	Me.txtMDF.Location = New System.Drawing.Point(172, 85)
	Me.txtMDF.MaxLength = 255
	Me.txtMDF.Name = "txtMDF"
	Me.txtMDF.Size = New System.Drawing.Size(232, 20)
	Me.txtMDF.TabIndex = 1
	'
	'chkDefault
	'
	Me.chkDefault.AutoSize = True
	Me.chkDefault.Checked = True
	Me.chkDefault.CheckState = System.Windows.Forms.CheckState.Checked
	Me.chkDefault.Location = New System.Drawing.Point(172, 137)
	Me.chkDefault.Name = "chkDefault"
	Me.chkDefault.Size = New System.Drawing.Size(126, 17)
	Me.chkDefault.TabIndex = 3
	Me.chkDefault.Text = "Use Instance Default"
	Me.chkDefault.UseVisualStyleBackColor = True
	'
	'Splitter1
	'
	Me.Splitter1.Location = New System.Drawing.Point(0, 0)
	Me.Splitter1.Name = "Splitter1"
	Me.Splitter1.Size = New System.Drawing.Size(3, 234)
	Me.Splitter1.TabIndex = 8
	Me.Splitter1.TabStop = False
	'
	'bttnCreateDatabase
	'
	Me.bttnCreateDatabase.Location = New System.Drawing.Point(194, 188)
	Me.bttnCreateDatabase.Name = "bttnCreateDatabase"
	Me.bttnCreateDatabase.Size = New System.Drawing.Size(131, 23)
	Me.bttnCreateDatabase.TabIndex = 5
	Me.bttnCreateDatabase.Text = "Create Database"
	Me.bttnCreateDatabase.UseVisualStyleBackColor = True
	'
	'Label4
	'
	Me.Label4.AutoSize = True
	Me.Label4.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
	Me.Label4.Location = New System.Drawing.Point(63, 9)
	Me.Label4.Name = "Label4"
	Me.Label4.Size = New System.Drawing.Size(194, 27)
	Me.Label4.TabIndex = 10
	Me.Label4.Text = "Create Database"
	'
	'PictureBox1
	'
	Me.PictureBox1.Image = My.Resources.Resources.data_add
	Me.PictureBox1.Location = New System.Drawing.Point(9, 4)
	Me.PictureBox1.Name = "PictureBox1"
	Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
	Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
	Me.PictureBox1.TabIndex = 11
	Me.PictureBox1.TabStop = False
	'
	'bttnCancel
	'
	Me.bttnCancel.Location = New System.Drawing.Point(331, 188)
	Me.bttnCancel.Name = "bttnCancel"
	Me.bttnCancel.Size = New System.Drawing.Size(75, 23)
	Me.bttnCancel.TabIndex = 6
	Me.bttnCancel.Text = "Cancel"
	Me.bttnCancel.UseVisualStyleBackColor = True
	'
	'bttnPreview
	'
	Me.bttnPreview.Location = New System.Drawing.Point(68, 188)
	Me.bttnPreview.Name = "bttnPreview"
	Me.bttnPreview.Size = New System.Drawing.Size(75, 23)
	Me.bttnPreview.TabIndex = 4
	Me.bttnPreview.Text = "Preview"
	Me.bttnPreview.UseVisualStyleBackColor = True
	'
	'SetupWizard
	'
	Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
	Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
	Me.ClientSize = New System.Drawing.Size(454, 234)
	Me.Controls.Add(Me.bttnPreview)
	Me.Controls.Add(Me.bttnCancel)
	Me.Controls.Add(Me.PictureBox1)
	Me.Controls.Add(Me.Label4)
	Me.Controls.Add(Me.bttnCreateDatabase)
	Me.Controls.Add(Me.Splitter1)
	Me.Controls.Add(Me.chkDefault)
	Me.Controls.Add(Me.txtMDF)
	Me.Controls.Add(Me.Label3)
	Me.Controls.Add(Me.Label2)
	Me.Controls.Add(Me.txtLDF)
	Me.Controls.Add(Me.Label1)
	Me.Controls.Add(Me.TextBox1)
	Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
	Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
	Me.MaximizeBox = False
	Me.MinimizeBox = False
	Me.Name = "SetupWizard"
	Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
	Me.Text = "Setup"
	CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
	Me.ResumeLayout(False)
	Me.PerformLayout()

	End Sub
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtLDF As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents txtMDF As System.Windows.Forms.TextBox
	Friend WithEvents chkDefault As System.Windows.Forms.CheckBox
	Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
	Friend WithEvents bttnCreateDatabase As System.Windows.Forms.Button
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents bttnCancel As System.Windows.Forms.Button
	Friend WithEvents bttnPreview As System.Windows.Forms.Button
End Class
