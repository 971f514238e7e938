Imports System.Data.SqlClient

''' <summary>
''' Asks for a server and a SQL Server login. The dialog closes with OK only once a connection with
''' them has opened.
''' </summary>
Public Class SQLConnect

    ''' <summary>
    ''' Built afresh on every read from the current text boxes: trimmed server, the master catalog,
    ''' and the login and password as typed. No integrated security is set, so it always describes a
    ''' SQL Server login.
    ''' </summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Dim builder As New SqlConnectionStringBuilder
            builder.DataSource = txtServer.Text.Trim()
            builder.InitialCatalog = "master"
            builder.UserID = txtLogin.Text
            builder.Password = txtPassword.Text
            Return builder.ConnectionString
        End Get
    End Property

    Private Sub bttnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnConnect.Click
        ' Only the server is trimmed before this check, so a login or password made of spaces
        ' counts as entered.
        If txtServer.Text.Trim().Length = 0 OrElse txtLogin.Text.Length = 0 OrElse txtPassword.Text.Length = 0 Then
            MessageBox.Show("Please enter the server, the login and the password", "Connect", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Cursor = Cursors.WaitCursor
        Try
            ' The connection only tests the details and is disposed at once. DialogResult is set
            ' only after Open succeeds, so a failed attempt leaves the dialog open for another
            ' try.
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
            End Using
            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageBox.Show("Unable to connect to " & txtServer.Text & ":" & vbCrLf & ex.Message, "Connect", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The cursor is restored whether the connection succeeds or fails.
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
