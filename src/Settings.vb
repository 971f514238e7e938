' Opens a modal options dialog that copies the stored user settings into its controls on load. The
' user edits them here, using file and folder pickers, and enable rules tie dependent controls to
' their parent check boxes. Everything is written back and saved only when OK is pressed, while
' Cancel closes without touching the stored settings. Callers can set SelectedTab before showing
' the form to choose which page opens first.
Imports System.IO
Public Class Settings

    Private Sub bttnDiffMergeDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnDiffMergeDownload.Click
        Process.Start(My.Settings.DiffMergeDownloadPath)
    End Sub

    Private Sub bttnOpenDiffmerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOpenDiffmerge.Click
        browseAppPath(txtDiffmergePath)
    End Sub

    ''' <summary>
    ''' Read only in Settings_Load, so it must be set before the form is shown; its enum values
    ''' double as tab indexes.
    ''' </summary>
    Public SelectedTab As SettingsTabs = SettingsTabs.Main

    Public Enum SettingsTabs
        Main = 0
        Tree = 1
        Tools = 2
    End Enum

    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The enum converts directly to an index, so Tools (2) opens the third tab page.
        tabSettings.SelectedIndex = SelectedTab

        txtDiffmergePath.Text = My.Settings.DiffMergePath
        txtSSMSPath.Text = My.Settings.SSMSPath
        numMaxRows.Value = My.Settings.PageSize
        chkSchemaFolders.Checked = My.Settings.SchemaFolders
        chkAlphabetFolders.Checked = My.Settings.AlphabetFolders

        ' Alphabet folders depend on schema folders, so this box is greyed out whenever schema
        ' folders are off.
        chkAlphabetFolders.Enabled = My.Settings.SchemaFolders

        chkLineNumbers.Checked = My.Settings.LineNumbers
        ' Shown from helper results rather than raw stored values; OK later writes these two texts
        ' to the TempPath and ExportDefaultPath settings.
        txtQuickCompareTemp.Text = Common.GetAppTempStoragePath()
        txtExportPath.Text = Common.GetDefaultExportPath()
        numAlphabetMinObjectCount.Value = My.Settings.AlphabetFoldersMinObjectCount
        numSchemaMinObjectCount.Value = My.Settings.SchemaFolderMinObjectCount

        txtSQLCompare.Text = My.Settings.RedGateSQLComparePath
        chkEnableRedgate.Checked = My.Settings.RedGateSQLCompareEnabled
        chkAutoDiffMerge.Checked = My.Settings.AutoLaunchDiffMerge

    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        ' Returning Cancel lets the caller tell that nothing was saved.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub bttnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
        My.Settings.DiffMergePath = txtDiffmergePath.Text
        My.Settings.PageSize = CInt(numMaxRows.Value)
        My.Settings.SSMSPath = txtSSMSPath.Text
        My.Settings.SchemaFolders = chkSchemaFolders.Checked
        My.Settings.LineNumbers = chkLineNumbers.Checked
        ' Stored as True only when both boxes are ticked; for example, alphabet ticked with schema
        ' cleared saves False.
        My.Settings.AlphabetFolders = chkAlphabetFolders.Checked And chkSchemaFolders.Checked
        My.Settings.TempPath = txtQuickCompareTemp.Text
        My.Settings.ExportDefaultPath = txtExportPath.Text
        My.Settings.AlphabetFoldersMinObjectCount = CInt(numAlphabetMinObjectCount.Value)
        My.Settings.SchemaFolderMinObjectCount = CInt(numSchemaMinObjectCount.Value)
        My.Settings.RedGateSQLComparePath = txtSQLCompare.Text
        My.Settings.RedGateSQLCompareEnabled = chkEnableRedgate.Checked
        My.Settings.AutoLaunchDiffMerge = chkAutoDiffMerge.Checked
        ' Without Save the new values would last only for the current run.
        My.Settings.Save()
        Close()
    End Sub

    Private Sub bttnOpenSSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOpenSSMS.Click
        browseAppPath(txtSSMSPath)
    End Sub

    Private Sub chkSchemaFolders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSchemaFolders.CheckedChanged
        chkAlphabetFolders.Enabled = chkSchemaFolders.Checked
        numSchemaMinObjectCount.Enabled = chkSchemaFolders.Checked
        ' The alphabet count box needs both options on, so it is recomputed here as well as when
        ' the alphabet box changes.
        numAlphabetMinObjectCount.Enabled = chkAlphabetFolders.Checked And chkSchemaFolders.Checked
    End Sub

    Private Sub bttnOpenQCTempPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOpenQCTempPath.Click
        Using frm As New FolderBrowserDialog
            frm.SelectedPath = txtQuickCompareTemp.Text
            ' The dialog result is ignored: a cancel leaves SelectedPath at the preset text, so
            ' the box keeps its value, and an empty box stays empty.
            frm.ShowDialog()
            If frm.SelectedPath.Length > 0 Then
                txtQuickCompareTemp.Text = frm.SelectedPath
            End If
        End Using
    End Sub

    Private Sub bttnExportPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnExportPath.Click
        Using frm As New FolderBrowserDialog
            frm.SelectedPath = txtExportPath.Text
            frm.ShowDialog()
            If frm.SelectedPath.Length > 0 Then
                txtExportPath.Text = frm.SelectedPath
            End If
        End Using
    End Sub

    Private Sub chkAlphabetFolders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAlphabetFolders.CheckedChanged
        numAlphabetMinObjectCount.Enabled = chkAlphabetFolders.Checked And chkSchemaFolders.Checked
    End Sub

    Private Sub bttnOpenSQLCompare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOpenSQLCompare.Click
        browseAppPath(txtSQLCompare)
    End Sub

    ''' <summary>
    ''' Lets the user pick an .exe for the given text box, starting from the folder and file name it
    ''' already holds; the text changes only on OK with a non-empty name.
    ''' </summary>
    Private Sub browseAppPath(ByVal txt As TextBox)
        Using frm As New OpenFileDialog
            If txt.Text.Length > 0 Then
                Dim path As String
                Dim file As String

                path = IO.Path.GetDirectoryName(txt.Text)
                file = IO.Path.GetFileName(txt.Text)

                ' For a bare name such as "tool.exe" the directory part is empty, Exists returns
                ' False, and the dialog keeps its default folder.
                If (IO.Directory.Exists(path)) Then
                    frm.InitialDirectory = path
                End If

                frm.FileName = file

            End If
            frm.Filter = "Applications|*.EXE"
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso frm.FileName.Length > 0 Then
                txt.Text = frm.FileName
            End If
        End Using
    End Sub

    Private Sub bttnRedGateDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnRedGateDownload.Click
        Process.Start(My.Settings.RedGateDownloadPath)
    End Sub

    Private Sub chkEnableRedgate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableRedgate.CheckedChanged
        ' The path box is editable only while the compare integration is enabled.
        txtSQLCompare.Enabled = chkEnableRedgate.Checked
    End Sub

End Class
