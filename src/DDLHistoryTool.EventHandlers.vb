' Event handlers for the DDL history form. Two compare actions put code side by side: one reads
' the historical T-SQL of the selected grid row through the zzCodeHistory.TSQLCommand_Get stored
' procedure, and the other scripts the object's current definition from the server through SMO.
' Both pass text, a caption and an image to setClipboard. They then start diffMerge when txtCode1
' and txtCode2 differ and the AutoLaunchDiffMerge setting is on. A BackgroundWorker fetches the
' latest version off the UI thread and offers the About dialog on completion. Switching tabs
' reloads the DDL for the target tab.
Imports System

Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Management
Imports Microsoft.SqlServer.Management.Smo

Imports System.Data.SqlClient

Partial Public Class DDLHistoryTool
    Inherits System.Windows.Forms.Form

#Region "Enums"

    ''' <summary>
    ''' Install states with explicit integer values 0 to 2.
    ''' </summary>
    Private Enum InstallStatus
        NotInstalled = 0
        TriggerEnabled = 1
        TriggerDisabled = 2
    End Enum

#End Region

#Region "Variables"

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Not bound with Handles, so it must be attached to menu items at runtime, and each item's Tag
    ''' must hold an event ID convertible by CInt. It reads only the first selected grid row, so at
    ''' least one row must be selected.
    ''' </summary>
    Private Sub compareToEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim srvName, dbName, objName, schName As String

        srvName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("ServerName"))
        dbName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("DatabaseName"))
        objName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("ObjectName"))
        schName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("SchemaName"))

        Dim menuItem As ToolStripMenuItem
        menuItem = CType(sender, ToolStripMenuItem)

        Dim caption As String
        ' An empty schema gives a three-part name, e.g. "SRV.DB.Orders", and otherwise a four-part
        ' name "SRV.DB.dbo.Orders", followed by a line break and the menu text.
        If schName.Length = 0 Then
            caption = srvName & "." & dbName & "." & objName & vbCrLf & menuItem.Text
        Else
            caption = srvName & "." & dbName & "." & schName & "." & objName & vbCrLf & menuItem.Text
        End If

        setClipboard(GetCommandForEvent(CInt(menuItem.Tag)), caption, historyImage)

        ' Auto-launch DiffMerge
        If Not (txtCode1.Text = txtCode2.Text) And My.Settings.AutoLaunchDiffMerge Then
            diffMerge()
        End If
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row that the procedure yields for this event ID. The
    ''' Using block disposes the connection after ExecuteScalar returns.
    ''' </summary>
    Public Function GetCommandForEvent(ByVal eventID As Integer) As String
        Dim cn As SqlConnection = SqlTree1.GetDDLConnection()
        Dim cmd As New System.Data.SqlClient.SqlCommand("zzCodeHistory.TSQLCommand_Get", cn)

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.AddWithValue("@EventID", eventID)
        ' The timeout comes from user settings, so long history queries can be tuned without code
        ' changes.
        cmd.CommandTimeout = My.Settings.CommandTimeOut

        Using cn
            cn.Open()
            Return CStr(cmd.ExecuteScalar())
        End Using

    End Function

    ''' <summary>
    ''' Scripts the live definition of the selected row's object from the server of the node
    ''' selected in SqlTree1, so that it can be compared with the historical version.
    ''' </summary>
    Private Sub CompareLiveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompareLiveToolStripMenuItem.Click
        Dim dbName, objName, schName, objType As String

        dbName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("DatabaseName"))
        objName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("ObjectName"))
        schName = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("SchemaName"))
        objType = CStr(CType(Me.gvHistory.SelectedRows(0).DataBoundItem, DataRowView).Item("ObjectType"))

        Dim srv As Server = SqlTree1.SelectedNode().GetServer()

        Dim db As Database = srv.Databases(dbName)

        Try
            Dim SqlObj As Object

            ' Each collection is refreshed before lookup so that objects created or altered since
            ' SMO loaded them are found. Only these four types are supported, and any other type
            ' raises an error that ends in the message box below.
            Select Case objType
                    Case "PROCEDURE"
                        db.StoredProcedures.Refresh()
                        SqlObj = db.StoredProcedures(objName, schName)

                    Case "FUNCTION"
                        db.UserDefinedFunctions.Refresh()
                        SqlObj = db.UserDefinedFunctions(objName, schName)

                    Case "TABLE"
                        db.Tables.Refresh()
                        SqlObj = db.Tables(objName, schName)

                    Case "VIEW"
                        db.Views.Refresh()
                        SqlObj = db.Views(objName, schName)

                    Case Else
                        Throw New Exception("Unable to use object type '" & objType & "' with compare live feature")
            End Select

            ' The SMO collection indexer returns Nothing for a name and schema it does not
            ' contain.
            If SqlObj Is Nothing Then
                Throw New Exception("Object not found")
            End If

            Dim scriptText As String
            scriptText = Common.GetScript(SqlObj)

            ' Unlike compareToEvent, the caption is always four-part and is labelled LIVE.
            setClipboard(scriptText, srv.Name & "." & dbName & "." & schName & "." & objName & vbCrLf & "LIVE", currentImage)

            ' Auto-launch DiffMerge
            If Not (txtCode1.Text = txtCode2.Text) And My.Settings.AutoLaunchDiffMerge Then
                diffMerge()
            End If

        Catch ex As Exception
            MessageBox.Show("Error scripting object: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub tsbRefreshTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbRefreshTable.Click
        showHistory()
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. A failed lookup leaves latestVersion at its previous value.
    ''' </summary>
    Private Sub bwVersionCheck_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwVersionCheck.DoWork
        Try
            latestVersion = Common.GetLatestVersion()
        Catch ex As Exception
            'Silently swallow exception
        End Try
    End Sub

    Private Sub bwVersionCheck_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwVersionCheck.RunWorkerCompleted
        Try
            Dim currentVersion As Version
            currentVersion = My.Application.Info.Version

            If currentVersion.CompareTo(New Version(latestVersion)) < 0 Then
                Using frmAbout As New About()
                    frmAbout.LatestVersion = latestVersion
                    frmAbout.ShowDialog()
                End Using
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selecting fires before the tab changes, so the target page's DDL is loaded before it is
    ''' shown.
    ''' </summary>
    Private Sub tabHistory_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tabHistory.Selecting
        If e.TabPage Is tabSnapshotHistory Then
            showSnapshotDDL()
        ElseIf e.TabPage Is tabDDLHistory Then
            showHistoryDDL()
        End If
    End Sub

#End Region

End Class
