<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeViewer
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
        Me.txtCode = New ICSharpCode.TextEditor.TextEditorControl()
        Me.bttnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtCode
        '
        Me.txtCode.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCode.Location = New System.Drawing.Point(12, 12)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(660, 400)
        Me.txtCode.TabIndex = 0
        '
        'bttnClose
        '
        Me.bttnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bttnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bttnClose.Location = New System.Drawing.Point(597, 420)
        Me.bttnClose.Name = "bttnClose"
        Me.bttnClose.Size = New System.Drawing.Size(75, 23)
        Me.bttnClose.TabIndex = 1
        Me.bttnClose.Text = "Close"
        Me.bttnClose.UseVisualStyleBackColor = True
        '
        'CodeViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bttnClose
        Me.ClientSize = New System.Drawing.Size(684, 455)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "T-SQL Code"
        Me.Controls.Add(Me.bttnClose)
        Me.Controls.Add(Me.txtCode)
        Me.Name = "CodeViewer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtCode As ICSharpCode.TextEditor.TextEditorControl
    Friend WithEvents bttnClose As System.Windows.Forms.Button
End Class
