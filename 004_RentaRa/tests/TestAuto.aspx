<%@ Page Language="VB" %>
<%--
    Test-owned page (SiteFixture copies it into the test's copy of the site only). Login.aspx's auto-logon
    (Login.aspx?user=..., its CheckQueryString) marks the session Session("Auto") = True once the user is
    logged in; that path stays behind the WebView licence check, which refuses here. A test logged in through
    TestSession.aspx calls this page to mark its session the same way, then Default.aspx submits in auto mode.
--%>
<script runat="server">
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Session("Auto") = True
        Response.Redirect("Default.aspx")
    End Sub
</script>
