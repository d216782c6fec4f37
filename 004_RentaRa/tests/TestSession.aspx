<%@ Page Language="VB" %>
<%--
    Test-owned page (SiteFixture copies it into the test's copy of the site only; it is never part of
    004_RentaRa/src). The WebView licence check on Login.aspx stays in force and refuses here, so the
    tests begin behind it with the session that Login.aspx makes after the check, made through the same
    AlvoTor calls: CSecurity.LogIn (user, password, profiles), IsThereUFDData (UFD, ERR settings),
    CheckWebViewAddressValidation (the system's AV tool), CConfig, then the forms-auth cookie through
    FormsAuthentication.RedirectFromLoginPage. The values the licence row would give come from the query
    string: tpd (transactions per day: -1, 0, 50, 100, 250), av (address validation level 0-3),
    intl and cert (1 = international shipping / USPS certified forms licensed).
    Use: Browser.LogInAs("ADMIN", "admin", ...) or GET TestSession.aspx?user=JSMITH&pass=ship&tpd=-1&av=0&intl=1&cert=1
    Answers a redirect (to ReturnUrl when given) once logged in, else 200 with the refusal text.
--%>
<script runat="server">
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim connection As String = Server.MapPath("~/App_Data/Connection/MCMG2.INI")
        AlvoTor.CData.ReadG2INI(connection)
        AlvoTor.CData.Log4NetConfigFile = Server.MapPath("~/App_Data/Config/LogConfig.xml")
        Dim security As New AlvoTor.CSecurity(connection)
        Dim user As String = Request.QueryString("user").ToUpper(), message As String = String.Empty
        Dim acctProfile As Boolean = False, carProfile As Boolean = False
        If Not security.LogIn(user, Request.QueryString("pass").ToUpper(), acctProfile, carProfile, False) OrElse Not security.IsThereUFDData(message) Then
            Response.Write("CSecurity.LogIn refused " & user & " with the upper-cased password (as Login.aspx passes it) " & message)
            Return
        End If
        Dim av As Integer = CInt(If(Request.QueryString("av"), "0"))
        security.CheckWebViewAddressValidation(message, av)
        Session("TransPerDay") = CInt(If(Request.QueryString("tpd"), "-1"))
        Session("UFD") = security.UFD
        Session("ShipperId") = 0
        Session("AddressValidation") = av
        Session("AVToolConfig") = security.SystemConfiguredAddressValidationTool
        Session("USPSCertForms") = Request.QueryString("cert") = "1"
        Session("G2ERRConfig") = security.G2UspsElectronicReturnReceipt And security.G2CertifiedFormsNoReturnReceipt
        Session("IntlShipping") = Request.QueryString("intl") = "1"
        Session("Config") = New AlvoTor.CConfig(Server.MapPath("~/App_Data/Config/RentaRaConfig.xml"))
        Session("ExtraShippers") = security.ExtraShippers
        Session("User") = user
        Session("LoginTime") = Date.Now
        Session("UserAcctProfile") = acctProfile
        Session("UserCarProfile") = carProfile
        FormsAuthentication.RedirectFromLoginPage(user, False)
    End Sub
</script>
