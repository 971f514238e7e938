''' <summary>
''' Lets the user edit a DDLCodeHistoryFilter in a dialog. Assigning Filter stores the object, loads
''' its date range into the two pickers and labels each link with its current selection. Reading
''' Filter writes the pickers' dates back, or clears them when the checkbox is off, and returns the
''' same object. Each link opens a MultiPicker over one MultiSelectType member of the filter and, on
''' OK, updates that member and its label. Apply and Cancel only set DialogResult and close the
''' form.
''' </summary>
Public Class DDLHistoryFilter
    ''' <summary>
    ''' Must be assigned through Filter before any link is clicked, because the link handlers and
    ''' populateDropDown dereference it.
    ''' </summary>
    Private _filter As DDLCodeHistoryFilter


    Public Property Filter() As DDLCodeHistoryFilter
        Get
            ' When the checkbox is off, both dates become Nothing, which for a Date is
            ' DateTime.MinValue; the setter reads that value as "no date range".
            If chkAuditDate.Checked Then
                _filter.FromDate = dtmFrom.Value
                _filter.ToDate = dtmTo.Value
            Else
                _filter.FromDate = Nothing
                _filter.ToDate = Nothing
            End If
            Return _filter
        End Get
        Set(ByVal value As DDLCodeHistoryFilter)
            _filter = value
            ' A FromDate equal to Nothing (DateTime.MinValue) means no range. The pickers then
            ' default to today and the checkbox keeps its current state.
            If value.FromDate <> Nothing Then
                dtmFrom.Value = value.FromDate.Date
                dtmTo.Value = value.ToDate.Date
                chkAuditDate.Checked = True
            Else
                dtmFrom.Value = Now.Date
                dtmTo.Value = Now.Date
            End If
            ' Filter here runs the getter, which copies the picker dates back into _filter. Those
            ' pickers and the checkbox were just set from value, so the dates come back unchanged.
            setText(Filter.Servers, lnkServers)
            setText(Filter.EventTypes, lnkEventType)
            setText(Filter.Databases, lnkDatabases)
            setText(Filter.ObjectTypes, lnkObjectType)
            setText(Filter.Logins, lnkLoginName)
            setText(Filter.Schemas, lnkSchemas)
            setText(Filter.Objects, lnkObjectName)
            setText(Filter.TargetObjectNames, lnkTargetObjectName)
        End Set
    End Property

    Private Sub chkAuditDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAuditDate.CheckedChanged
        ' The date pickers are editable only while date filtering is switched on.
        dtmFrom.Enabled = chkAuditDate.Checked
        dtmTo.Enabled = chkAuditDate.Checked
    End Sub

    Private Sub bttnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnApply.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    ''' <summary>
    ''' Fills a combo box once from a query run against the filter's connection string. A box that
    ''' already has items is left alone, so repeated calls don't query again.
    ''' </summary>
    Private Sub populateDropDown(ByVal ddl As ComboBox, ByVal sql As String)
        If ddl.Items.Count = 0 Then
            'show the select servers with the prescribed criteria
            Dim servers As ArrayList = DDLCodeHistoryFilter.GetItemsAsArrayList(sql, _filter.ConnectionString)
            ddl.DataSource = servers
        End If
    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lnkEventType_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEventType.LinkClicked
        ' Going through Filter also syncs the date pickers into _filter before the picker opens.
        ' Handlers that use _filter directly skip that sync.
        showPicker(Filter.EventTypes, lnkEventType)
    End Sub

    Private Sub lnkObjectType_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkObjectType.LinkClicked
        showPicker(_filter.ObjectTypes, lnkObjectType)
    End Sub

    ''' <summary>
    ''' Shows {All} in regular font when everything is selected. Otherwise the text is bold: the
    ''' single item's text, {blank} for a single empty-string item, or {multiple} for any other
    ''' count, including zero.
    ''' </summary>
    Private Sub setText(ByVal item As MultiSelectType, ByVal link As LinkLabel)
        If item.IsAllSelected Then
            link.Text = "{All}"
            link.Font = New Font(link.Font, FontStyle.Regular)
        Else
            If item.SelectedItems.Count = 1 Then
                If item.SelectedItems(0).ToString.Length = 0 Then
                    link.Text = "{blank}"
                Else
                    link.Text = item.SelectedItems(0)
                End If
                link.Font = New Font(link.Font, FontStyle.Bold)
            Else
                link.Text = "{multiple}"
                link.Font = New Font(link.Font, FontStyle.Bold)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the picker modally over item. Only an OK result copies the chosen items back and
    ''' relabels the link, so Cancel leaves the selection untouched.
    ''' </summary>
    Private Sub showPicker(ByRef item As MultiSelectType, ByRef link As LinkLabel)
        Using picker As New MultiPicker(item)
            picker.ShowDialog()
            If picker.DialogResult = Windows.Forms.DialogResult.OK Then
                item.SelectedItems = picker.SelectedItems
                setText(item, link)
            End If
        End Using
    End Sub

    Private Sub lnkDatabases_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDatabases.LinkClicked
        showPicker(_filter.Databases, lnkDatabases)
    End Sub

    Private Sub lnkServers_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkServers.LinkClicked
        showPicker(Filter.Servers, lnkServers)
    End Sub

    Private Sub lnkLoginName_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLoginName.LinkClicked
        showPicker(Filter.Logins, lnkLoginName)
    End Sub

    Private Sub lnkSchemas_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSchemas.LinkClicked
        showPicker(Filter.Schemas, lnkSchemas)
    End Sub

    Private Sub lnkObjectName_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkObjectName.LinkClicked
        showPicker(Filter.Objects, lnkObjectName)
    End Sub

    Private Sub lnkTargetObjectName_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTargetObjectName.LinkClicked
        showPicker(Filter.TargetObjectNames, lnkTargetObjectName)
    End Sub

    Private Sub DDLHistoryFilter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
