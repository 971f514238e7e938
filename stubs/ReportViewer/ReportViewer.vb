' Stand-in for the WinForms ReportViewer, a report renderer: RefreshReport loads the embedded
' report (RDLC) by its name from the program's assemblies and shows, under the report's name,
' each data source's rows in a read-only grid. A missing report shows an error in the control.
Public Class ReportDataSource
    Public Property Name As String
    Public Property Value As Object

    Public Sub New(name As String, value As Object)
        Me.Name = name
        Me.Value = value
    End Sub
End Class

Public Class LocalReport
    Public Property ReportEmbeddedResource As String
    Public Property EnableHyperlinks As Boolean
    Public ReadOnly Property DataSources As New List(Of ReportDataSource)
End Class

Public Class ReportViewer
    Inherits UserControl

    Private ReadOnly _panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}

    ''' <summary>
    ''' Nothing in this stub reads ShowToolBar, unlike ReportViewer, which hides its toolbar when it
    ''' is false.
    ''' </summary>
    Public Property ShowToolBar As Boolean = True
    Public ReadOnly Property LocalReport As New LocalReport()

    Public Sub New()
        Controls.Add(_panel)
    End Sub

    Private Sub AddLabel(text As String, bold As Boolean)
        _panel.Controls.Add(New Label With {.Text = text, .AutoSize = True, .Font = New Font(Font, If(bold, FontStyle.Bold, FontStyle.Regular))})
    End Sub

    Public Sub RefreshReport()
        _panel.Controls.Clear()
        Dim name = LocalReport.ReportEmbeddedResource
        Dim stream As IO.Stream = Nothing
        For Each asm In AppDomain.CurrentDomain.GetAssemblies()
            If asm.IsDynamic Then Continue For
            If name IsNot Nothing AndAlso asm.GetManifestResourceNames().Contains(name) Then stream = asm.GetManifestResourceStream(name) : Exit For
        Next
        If stream Is Nothing Then
            AddLabel("An error occurred during local report processing: the report definition '" & name & "' has not been specified or was not found.", True)
            Return
        End If
        Dim doc As New Xml.XmlDocument()
        Using stream
            ' The report definition is parsed but never used here, so only the title and raw grids
            ' appear, unlike ReportViewer, which lays out the report as its definition describes.
            doc.Load(stream)
        End Using
        AddLabel(IO.Path.GetFileNameWithoutExtension(If(name.EndsWith(".rdlc"), name.Substring(0, name.Length - 5), name)).Split("."c).Last(), True)
        For Each source In LocalReport.DataSources
            AddLabel(source.Name, False)
            Dim grid As New DataGridView With {.ReadOnly = True, .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
                                               .Width = Math.Max(200, ClientSize.Width - 30), .Height = 150, .DataSource = source.Value}
            _panel.Controls.Add(grid)
        Next
    End Sub
End Class
