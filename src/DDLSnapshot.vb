''' <summary>
''' Modal dialog that collects a name, a folder and notes for a new DDL snapshot. Its properties
''' read and write the text boxes directly, so a caller can pre-fill them and read them back. The
''' Create button sets DialogResult to OK only when validation passes, which leaves the dialog open
''' while a required field is empty.
''' </summary>
Public Class DDLSnapshot

    Public Property SnapshotName() As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal value As String)
            txtName.Text = value
        End Set
    End Property

    Public Property Folder() As String
        Get
            Return txtFolder.Text
        End Get
        Set(ByVal value As String)
            txtFolder.Text = value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return txtNotes.Text
        End Get
        Set(ByVal value As String)
            txtNotes.Text = value
        End Set
    End Property

    Private Sub bttnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCreate.Click
        If validateInput() Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Clears old error marks, then checks each required field separately so that both errors can
    ''' show at once. Notes may be empty.
    ''' </summary>
    Private Function validateInput() As Boolean
        ErrorProvider1.Clear()

        Dim errors As Integer = 0

        If txtName.Text.Length = 0 Then
            ErrorProvider1.SetError(txtName, "Snapshot name is required")
            errors += 1
        End If

        If txtFolder.Text.Length = 0 Then
            ErrorProvider1.SetError(txtFolder, "Folder name is required")
            errors += 1
        End If

        If errors = 0 Then
            Return True
        Else : Return False
        End If
    End Function
End Class
