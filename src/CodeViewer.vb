''' <summary>
''' Shows a script, such as a preview of the T-SQL that is about to run.
''' </summary>
Public Class CodeViewer
    Public Property Code As String
        Get
            Return txtCode.Text
        End Get
        Set(ByVal value As String)
            txtCode.Text = value
        End Set
    End Property

    Public Property IsReadOnly As Boolean
        Get
            Return txtCode.IsReadOnly
        End Get
        Set(ByVal value As Boolean)
            txtCode.IsReadOnly = value
        End Set
    End Property
End Class
