Imports System.Web
Imports System.Web.Security
Imports System.Web.UI.WebControls

Imports AlvoTor

''' <summary>
''' Login page: checks the system licence and configuration on first load, then signs a user in
''' either from the form or automatically from the "user" query string.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Dim log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Login))

    Private Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        log = Nothing
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        log.Debug("Login Page - Me.Load")

        ' Setup runs only on the first GET; on a postback the login is handled by the btnLogin
        ' click event.
        If Not IsPostBack Then
            log.Debug("Login Page Not Postback")

            ' Reads the connection INI and records the log4net config path before any CSecurity is
            ' built from the same connection file.
            AlvoTor.CData.ReadG2INI(_connectionFilePath)
            AlvoTor.CData.Log4NetConfigFile = _log4NetConfigFilePath

            btnLogin.Attributes.Add("onmouseover", "ChangeStyleColor('btnLogin','yellow');")
            btnLogin.Attributes.Add("onmouseout", "ChangeStyleColor('btnLogin','white');")

            SetVersion()
            SetCopyright()

            ' Enter-key handlers and auto-logon are set up only when validation passes; otherwise
            ' every input is disabled and the message set by ValidateG2System stays on screen.
            If ValidateG2System() Then
                txtUserName.Attributes.Add("onkeypress", "return IsEnterKey(event);")
                txtPassword.Attributes.Add("onkeypress", "return IsEnterKey(event);")
                CheckQueryString()
            Else
                DisableControls()
            End If

        Else
            log.Debug("Login Page Postback")
        End If

    End Sub

    Private Sub CheckQueryString()
        Try
            Dim autoLogon As Boolean = False

            If Request.QueryString("user") IsNot Nothing Then

                If Request.QueryString("user") <> String.Empty Then
                    log.Debug("Attempting Auto-Logon")

                    ' Auto-logon passes the same query-string value as both user name and
                    ' password, with auto set to True; Session("Auto") is written only when it
                    ' succeeds.
                    If Not Login(Request.QueryString("user"), Request.QueryString("user"), True) Then
                        log.Debug("Auto-Logon failed")
                    Else
                        log.Debug("Auto-Logon succeeded")
                        Session("Auto") = True
                    End If
                Else
                    log.Debug("User query string value empty")
                End If


            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        log.Debug("Login Page - btnLogin.Click")
        ' The return value is ignored; any failure is shown through lblMessage, which Login sets.
        Login(txtUserName.Text, txtPassword.Text, False)
    End Sub

    ''' <summary>
    ''' Signs a user in: it clears the message, checks the licence again, and checks the credentials
    ''' upper-cased. It then checks UFD data for the selected shipper, if any, and fills the
    ''' session. Last, it issues the forms-authentication ticket. It returns False, with lblMessage
    ''' set, at the first failing step.
    ''' </summary>
    Private Function Login(ByVal userName As String, ByVal userPass As String, ByVal auto As Boolean) As Boolean
        Dim security As CSecurity = Nothing

        Dim userAcctProfile As Boolean = False
        Dim userCarProfile As Boolean = False

        Try
            lblMessage.Text = String.Empty

            security = New CSecurity(_connectionFilePath)
            ' The licence check holds for a posted login too: Mono raises the click of the disabled button
            If Not security.CheckForWebView(lblMessage.Text) Then Return False

            If security.LogIn(userName.ToUpper, userPass.ToUpper, userAcctProfile, userCarProfile, auto) Then
                log.Debug("Valid user password entered")

                Dim errorMessage As String = String.Empty
                Dim shipperId As Int32

                ' Save shipper Id in Session if a shipper is selected
                If ddlShippers.SelectedIndex >= 0 Then

                    ' If the shipper selected does not exist in the UFD file display a message
                    shipperId = Convert.ToInt32(ddlShippers.SelectedValue)
                    ' If the shipper has no UFD data, the login stops before any user session
                    ' values are written. When the shipper list is hidden and empty, SelectedIndex
                    ' is -1 and this whole block is skipped, so ShipperId stays 0 from
                    ' ValidateG2System.
                    If Not security.IsThereUFDData(errorMessage, shipperId) Then
                        lblMessage.Text = errorMessage.Trim
                        Return False
                    End If

                    ' Replaces the UFD value stored during validation with the one current after
                    ' IsThereUFDData.
                    Session("UFD") = security.UFD
                    Session("ShipperId") = shipperId
                End If

                ' The name is stored upper-cased, matching what was checked and the name put in
                ' the forms ticket.
                Session(_sessionUser) = userName.ToUpper
                Session(_sessonLoginTime) = Date.Now
                Session(_sessionAcctProfile) = userAcctProfile
                Session(_sessionCarProfile) = userCarProfile

                ' Log4net's GlobalContext is process-wide, so this property is shared across all
                ' requests.
                log4net.GlobalContext.Properties("user") = Session(_sessionUser)
                log.Debug("User - " & Session(_sessionUser))
                log.Debug("Login Timestamp - " & Session(_sessonLoginTime))

                ' False gives a session-only authentication cookie; the browser is sent on to the
                ' return URL or the default page.
                FormsAuthentication.RedirectFromLoginPage(userName.ToUpper, False)
                Return True
            Else
                log.Debug("Invalid user password")
                ' One message covers every rejected login, whatever part of the credentials was
                ' wrong.
                lblMessage.Text = "Invalid user name or password... please try again."
                Return False
            End If

        Catch ex As Exception
            log.Error("Login.Login", ex)
            lblMessage.Text = "An error occurred while attempting to log in."
            Return False
        Finally
            security = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the licence check and copies the system's capabilities and the config file into Session
    ''' for the other pages to read. It then fills or hides the shipper list. It returns False with
    ''' lblMessage set when the check fails or throws.
    ''' </summary>
    Private Function ValidateG2System() As Boolean
        Dim security As CSecurity = Nothing
        Dim errorMessage As String = String.Empty

        Dim transactionsPerDay As Integer = 0
        Dim ufdStructure As New CSecurity.UFDStruct()

        Try
            log.Debug("Checking if RentaRa is valid for EMS System")

            security = New CSecurity(_connectionFilePath)

            ' System will verify that that G2 is an EMS System
            If security.CheckForWebView(errorMessage) Then
                log.Debug("RentaRa validated")

                ' These literal keys match the values of the MGlobal constants
                ' _sessionTransPerDay, _sessionUFD, _sessionAV and _sessionAVTool, so a change to
                ' either side must be mirrored.
                Session("TransPerDay") = security.TransactionsPerDay

                log.Debug("Transactions Per Day: " + Session("TransPerDay").ToString())

                ' UFD data
                Session("UFD") = security.UFD
                ' Default shipper 0 until Login stores the one the user picked.
                Session("ShipperId") = 0

                ' Address validation type
                Session("AddressValidation") = security.AddressValidation
                log.Debug("Address Validation Type: " + Session("AddressValidation").ToString())

                ' System configured address validation tool
                Session("AVToolConfig") = security.SystemConfiguredAddressValidationTool
                log.Debug("Address Validation Config Tool: " + Session("AVToolConfig").ToString())

                Session("USPSCertForms") = security.USPSCertifiedForms
                log.Debug("USPS Certified Forms: " + Session("USPSCertForms").ToString())

                ' ERR is enabled only when both flags are True; And evaluates both properties,
                ' with no short-circuit.
                If security.G2UspsElectronicReturnReceipt And security.G2CertifiedFormsNoReturnReceipt Then
                    'Enable ERR for USPS Mail Class and Certified Forms services
                    Session("G2ERRConfig") = True
                Else
                    Session("G2ERRConfig") = False
                End If

                log.Debug("EMS USPS Electronic Return Receipt: " + Session("G2ERRConfig").ToString())

                ' International shipping
                Session("IntlShipping") = security.InternationalShipping
                log.Debug("International Shipping: " + Session("IntlShipping").ToString())

                ' System will load config file settings
                Dim conf As New CConfig(_configFilePath)
                ' The loaded CConfig object is kept in Session, so each user session holds its own
                ' copy.
                Session("Config") = conf

                ' Must be stored before LoadExtraShippers is called, because that method reads the
                ' count back from Session.
                Session("ExtraShippers") = security.ExtraShippers
                If security.ExtraShippers > 0 Then

                    ' System will populate Shipper dropdown
                    LoadExtraShippers()

                    ' System will set the default selected Shipper
                    SetDropDownListSelectedItemByValue(ddlShippers, conf.DefaultShipper.ToString())
                Else
                    ' With no extra shippers the list stays hidden and empty, which makes Login
                    ' skip the shipper check.
                    ddlShippers.Visible = False
                End If

                Return True
            Else
                log.Warn(String.Concat("Unable to validate RentaRa - ", errorMessage.Trim))
                lblMessage.Text = errorMessage.Trim
                Return False
            End If

        Catch ex As Exception
            log.Error("Login.ValidateG2System", ex)
            lblMessage.Text = "An ERROR has occurred while loading!"
            Return False
        Finally
            security = Nothing
        End Try
    End Function

    Private Sub LoadExtraShippers()
        Dim security As CSecurity = Nothing
        Dim DTR As DataTableReader = Nothing

        Dim item As ListItem = Nothing

        Try
            log.Debug("Initializing Extra Shipppers DropDownList")

            ' Clearing first stops repeated calls from adding the same shippers twice.
            ddlShippers.Items.Clear()

            security = New CSecurity(_connectionFilePath)

            DTR = security.GetExtraShippers(CType(Session("ExtraShippers"), Integer))
            If DTR.HasRows Then
                log.Debug("Retrieved Shipper data")

                While DTR.Read()
                    ' The item text is the company, the first five characters of the trimmed zip,
                    ' and the state. For example "Acme", "12345-6789 " and "NY" give "Acme | 12345
                    ' NY"; a zip shorter than five characters is kept whole.
                    item = New ListItem(String.Format("{0} | {1} {2}", DTR("Company_Name_VC"), Microsoft.VisualBasic.Left(DTR("Zip_VC").ToString.Trim, 5), DTR("State_VC").ToString.Trim))
                    ' Company_ID becomes the item value, which Login later parses with
                    ' Convert.ToInt32.
                    item.Value = CStr(DTR("Company_ID"))

                    ddlShippers.Items.Add(item)
                End While
            Else
                log.Warn("No Shipper records found!")
            End If

            ddlShippers.Visible = True

        Catch ex As Exception
            log.Error("Login.LoadExtraShippers", ex)
            ' On failure the list is disabled, but any items already added stay in it.
            ddlShippers.Enabled = False
        Finally
            security = Nothing
        End Try
    End Sub

    Private Sub SetDropDownListSelectedItemByValue(ByRef ddl As DropDownList, ByVal text As String)
        Try
            ' FindByValue compares with the upper-cased text. With no match it returns Nothing,
            ' IndexOf gives -1 and the selection is cleared; a DropDownList with items then
            ' reports its first item as selected.
            ddl.SelectedIndex = ddl.Items.IndexOf(ddl.Items.FindByValue(text.ToUpper))
        Catch ex As Exception
            log.Error("Login.SetDropDownListSelectedItemByText", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the inputs are disabled; lblMessage keeps the reason set by ValidateG2System.
    ''' </summary>
    Private Sub DisableControls()
        log.Debug("Disabling Login page controls")
        txtUserName.Enabled = False
        txtPassword.Enabled = False
        btnLogin.Enabled = False
        ddlShippers.Enabled = False
        log.Debug("Login page controls disabled")
    End Sub

    Private Sub SetVersion()
        Try
            lblVersion.Text = String.Format("EMS WebView {0}", _appVersion)
            log.Debug(String.Concat("EMS WebView ", _appVersion))
        Catch ex As Exception
            log.Error("Login.SetVersion", ex)
        End Try
    End Sub

    Private Sub SetCopyright()
        Try
            lblLoginCopyright.Text = String.Format("{0} | {1}", WEBVIEW_COPYRIGHT, WEBVIEW_BROWSER_SUPPORT)
        Catch ex As Exception
            log.Error("Login.SetCopyright", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unload runs after rendering, so the logger is not used again once it is set to Nothing here.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        log = Nothing
    End Sub
End Class
