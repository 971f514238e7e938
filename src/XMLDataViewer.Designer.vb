<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLDataViewer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XMLDataViewer))
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabBrowser = New System.Windows.Forms.TabPage
        Me.tabPlain = New System.Windows.Forms.TabPage
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.bttnClose = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.tabBrowser.SuspendLayout()
        Me.tabPlain.SuspendLayout()
        Me.SuspendLayout()
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(3, 3)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(663, 448)
        Me.WebBrowser1.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabBrowser)
        Me.TabControl1.Controls.Add(Me.tabPlain)
        Me.TabControl1.Location = New System.Drawing.Point(0, 1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(677, 480)
        Me.TabControl1.TabIndex = 1
        '
        'tabBrowser
        '
        Me.tabBrowser.Controls.Add(Me.WebBrowser1)
        Me.tabBrowser.Location = New System.Drawing.Point(4, 22)
        Me.tabBrowser.Name = "tabBrowser"
        Me.tabBrowser.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBrowser.Size = New System.Drawing.Size(669, 454)
        Me.tabBrowser.TabIndex = 0
        Me.tabBrowser.Text = "XML Browser"
        Me.tabBrowser.UseVisualStyleBackColor = True
        '
        'tabPlain
        '
        Me.tabPlain.Controls.Add(Me.txtXML)
        Me.tabPlain.Location = New System.Drawing.Point(4, 22)
        Me.tabPlain.Name = "tabPlain"
        Me.tabPlain.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPlain.Size = New System.Drawing.Size(669, 454)
        Me.tabPlain.TabIndex = 1
        Me.tabPlain.Text = "Plain Text"
        Me.tabPlain.UseVisualStyleBackColor = True
        '
        'txtXML
        '
        Me.txtXML.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtXML.Location = New System.Drawing.Point(3, 3)
        Me.txtXML.Multiline = True
        Me.txtXML.Name = "txtXML"
        Me.txtXML.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtXML.Size = New System.Drawing.Size(663, 448)
        Me.txtXML.TabIndex = 0
        '
        'bttnClose
        '
        Me.bttnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bttnClose.Location = New System.Drawing.Point(589, 487)
        Me.bttnClose.Name = "bttnClose"
        Me.bttnClose.Size = New System.Drawing.Size(75, 23)
        Me.bttnClose.TabIndex = 2
        Me.bttnClose.Text = "&Close"
        Me.bttnClose.UseVisualStyleBackColor = True
        '
        'XMLDataViewer
        '
        Me.AcceptButton = Me.bttnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(676, 522)
        Me.Controls.Add(Me.bttnClose)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "XMLDataViewer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "XML Data Viewer"
        Me.TabControl1.ResumeLayout(False)
        Me.tabBrowser.ResumeLayout(False)
        Me.tabPlain.ResumeLayout(False)
        Me.tabPlain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabBrowser As System.Windows.Forms.TabPage
    Friend WithEvents tabPlain As System.Windows.Forms.TabPage
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents bttnClose As System.Windows.Forms.Button
End Class
