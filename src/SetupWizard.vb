' Generates and runs a setup script for the zzCodeHistory database on the SQL Server instance the
' caller passes in. GetCreateDB builds the CREATE DATABASE script from the file-location controls,
' and an embedded resource supplies the install script for the database's objects. The preview
' button shows both scripts together in a CodeViewer. The create button runs the first script
' against the server, then runs the second inside the new database.
Imports Microsoft.SqlServer.Management.Smo
Imports System.Text

Public Class SetupWizard

    ''' <summary>
    ''' Set once in the constructor; the load check and the create button both use it, so it must
    ''' not be Nothing.
    ''' </summary>
    Dim _server As Server


    Public Sub New(ByVal server As Server)

        ' This call is required by the designer.
        InitializeComponent()

        _server = server

    End Sub

    Private Function GetCreateDB() As String

        Dim sb As New StringBuilder

        
        sb.AppendLine("CREATE DATABASE [zzCodeHistory]")

        ' When the default option is checked, the file clause is left out and the server's default
        ' file locations apply.
        If chkDefault.Checked = False Then

            sb.Append(" ON PRIMARY")

            ' For example, a data folder of D:\Data gives D:\Data\zzCodeHistory.mdf.
            Dim mdf As String = IO.Path.Combine(txtMDF.Text, "zzCodeHistory.mdf")
            Dim ldf As String = IO.Path.Combine(txtLDF.Text, "zzCodeHistory_log.ldf")

            sb.AppendLine("( NAME = N'zzCodeHistory',FILENAME = N" + Common.QuoteName(mdf, "'") + ")")
            sb.AppendLine("LOG ON")
            sb.AppendLine("( NAME = N'zzCodeHistory_log',FILENAME = N" + Common.QuoteName(ldf, "'") + ")")

        End If

        ' GO lines split the script into batches.
        sb.AppendLine("ALTER DATABASE [zzCodeHistory] COLLATE SQL_Latin1_General_CP1_CI_AS")
        sb.AppendLine("GO")
        sb.AppendLine("ALTER DATABASE [zzCodeHistory] SET ENABLE_BROKER")
        sb.AppendLine("GO")
        sb.AppendLine("ALTER DATABASE [zzCodeHistory] SET READ_COMMITTED_SNAPSHOT ON")
        sb.AppendLine("GO")
        sb.AppendLine("ALTER DATABASE [zzCodeHistory] SET RECOVERY SIMPLE")

        Return sb.ToString

    End Function

    Private Function getInstallSQL() As String

        Return My.Resources.Resources.InstallScript

    End Function

    ''' <summary>
    ''' The folder boxes can be edited only while custom file locations are in use.
    ''' </summary>
    Private Sub chkDefault_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDefault.CheckedChanged

        txtMDF.Enabled = Not chkDefault.Checked
        txtLDF.Enabled = Not chkDefault.Checked

    End Sub

    ''' <summary>
    ''' Adds USE so the preview shows the objects being created in the new database, as the create
    ''' button does.
    ''' </summary>
    Private Sub bttnPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnPreview.Click

        Using cv As New CodeViewer
            Dim sb As New StringBuilder

            sb.AppendLine("--Create Database Script")
            sb.AppendLine(GetCreateDB())
            sb.AppendLine("GO")
            sb.AppendLine("--Create Objects Script")
            sb.AppendLine("GO")
            sb.AppendLine("USE [zzCodeHistory]")
            sb.AppendLine("GO")
            sb.AppendLine(getInstallSQL)

            cv.Code = sb.ToString

            cv.ShowDialog()
        End Using

    End Sub

    Private Sub bttnCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCreateDatabase.Click

        Try

            Dim createDB As String = GetCreateDB()

            _server.ConnectionContext.ExecuteNonQuery(createDB)

            ' Refresh reloads the database list, so the new database can be found by name.
            _server.Databases.Refresh()
            Dim db As Database = _server.Databases("zzCodeHistory")
            db.ExecuteNonQuery(getInstallSQL())

            MessageBox.Show("Database created successfully", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Me.DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()

        Catch ex As Exception

            ' Shows the innermost message and leaves the dialog open so the user can retry.
            While (ex.InnerException IsNot Nothing)
                ex = ex.InnerException
            End While

            MessageBox.Show("Error installing code history:" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    Private Sub SetupWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Only warns; creation is still allowed.
        If _server.VersionMajor < 9 Then
            MessageBox.Show("Event notifications are not supported prior to SQL Server 2005", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

End Class
