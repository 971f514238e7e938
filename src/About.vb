''' <summary>
''' The product, its version and, when the version check found one, the newer version.
''' </summary>
Public Class About
    Public Property LatestVersion As String

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProduct.Text = My.Application.Info.ProductName
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString()
        If Not String.IsNullOrEmpty(LatestVersion) Then
            lblLatestVersion.Text = "A newer version is available: " & LatestVersion
        End If
    End Sub
End Class
