Public Class Logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblVersion.Text = String.Format("EMS WebView {0} | ", _appVersion)
        lblLogoutCopyright.Text = WEBVIEW_COPYRIGHT
    End Sub
End Class
