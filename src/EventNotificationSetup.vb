' Builds and runs a T-SQL batch that creates, replaces or drops the
' zzCodeHistory_DDLEvent_Notification event notification, either on the given database or, when no
' database is passed, on the server. The constructor loads the event types already configured and
' passes them through the EventTypes property, which keeps the link label and its tooltip in step
' with the list. The link opens DDLEvents to edit that list. The Preview and OK buttons both call
' getCommandText, so the text previewed is the text that runs. Server-level batches run through
' the zzCodeHistory database, whose Service Broker GUID is also the target of the notification in
' both modes.
Imports Microsoft.SqlServer.Management.Smo

Public Class EventNotificationSetup

    Private _server As Server
    Private _eventtypes As ArrayList
    Private _db As Database
    ''' <summary>
    ''' The zzCodeHistory database on the same server. It runs server-level batches and supplies the
    ''' broker GUID used in every CREATE.
    ''' </summary>
    Private zzCodeHistoryDB As Database

    ''' <summary>
    ''' The setter picks the label text from the count before sorting. One item shows that item,
    ''' zero shows "{none}", and more shows "{custom}". The list is sorted in place, so the caller's
    ''' ArrayList is reordered too. For example, ["B","A"] gives "{custom}" and a tooltip reading
    ''' "A" then "B".
    ''' </summary>
    Public Property EventTypes() As ArrayList
        Get
            Return _eventtypes
        End Get
        Set(ByVal value As ArrayList)
            _eventtypes = value

            If EventTypes.Count = 1 Then
                lnkEvents.Text = EventTypes(0)
            ElseIf EventTypes.Count = 0 Then
                lnkEvents.Text = "{none}"
            Else
                lnkEvents.Text = "{custom}"
            End If

            Dim sb As New Text.StringBuilder
            _eventtypes.Sort()
            For Each etype In _eventtypes
                sb.AppendLine(etype)
            Next
            ToolTip1.SetToolTip(lnkEvents, sb.ToString)
        End Set
    End Property


    ''' <summary>
    ''' A Nothing database selects server level. That one choice also decides which query loads,
    ''' which flag DDLEvents receives, and which batch is built.
    ''' </summary>
    Public Sub New(ByVal server As Server, ByVal db As Database)

        ' This call is required by the designer.
        InitializeComponent()

        _server = server
        _db = db
        zzCodeHistoryDB = _server.Databases("zzCodeHistory")

        ' Add any initialization after the InitializeComponent() call.
        If db Is Nothing Then
            getConfiguredServerEvents()
        Else
            getConfiguredDatabaseEvents()
        End If


    End Sub

    Private Sub getConfiguredDatabaseEvents()
        ' get events for database level event notificaations
        Dim eventtypes As New ArrayList
        Try
            ' The query runs only when the server's major version is above 9. Otherwise, or after
            ' an error has been shown, the empty list falls back to the single
            ' DDL_DATABASE_LEVEL_EVENTS group.
            If _db.Parent.VersionMajor > 9 Then
                Dim ds As DataSet = _db.ExecuteWithResults(My.Resources.TSQLDatabaseEvents)
                For Each dRow As DataRow In ds.Tables(0).Rows
                    ' The first column of each row is taken as one event type name.
                    eventtypes.Add(dRow(0))
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If eventtypes.Count = 0 Then eventtypes.Add("DDL_DATABASE_LEVEL_EVENTS")
        Me.EventTypes = eventtypes
    End Sub

    Private Sub getConfiguredServerEvents()

        ' get events for server level event notificaations
        Dim eventtypes As New ArrayList
        Try
            ' This mirrors the database path but queries through zzCodeHistory, and its fallback
            ' is DDL_EVENTS.
            If zzCodeHistoryDB.Parent.VersionMajor > 9 Then
                Dim ds As DataSet = zzCodeHistoryDB.ExecuteWithResults(My.Resources.TSQLServerEvents)
                For Each dRow As DataRow In ds.Tables(0).Rows
                    eventtypes.Add(dRow(0))
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If eventtypes.Count = 0 Then eventtypes.Add("DDL_EVENTS")
        Me.EventTypes = eventtypes
    End Sub

    Private Sub lnkEvents_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEvents.LinkClicked
        ' The second argument is True for database level. Only an OK result applies the selection.
        ' An empty selection switches to removal, and the CheckedChanged handler then disables the
        ' link.
        Using ddlFrm As New DDLEvents(_server, (Not _db Is Nothing))
            ddlFrm.SelectedEvents = _eventtypes
            ddlFrm.ShowDialog()
            If ddlFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                Me.EventTypes = ddlFrm.SelectedEvents
                If Me.EventTypes.Count = 0 Then optRemove.Checked = True
            End If
        End Using
    End Sub

    Private Sub optRemove_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRemove.CheckedChanged
        lnkEvents.Enabled = Not optRemove.Checked
    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub bttnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOK.Click
        Dim msg As String = getCommandText()
        Try
            If Not _db Is Nothing Then
                'database level eventnotification
                _db.ExecuteNonQuery(msg)
            Else
                'server level eventnotification
                zzCodeHistoryDB.ExecuteNonQuery(msg)
            End If
        Catch ex As Exception
            ' Only the innermost exception's message is shown. Exit Sub leaves DialogResult unset,
            ' so the dialog stays open and the user can retry.
            Do While ex.InnerException IsNot Nothing
                ex = ex.InnerException
            Loop
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub bttnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnPreview.Click
        Using preview As New CodeViewer
            preview.Code = getCommandText()
            preview.IsReadOnly = True
            preview.ShowDialog()
        End Using
    End Sub

    Private Function getCommandText() As String
        Dim sb As New Text.StringBuilder

        ' XACT_ABORT together with a single transaction makes the DROP and CREATE succeed or fail
        ' together. If the CREATE fails, the DROP is rolled back and any existing notification is
        ' kept.
        sb.AppendLine("SET XACT_ABORT ON")
        sb.AppendLine("BEGIN TRAN")

        ' Any existing notification is dropped first, found through sys.event_notifications here
        ' and sys.server_event_notifications in the server branch. With optAddReplace unchecked,
        ' the batch only drops.
        If Not _db Is Nothing Then
            'database level eventnotification
            sb.AppendLine("IF EXISTS(SELECT 1 FROM sys.event_notifications WHERE name = 'zzCodeHistory_DDLEvent_Notification')")
            sb.AppendLine("BEGIN")
            sb.AppendLine("DROP EVENT NOTIFICATION zzCodeHistory_DDLEvent_Notification ON DATABASE;")
            sb.AppendLine("END")
            If optAddReplace.Checked Then
                sb.AppendLine("CREATE EVENT NOTIFICATION zzCodeHistory_DDLEvent_Notification")
                sb.AppendLine("ON DATABASE")
                sb.AppendLine("WITH FAN_IN")
                ' EventTypes is turned into the FOR list using ", " as the separator.
                sb.AppendFormat("FOR {0}", ArrayListToCSV(Me.EventTypes, ", "))
                sb.AppendLine()
                sb.AppendLine("TO SERVICE 'http://www.syrivan.co.uk/zzCodeHistory/DDLEventService',")
                ' The service name together with the zzCodeHistory broker GUID sends the
                ' notification to that database's broker, even when it is created on a different
                ' database.
                sb.AppendFormat("'{0}'", zzCodeHistoryDB.ServiceBrokerGuid.ToString)
                sb.AppendLine()
            End If
        Else
            'server level eventnotification
            sb.AppendLine("IF EXISTS(SELECT 1 FROM sys.server_event_notifications WHERE name = 'zzCodeHistory_DDLEvent_Notification')")
            sb.AppendLine("BEGIN")
            sb.AppendLine("DROP EVENT NOTIFICATION zzCodeHistory_DDLEvent_Notification ON SERVER;")
            sb.AppendLine("END")
            If optAddReplace.Checked Then
                sb.AppendLine("CREATE EVENT NOTIFICATION zzCodeHistory_DDLEvent_Notification")
                sb.AppendLine("ON SERVER")
                sb.AppendLine("WITH FAN_IN")
                sb.AppendFormat("FOR {0}", ArrayListToCSV(Me.EventTypes, ", "))
                sb.AppendLine()
                sb.AppendLine("TO SERVICE 'http://www.syrivan.co.uk/zzCodeHistory/DDLEventService',")
                sb.AppendFormat("'{0}'", zzCodeHistoryDB.ServiceBrokerGuid.ToString)
                sb.AppendLine()
            End If
        End If

        sb.AppendLine("COMMIT")

        Return sb.ToString
    End Function
End Class
