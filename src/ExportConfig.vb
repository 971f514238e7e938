''' <summary>
''' A dialog that collects an export destination (base directory plus export name) and a set of
''' object-type switches, exposing them as properties read and written straight through its text
''' boxes and check boxes. Callers can preload it through the setters, show it modally, then read
''' the same properties back; the Export button returns OK only after its checks pass, while Close
''' returns Cancel.
''' </summary>
Public Class ExportConfig

	Public Property ExportPath As String
		Get
			Return txtPath.Text
		End Get
		Set(ByVal value As String)
			txtPath.Text = value
		End Set
	End Property

	Public Property ExportFolder As String
		Get
			Return txtFolder.Text
		End Get
		Set(ByVal value As String)
			txtFolder.Text = value
		End Set
	End Property

	Public Property ExportOptions() As ExportOptions
		Get
			' Builds a new ExportOptions on every read, so changing the returned object doesn't
			' affect the check boxes.
			Dim opts As New ExportOptions
			With opts
				.Aggregates = chkAggregates.Checked
				.Assemblies = chkAssemblies.Checked
				.DatabaseTriggers = chkDatabaseTriggers.Checked
				.Functions = chkFunctions.Checked
				.StoredProcedures = chkStoredProcedures.Checked
				.Synonyms = chkSynonyms.Checked
				.Tables = chkTables.Checked
				.Views = chkViews.Checked
				.Users = chkUsers.Checked
				.DatabaseRoles = chkRoles.Checked
				.ApplicationRoles = chkAppRoles.Checked
				.Schemas = chkSchemas.Checked
				.Types = chkTypes.Checked
			End With
			Return opts
		End Get
		Set(ByVal value As ExportOptions)
			' Each flag pairs with the same check box as in the getter (including chkRoles with
			' DatabaseRoles and chkAppRoles with ApplicationRoles), so setting and then reading
			' keeps every flag.
			chkAggregates.Checked = value.Aggregates
			chkAssemblies.Checked = value.Assemblies
			chkDatabaseTriggers.Checked = value.DatabaseTriggers
			chkFunctions.Checked = value.Functions
			chkStoredProcedures.Checked = value.StoredProcedures
			chkSynonyms.Checked = value.Synonyms
			chkTables.Checked = value.Tables
			chkViews.Checked = value.Views
			chkUsers.Checked = value.Users
			chkRoles.Checked = value.DatabaseRoles
			chkAppRoles.Checked = value.ApplicationRoles
			chkSchemas.Checked = value.Schemas
			chkTypes.Checked = value.Types
		End Set
	End Property


	Private Sub ExportConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

	End Sub

	Private Sub bttnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnClose.Click
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub

	Private Sub bttnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnExport.Click
		' Checks run in order and stop at the first failure, so a blank name is reported before a
		' bad character or a missing directory, and the dialog stays open until all pass.
		If txtFolder.Text.Length = 0 Then
			MessageBox.Show("Please enter a name for the export", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		ElseIf txtFolder.Text.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 Then
			MessageBox.Show("Name contains invalid path characters", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		ElseIf IO.Directory.Exists(txtPath.Text) = False Then
			MessageBox.Show("Please select a valid directory for the export", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Else
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub

	Private Sub bttnOpenQCTempPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOpenQCTempPath.Click
		Using diagBrowseFolder As New FolderBrowserDialog
			diagBrowseFolder.ShowDialog()
			' An empty SelectedPath, as when the browser is dismissed with nothing chosen, keeps
			' the current path.
			If diagBrowseFolder.SelectedPath.Length > 0 Then
				txtPath.Text = diagBrowseFolder.SelectedPath
			End If
		End Using
	End Sub

	Private Sub txtPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPath.TextChanged

	End Sub
End Class
