Partial Class DDLHistoryTool
    Inherits System.Windows.Forms.Form

    Private WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
End Class
