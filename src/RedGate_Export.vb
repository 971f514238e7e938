' Exports a database's schema by running the SQL Compare command line, producing either a scripts
' folder or a .snp snapshot file. The caller sets the four public connection fields before showing
' the dialog, and Load uses DatabaseName to propose an export name. OK validates the name and
' folder, builds the argument string, launches the tool and waits for it. DialogResult becomes OK
' only when the tool exits with code 0; any exception is shown in a message box instead.
Imports System.IO
Imports System.Text

Public Class RedGate_Export

    Public ServerName As String
    Public DatabaseName As String
    Public UserName As String
    Public Password As String

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub bttnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnBrowse.Click
        Using myDialog As New FolderBrowserDialog
            myDialog.SelectedPath = txtFolder.Text
            myDialog.ShowDialog()
            ' The result of ShowDialog is not checked, so after Cancel the box is rewritten with
            ' the path it was prefilled with.
            If myDialog.SelectedPath IsNot Nothing Then
                txtFolder.Text = myDialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub RedGate_Export_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtFolder.Text = GetDefaultExportPath()
        ' The suffix is a 14-digit timestamp running from the year down to the second, so exports
        ' made at different seconds get distinct names.
        txtName.Text = CleanFileName(DatabaseName) & "_" & Now.ToString( _
        "yyyyMMddHHmmss")
    End Sub

    Private Sub bttnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOK.Click
        Try
            validateInput()
            Export()
            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As FileNotFoundException
            MessageBox.Show("Unable to locate SQL Compare.  Please check that it's installed and the correct path is specified in the config.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub validateInput()
        If txtName.Text.Length = 0 Then
            Throw New Exception("Please enter a name for the export")
        End If

        ' Rejecting path separators here keeps the Path.Combine in Export inside the chosen
        ' folder.
        If txtName.Text.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
            Throw New Exception("Name contains invalid path characters")
        End If

        If Not Directory.Exists(txtFolder.Text) Then
            Throw New Exception("Please select a valid directory for the export")
        End If
    End Sub

    Private Sub Export()
        Dim params As New StringBuilder
        params.AppendFormat(" /Server1:""{0}""", ServerName)
        ' Only a non-Nothing UserName adds the login switches; an empty string still adds both,
        ' along with the Password as given.
        If UserName IsNot Nothing Then
            params.AppendFormat(" /UserName1:""{0}""", UserName)
            params.AppendFormat(" /Password1:""{0}""", Password)
        End If
        params.AppendFormat(" /Database1:""{0}""", DatabaseName)
        Dim exportPath As String = Path.Combine(txtFolder.Text, txtName.Text)

        If optScriptsFolder.Checked Then
            params.AppendFormat(" /makescripts:""{0}""", exportPath)
        Else
            exportPath &= ".snp"
            params.AppendFormat(" /makesnapshot:""{0}""", exportPath)
        End If

        ' This runs after the ".snp" suffix is added, so for a snapshot it tests the final path
        ' with its extension. A scripts folder is a directory; a snapshot is a file.
        If Directory.Exists(exportPath) OrElse File.Exists(exportPath) Then
            Throw New Exception("The export name already exists in the specified path")
        End If

        Dim process As Process
        'Start the process.
        process = Process.Start(RedgateSQLComparePath, params.ToString)
        ' This blocks the UI thread until the tool finishes.
        process.WaitForExit()
        Dim exitCode As Integer
        exitCode = process.ExitCode
        ' ExitCode is read before Dispose because it cannot be read after the process object is
        ' released.
        process.Dispose()

        If exitCode = 0 Then
            Exit Sub
        Else
            Throw New Exception("Error running SQL Compare command line.  Exit Code:" & exitCode)
        End If

    End Sub
End Class
