' Stand-in for ICSharpCode.TextEditor's TextEditorControl: a multiline text box in a fixed-width
' font. ShowLineNumbers and ShowVRuler are kept; no gutter or ruler is drawn.
Public Class TextEditorControl
    Inherits UserControl

    Private ReadOnly _box As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                               .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9.0F), .AcceptsTab = True, .MaxLength = 0}

    Public Sub New()
        Controls.Add(_box)
        AddHandler _box.TextChanged, Sub(sender, e) OnTextChanged(e)
    End Sub

    <System.ComponentModel.Browsable(True)>
    Public Overrides Property Text As String
        Get
            Return _box.Text
        End Get
        Set(value As String)
            _box.Text = If(value, "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        End Set
    End Property

    Public Property IsReadOnly As Boolean
        Get
            Return _box.ReadOnly
        End Get
        Set(value As Boolean)
            _box.ReadOnly = value
        End Set
    End Property

    Public Property ShowLineNumbers As Boolean = True
    Public Property ShowVRuler As Boolean = True
End Class
