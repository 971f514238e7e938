' When the form loads, it shows the XMLData string two ways: as raw text in txtXML, and as HTML in
' WebBrowser1 made by transforming it with the XMLStylesheet resource. XMLData must be set before
' the form loads.
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Text

Public Class XMLDataViewer
    Public XMLData As String
    Private Sub XMLDataViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim doc As StringReader = New StringReader(XMLData)

        Dim xmlDoc As XmlReader = XmlReader.Create(doc)
        Dim strXSL As New StringReader(My.Resources.XMLStylesheet)
        Dim xslReader As XmlReader = XmlReader.Create(strXSL)

        Dim xslTransform = New XslCompiledTransform()
        xslTransform.Load(xslReader)
        Dim strHTML As New StringBuilder
        Dim strWrite As XmlWriter = XmlWriter.Create(strHTML)

        Try
            ' A failed transform only shows its message, so loading goes on and the raw XML still
            ' appears in txtXML.
            xslTransform.Transform(xmlDoc, strWrite)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        txtXML.Text = XMLData
        WebBrowser1.DocumentText = strHTML.ToString
    End Sub

    Private Sub bttnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnClose.Click
        Me.Close()
    End Sub
End Class
