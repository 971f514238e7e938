<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiPicker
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MultiPicker))
        Me.chkItems = New System.Windows.Forms.CheckedListBox()
        Me.bttnOK = New System.Windows.Forms.Button()
        Me.All = New System.Windows.Forms.LinkLabel()
        Me.lnkNone = New System.Windows.Forms.LinkLabel()
        Me.lnkInvert = New System.Windows.Forms.LinkLabel()
        Me.bttnCancel = New System.Windows.Forms.Button()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'chkItems
        '
        Me.chkItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkItems.CheckOnClick = True
        Me.chkItems.FormattingEnabled = True
        Me.chkItems.Location = New System.Drawing.Point(15, 38)
        Me.chkItems.Name = "chkItems"
        Me.chkItems.Size = New System.Drawing.Size(282, 154)
        Me.chkItems.TabIndex = 1
        '
        'bttnOK
        '
        Me.bttnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bttnOK.Location = New System.Drawing.Point(141, 214)
        Me.bttnOK.Name = "bttnOK"
        Me.bttnOK.Size = New System.Drawing.Size(75, 23)
        Me.bttnOK.TabIndex = 5
        Me.bttnOK.Text = "OK"
        Me.bttnOK.UseVisualStyleBackColor = True
        '
        'All
        '
        Me.All.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.All.AutoSize = True
        Me.All.Location = New System.Drawing.Point(12, 195)
        Me.All.Name = "All"
        Me.All.Size = New System.Drawing.Size(18, 13)
        Me.All.TabIndex = 2
        Me.All.TabStop = True
        Me.All.Text = "All"
        '
        'lnkNone
        '
        Me.lnkNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkNone.AutoSize = True
        Me.lnkNone.Location = New System.Drawing.Point(36, 195)
        Me.lnkNone.Name = "lnkNone"
        Me.lnkNone.Size = New System.Drawing.Size(33, 13)
        Me.lnkNone.TabIndex = 3
        Me.lnkNone.TabStop = True
        Me.lnkNone.Text = "None"
        '
        'lnkInvert
        '
        Me.lnkInvert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkInvert.AutoSize = True
        Me.lnkInvert.Location = New System.Drawing.Point(75, 195)
        Me.lnkInvert.Name = "lnkInvert"
        Me.lnkInvert.Size = New System.Drawing.Size(34, 13)
        Me.lnkInvert.TabIndex = 4
        Me.lnkInvert.TabStop = True
        Me.lnkInvert.Text = "Invert"
        '
        'bttnCancel
        '
        Me.bttnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bttnCancel.Location = New System.Drawing.Point(222, 214)
        Me.bttnCancel.Name = "bttnCancel"
        Me.bttnCancel.Size = New System.Drawing.Size(75, 23)
        Me.bttnCancel.TabIndex = 6
        Me.bttnCancel.Text = "Cancel"
        Me.bttnCancel.UseVisualStyleBackColor = True
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(62, 12)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(136, 20)
        Me.txtSearch.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Search:"
        '
        'MultiPicker
        '
        Me.AcceptButton = Me.bttnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(309, 249)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.bttnCancel)
        Me.Controls.Add(Me.lnkInvert)
        Me.Controls.Add(Me.lnkNone)
        Me.Controls.Add(Me.All)
        Me.Controls.Add(Me.bttnOK)
        Me.Controls.Add(Me.chkItems)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(267, 280)
        Me.Name = "MultiPicker"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Items"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkItems As System.Windows.Forms.CheckedListBox
    Friend WithEvents bttnOK As System.Windows.Forms.Button
    Friend WithEvents All As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkNone As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkInvert As System.Windows.Forms.LinkLabel
    Friend WithEvents bttnCancel As System.Windows.Forms.Button
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
