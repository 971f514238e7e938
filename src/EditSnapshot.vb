' A dialog that loads one snapshot's notes, name and folder, lets the user edit them, and writes
' them back through a stored procedure. The constructor stores the snapshot ID and connection
' string, which both getData and Save use, and fills the fields before the form is shown. OK
' checks that name and folder are non-empty, then saves and closes; an exception shows a message
' and keeps the dialog open.
Imports System.Data.SqlClient

Public Class EditSnapshot

    Private _snapshotID As Integer
    Private _ddlConnectionString As String

    Sub New(ByVal snapshotID As Integer, ByVal ddlConnectionString As String)

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _snapshotID = snapshotID
        _ddlConnectionString = ddlConnectionString

        'get snapshot data
        getData()

    End Sub

    Sub getData()

        Dim dt As SnapshotStats.SnapshotInfoDataTable

        dt = Common.getSnapshotInfoDT(_snapshotID, _ddlConnectionString)

        ' Expects a row for the ID. A missing row throws here, out of the constructor; a null
        ' notes or folder column shows as empty.
        txtNotes.Text = dt.Rows(0)("Notes").ToString()
        txtSnapshotName.Text = dt.Rows(0)("SnapshotName")
        ddlFolder.Text = dt.Rows(0)("Folder").ToString()

    End Sub

    Sub Save()

        Dim cn As SqlConnection
        Dim cmd As SqlCommand

        cn = New SqlConnection(_ddlConnectionString)

        cmd = New SqlCommand("zzCodeHistory.Snapshot_Upd", cn)
        cmd.CommandType = CommandType.StoredProcedure

        With cmd.Parameters

            .AddWithValue("SnapshotID", _snapshotID)
            .AddWithValue("Notes", txtNotes.Text)
            .AddWithValue("SnapshotName", txtSnapshotName.Text)
            .AddWithValue("Folder", ddlFolder.Text)

        End With

        ' Using disposes the connection even if ExecuteNonQuery throws; the exception then reaches
        ' the handler in bttnOK_Click.
        Using cn

            cn.Open()
            cmd.ExecuteNonQuery()

        End Using

    End Sub

    Private Function validateInput() As Boolean

        Dim errors As Integer = 0

        ErrorProvider1.Clear()

        If txtSnapshotName.Text.Length = 0 Then
            ErrorProvider1.SetError(txtSnapshotName, "Snapshot Name required")
            errors += 1
        End If

        If ddlFolder.Text.Length = 0 Then
            ErrorProvider1.SetError(ddlFolder, "Folder required")
            errors += 1
        End If

        ' Both checks run before returning, so two empty fields mark both controls, with errors =
        ' 2 and False returned.
        Return errors = 0

    End Function

    Private Sub bttnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bttnOK.Click

        Try
            If Me.validateInput() Then
                Me.Save()
                ' On a modal form this closes the dialog; after failed validation or an exception
                ' it stays unset, so the form remains open.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
