''' <summary>
''' Shows the application version, from _appVersion, on the session-timeout page.
''' </summary>
Public Class Timeout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lblVersion.Text = String.Format("EMS WebView {0} | ", _appVersion)
    End Sub

End Class
