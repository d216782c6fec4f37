' Serves an admin-only ASP.NET page that shows the stored configuration, lets the administrator
' edit it, and writes it back through AlvoTor.CConfig. Page_Load turns away requests that are not
' authenticated or whose Session("User") is not ADMIN. On the first GET it fills the form through
' LoadCurrentConfigurations, which reads _configFilePath into a CConfig and passes it to
' LoadConfigPage. LoadConfigPage rebuilds the shipper and class drop-downs from the database
' before selecting stored values in them. It maps each Boolean setting onto a two-item radio list,
' where item 0 means True. Save runs RemoveStylesOnFields, then ValidateUserInput, then copies the
' form onto a freshly read CConfig, writes it and keeps it in Session("Config"); Cancel and
' Restore refill the form through the same LoadConfigPage path.
Imports System
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Config

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Logger named after the Config type, shared by every handler and helper. No catch block on
    ''' this page rethrows; most log the exception and let the request carry on with whatever was
    ''' set before the failure.
    ''' </summary>
    Private log As log4net.ILog = _
        log4net.LogManager.GetLogger(GetType(Config))

    ''' <summary>
    ''' Drops the logger reference when the page object is disposed at the end of the request.
    ''' </summary>
    Private Sub Config_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        log = Nothing
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, before the clicked button's handler.
    ''' Unauthenticated users go to the forms login page. An authenticated user who is not ADMIN is
    ''' signed out, and the response is ended so no handler runs. Form setup happens only on the
    ''' first GET, because on postbacks Save must read the values the user posted, not freshly
    ''' loaded ones.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        log.Debug("Config - Me.Load")

        'Prevent caching for this page
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' An absolute expiry a month in the past, alongside NoCache, makes any stored copy of the
        ' settings page count as already expired, so the browser requests it again instead of
        ' showing old values.
        Response.ExpiresAbsolute = DateTime.Now.AddMonths(-1)
        log.Debug("Config Page set to no caching")

        'Check if User is Authenticated... redirect to LoginPage if necessary
        If Not Request.IsAuthenticated Then
            log.Warn("User not authenticated - redirected to Login page")
            ' RedirectToLoginPage sends the browser to the login URL configured for forms
            ' authentication, normally with a ReturnUrl pointing back to this page.
            FormsAuthentication.RedirectToLoginPage()

        Else

            'If User is not ADMIN Signout and return to LoginPage
            If Session("User") <> "ADMIN" Then
                ' A session with no User entry fails the ADMIN check as well. InvalidEntry signs
                ' the user out, clears the session and starts the redirect to the login page.
                InvalidEntry()
                ' Response.End stops the request right after the redirect is set up, so the rest
                ' of Page_Load and any clicked button handler never run for a non-admin user.
                Response.End()
            End If

            ' Control attributes and loaded values persist in view state, so this block runs once
            ' per visit. Repeating it on a postback would overwrite what the user just typed
            ' before the Save handler reads it.
            If Not IsPostBack Then

                'Apply styles to HyperLink buttons
                btnLogout.Attributes.Add("onmouseover", "UnderlineText('" & btnLogout.ClientID & "');")
                ' Each handler receives the control's ClientID, not its server ID, because
                ' ClientID is the id attribute actually rendered into the HTML that the client
                ' script has to find.
                btnLogout.Attributes.Add("onmouseout", "RemoveUnderlineText('" & btnLogout.ClientID & "');")

                hplBackToRTS.Attributes.Add("onmouseover", "UnderlineText('" & hplBackToRTS.ClientID & "');")
                hplBackToRTS.Attributes.Add("onmouseout", "RemoveUnderlineText('" & hplBackToRTS.ClientID & "');")

                hplBackToRTSFooter.Attributes.Add("onmouseover", "UnderlineText('" & hplBackToRTSFooter.ClientID & "');")
                hplBackToRTSFooter.Attributes.Add("onmouseout", "RemoveUnderlineText('" & hplBackToRTSFooter.ClientID & "');")

                'Limit Input on Weight textboxes
                txtWtLbs.Attributes.Add("onkeypress", "return OnlyNumbers(event);")
                ' The keypress handlers return the client function's result, so a false result
                ' cancels the key. Pounds use OnlyNumbers and ounces OnlyNumbersAndDecimal,
                ' matching UpdateConfigFile converting pounds with Convert.ToInt32 and ounces with
                ' Convert.ToDecimal. Those conversions still sit in their own Try blocks on the
                ' server.
                txtWtOzs.Attributes.Add("onkeypress", "return OnlyNumbersAndDecimal(event);")

                'Remove Error message from screen
                DisplayMessage(False)

                'Set version info
                SetVersion()

                ' The Boolean result is not used here. A failure is already logged, and if it
                ' happened inside LoadConfigPage an error message is already on screen.
                LoadCurrentConfigurations()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Wired to both the header and footer Save buttons so the two copies behave identically.
    ''' Validation, writing and messaging all happen inside UpdateConfigFile.
    ''' </summary>
    Protected Sub btnSaveConfig_Click(sender As Object, e As System.EventArgs) Handles btnSaveConfig.Click, btnSaveConfigHdr.Click
        UpdateConfigFile()
    End Sub

    ''' <summary>
    ''' Reloads the saved file into the form, discarding unsaved edits. The confirmation appears
    ''' only when the load succeeded. Otherwise any error text LoadConfigPage set stays visible, or
    ''' the message area stays blank if the CConfig could not be built.
    ''' </summary>
    Protected Sub btnCancelConfig_Click(sender As Object, e As System.EventArgs) Handles btnCancelConfig.Click, btnCancelConfigHdr.Click
        log.Debug("Config Page - btnCancelConfig.Click")
        Dim loadStatus As Boolean = LoadCurrentConfigurations()
        If loadStatus Then
            DisplayMessage(True, "All changes have been cancelled and last saved Configurations have been loaded")
        End If
    End Sub

    ''' <summary>
    ''' Shared by the header and footer Restore buttons. Neither this handler nor
    ''' RestoreDefaultConfigurations calls UpdateConfigFile, so writing the file happens only when
    ''' Save is pressed.
    ''' </summary>
    Protected Sub btnRestoreConfig_Click(sender As Object, e As System.EventArgs) Handles btnRestoreConfig.Click, btnRestoreConfigHdr.Click
        log.Debug("Config Page - btnRestoreConfig.Click")
        RestoreDefaultConfigurations()
    End Sub

    Protected Sub btnLogout_Click(sender As Object, e As System.EventArgs) Handles btnLogout.Click
        log.Debug("Config Page - btnLogout.Click")
        Logout()
    End Sub

    ''' <summary>
    ''' Clears the message labels and red borders, then reads the file at _configFilePath into a new
    ''' CConfig and lets LoadConfigPage copy it into the controls. Returns True only when
    ''' LoadConfigPage succeeds. An exception while building the CConfig is logged and returns False
    ''' without any on-screen message.
    ''' </summary>
    Private Function LoadCurrentConfigurations() As Boolean
        Dim oUserConfig As AlvoTor.CConfig = Nothing
        Dim status As Boolean = True

        Try
            log.Debug("Loading current user configurations")

            'Remove Error message from screen
            DisplayMessage(False)

            'Remove input style on fields
            RemoveStylesOnFields()

            'Load current configuration file
            oUserConfig = New AlvoTor.CConfig(_configFilePath)

            'Configure Config Page
            status = LoadConfigPage(oUserConfig)

        Catch ex As Exception
            log.Error("Config.LoadCurrentConfigurations", ex)
            status = False

        Finally
            ' Only the local reference is cleared. Nothing else keeps this CConfig, unlike the
            ' save path, which stores its object in the session.
            oUserConfig = Nothing
        End Try

        Return status
    End Function
    ''' <summary>
    ''' Shows _appVersion in the version label and logs it. A failure here is logged and does not
    ''' stop the rest of the first-load setup.
    ''' </summary>
    Private Sub SetVersion()
        Try

            lblVersion.Text = _appVersion

            log.Debug("EMS WebView " & _appVersion)

        Catch ex As Exception
            log.Error("Config.SetVersion", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Selects the item whose Value equals the upper-cased text. FindByValue returns Nothing when
    ''' no item matches, IndexOf(Nothing) then gives -1, and setting SelectedIndex to -1 clears the
    ''' selection. For example, a stored class ID of "9999" that is not in ddlDomClasses leaves no
    ''' item selected. Because of ToUpper, an item whose value holds lower-case letters can never be
    ''' matched.
    ''' </summary>
    Private Sub SetDropDownListSelectedItemByValue(ByRef ddl As DropDownList, ByVal text As String)
        Try
            ddl.SelectedIndex = ddl.Items.IndexOf(ddl.Items.FindByValue(text.ToUpper))
        Catch ex As Exception
            log.Error("Config.SetDropDownListSelectedItemByText", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Save path. Borders are reset first so only fields failing this attempt turn red, and failed
    ''' validation exits before any file is read or written. Form values are then copied onto a
    ''' CConfig freshly read from _configFilePath, so any setting the form does not show keeps its
    ''' stored value. Each conversion that could fail has its own Try, which leaves the stored value
    ''' in place and carries on with the rest of the form.
    ''' </summary>
    Private Sub UpdateConfigFile()
        Dim oUserConfig As AlvoTor.CConfig = Nothing

        Try
            log.Debug("Attempting to update User Config file")

            'Reset styles on input fields
            RemoveStylesOnFields()

            'Validate user's input before updating the config file
            If Not ValidateUserInput() Then
                Exit Sub
            End If

            'Load current configuration file to be updated with user's input
            oUserConfig = New AlvoTor.CConfig(_configFilePath)

            'Assign user's input to Config object so the Config file can be updated
            With oUserConfig
                ' CInt is not guarded here. If the shipper list has no items, SelectedValue is an
                ' empty string, CInt throws, and the outer Catch reports the error without writing
                ' the file.
                .DefaultShipper = CInt(ddlShippers.SelectedValue)
                ' Radio lists are read through Items(0).Selected, because item 0 is the True
                ' choice. LoadConfigPage uses the same layout when it puts values back into the
                ' form.
                .DisplayRates = rblDisplayRates.Items(0).Selected

                'Make sure the conversion of these params into integer values does not error out
                'When error occurs that is an indication that the drop down list got overwritten with 
                'invalid data
                Try
                    ' On a failed conversion, the class ID read from the file stays unchanged. The
                    ' default first items carry numeric values too ("2000" domestic, "2534"
                    ' international), so choosing one still converts and is saved like any other
                    ' class ID.
                    .DefaultDomesticClassID = Convert.ToInt32(ddlDomClasses.SelectedValue.Trim)
                Catch ex As Exception
                    log.Error("Config.UpdateConfigFile - Domestic Class ID", ex)
                End Try

                Try
                    .DefaultInternationalClassID = Convert.ToInt32(ddlIntlClasses.SelectedValue.Trim)
                Catch ex As Exception
                    log.Error("Config.UpdateConfigFile - Intl Class ID", ex)
                End Try

                .USPSCertifiedForms = rblEnableCertForms.Items(0).Selected

                .USPSCertifiedFormsURL = txtUSPSCertUrl.Text.Trim()
                .USPSCertifiedFormsLoginId = txtUSPSLoginId.Text.Trim()
                .USPSCertifiedFormsSenderId = txtUSPSSenderId.Text.Trim()
                .USPSCertifiedFormsEmail = txtUSPSEmail.Text.Trim()
                .USPSCertifiedFormsDUNS = txtUSPSDuns.Text.Trim()

                Dim trueVar As Boolean = True
                ' Select Case True runs the first Case whose expression is True, which is the
                ' first selected item. With item 2 selected the stored label is "2". With nothing
                ' selected, Case Else stores "3", the same index LoadConfigPage selects for an
                ' unrecognised stored value.
                Select Case trueVar
                    Case (rblOptionalLabel.Items(0).Selected)
                        .USPSCertifiedFormsOptionalLabel = "0"

                    Case (rblOptionalLabel.Items(1).Selected)
                        .USPSCertifiedFormsOptionalLabel = "1"

                    Case (rblOptionalLabel.Items(2).Selected)
                        .USPSCertifiedFormsOptionalLabel = "2"

                    Case (rblOptionalLabel.Items(3).Selected)
                        .USPSCertifiedFormsOptionalLabel = "3"

                    Case Else
                        .USPSCertifiedFormsOptionalLabel = "3"
                End Select

                .USPSCertifiedFormsLCD811Form = rblEnableLCD811.Items(0).Selected

                Dim trueVar2 As Boolean = True
                ' Same pattern for the form version: item 0 is stored as "1" and item 1 as "2",
                ' and no selection falls back to "1". This mirrors LoadConfigPage, where anything
                ' other than "2" selects item 0.
                Select Case trueVar2
                    Case (rblLCDVersion.Items(0).Selected)
                        .USPSCertifiedFormsLCD811Version = "1"

                    Case (rblLCDVersion.Items(1).Selected)
                        .USPSCertifiedFormsLCD811Version = "2"

                    Case Else
                        .USPSCertifiedFormsLCD811Version = "1"
                End Select

                .USPSCertifiedFormsCEL43Form = rblEnableCEL43.Items(0).Selected

                .SendEmail = rblEnableEmail.Items(0).Selected
                .EmailOnDemandOption = rblEmailOnDemand.Items(0).Selected
                .FromEmailAddress = txtFromAddress.Text.Trim()
                .ToEmailAddress = txtToAddress.Text.Trim()
                .CCEmailAddress = txtCCAddress.Text.Trim()
                .MessagePriority = ddlEmailPriority.SelectedItem.Text
                .MessageSubject = txtEmailSubject.Text.Trim()
                .SMTPHost = txtSMTPHost.Text.Trim()

                Try
                    ' An empty port box leaves the stored port unchanged instead of writing zero.
                    ' Non-numeric text throws inside the Try and also leaves the stored port
                    ' unchanged.
                    If Not txtSMTPPort.Text.Trim = String.Empty Then
                        .SMTPPort = Convert.ToInt32(txtSMTPPort.Text.Trim)
                    End If
                Catch ex As Exception
                    log.Error("Config.UpdateConfigFile - SMTP Port", ex)
                End Try
                .SMTPSSL = rblSSL.Items(0).Selected
                .SMTPAuthentication = rblAuthentication.Items(0).Selected
                .SMTPAuthenticationDomain = txtAuthDomain.Text.Trim
                .SMTPAuthenticationUserName = txtAuthUserName.Text.Trim
                .SMTPAuthenticationPassword = txtAuthPassword.Text.Trim

                .DefaultShipmentType = ddlShipmentType.SelectedItem.Value
                .DisplayPackageType = rblDisplayPackage.Items(0).Selected
                .DisplayCarrierEnvelopeType = rblDisplayCarEnv.Items(0).Selected
                .DisplayBatchOfMailType = rblDisplayBatchOfMail.Items(0).Selected

                .DisplayWeight = rblDisplayWeight.Items(0).Selected

                Try
                    ' Same guard for pounds: an empty box keeps the stored value.
                    ' ValidateUserInput has already rejected the case where pounds and ounces are
                    ' both empty or exactly "0".
                    If Not txtWtLbs.Text.Trim = String.Empty Then
                        .DefaultWeightLbs = Convert.ToInt32(txtWtLbs.Text)
                    End If
                Catch ex As Exception
                    log.Error("Config.UpdateConfigFile - Weight Lbs", ex)
                End Try

                Try
                    If Not txtWtOzs.Text.Trim = String.Empty Then
                        ' Convert.ToDecimal parses with the current culture, so the decimal
                        ' separator accepted here follows the server's culture settings, just as
                        ' the ToString in LoadConfigPage does.
                        .DefaultWeightOzs = Convert.ToDecimal(txtWtOzs.Text)
                    End If
                Catch ex As Exception
                    log.Error("Config.UpdateConfigFile - Weight Ozs", ex)
                End Try

                ' A hidden section cannot be required. When the ship-to section is switched off,
                ' Required is saved as False and the Required list is flipped to its second item,
                ' so the page shown after the save matches what was written.
                If rblDisplayAddSection.Items(0).Selected Then
                    .DisplayShipToAddressSection = True
                    .ShipToAddressRequired = rblShipToRequired.Items(0).Selected
                Else
                    .DisplayShipToAddressSection = False
                    .ShipToAddressRequired = False
                    rblShipToRequired.Items(0).Selected = False
                    rblShipToRequired.Items(1).Selected = True
                End If

                ' The carrier is required only while at least one way of picking it is shown. With
                ' both the drop-down and the best-way options off, all three flags are saved as
                ' False and the Required list is reset to its second item. With the drop-down off
                ' and best-way on, the user's Required choice is kept.
                If (rblDisplayCarrierDDL.Items(0).Selected = False) _
                        And (rblDisplayCarrierBestWay.Items(0).Selected = False) Then
                    .DisplayCarrierDropDownList = False
                    .DisplayCarrierBestWay = False
                    .CarrierRequired = False
                    rblCarrierRequired.Items(0).Selected = False
                    rblCarrierRequired.Items(1).Selected = True
                Else
                    .CarrierRequired = rblCarrierRequired.Items(0).Selected
                    .DisplayCarrierDropDownList = rblDisplayCarrierDDL.Items(0).Selected
                    .DisplayCarrierBestWay = rblDisplayCarrierBestWay.Items(0).Selected
                End If

                ' Each of the three account sections follows the ship-to rule: hiding the section
                ' clears its Required flag and resets its radio list. The rename text is saved
                ' whether or not the section is shown.
                If rblDisplayAcct1.Items(0).Selected Then
                    .DisplayAccount1Section = True
                    .Account1Required = rblAcct1Required.Items(0).Selected
                Else
                    .DisplayAccount1Section = False
                    .Account1Required = False
                    rblAcct1Required.Items(0).Selected = False
                    rblAcct1Required.Items(1).Selected = True
                End If
                .RenameAccount1 = txtAcct1Rename.Text.Trim()

                If rblDisplayAcct2.Items(0).Selected Then
                    .DisplayAccount2Section = True
                    .Account2Required = rblAcct2Required.Items(0).Selected
                Else
                    .DisplayAccount2Section = False
                    .Account2Required = False
                    rblAcct2Required.Items(0).Selected = False
                    rblAcct2Required.Items(1).Selected = True
                End If
                .RenameAccount2 = txtAcct2Rename.Text.Trim()

                If rblDisplayAcct3.Items(0).Selected Then
                    .DisplayAccount3Section = True
                    .Account3Required = rblAcct3Required.Items(0).Selected
                Else
                    .DisplayAccount3Section = False
                    .Account3Required = False
                    rblAcct3Required.Items(0).Selected = False
                    rblAcct3Required.Items(1).Selected = True
                End If
                .RenameAccount3 = txtAcct3Rename.Text.Trim()

                .DisplayShippingNotesSection = rblDisplayNotes.Items(0).Selected
                .RenameNotes = txtNotesRename.Text.Trim()
                .EnableEditAddressBook = rblEditAddress.Items(0).Selected
                .DisplayAttention = rblDisplayAttn.Items(0).Selected
                .DisplayAdditionalEmails = rblDisplayGlobalEmail.Items(0).Selected

                ' Link fields are saved trimmed even when the link is hidden. ValidateUserInput
                ' requires a URL only for links whose Display option is on.
                .Link1Display = rblDisplayLink1.Items(0).Selected
                .Link1URL = txtLink1URL.Text.Trim()
                .Link1Text = txtLink1Text.Text.Trim()
                .Link1ToolTip = txtLink1ToolTip.Text.Trim()

                .Link2Display = rblDisplayLink2.Items(0).Selected
                .Link2URL = txtLink2URL.Text.Trim()
                .Link2Text = txtLink2Text.Text.Trim()
                .Link2ToolTip = txtLink2ToolTip.Text.Trim()

                .Link3Display = rblDisplayLink3.Items(0).Selected
                .Link3URL = txtLink3URL.Text.Trim()
                .Link3Text = txtLink3Text.Text.Trim()
                .Link3ToolTip = txtLink3ToolTip.Text.Trim()

                .Link4Display = rblDisplayLink4.Items(0).Selected
                .Link4URL = txtLink4URL.Text.Trim()
                .Link4Text = txtLink4Text.Text.Trim()
                .Link4ToolTip = txtLink4ToolTip.Text.Trim()

                ' The CConfig's UpdateConfigFile reports success as a Boolean. Only on success is
                ' the object placed in Session("Config"), so the session copy changes only after a
                ' successful write. Setting the local to Nothing in Finally does not touch the
                ' session's reference.
                If .UpdateConfigFile Then
                    DisplayMessage(True, "EMS WebView config file successfully updated")

                    'Store configurations for current user
                    Session("Config") = oUserConfig

                Else
                    DisplayMessage(True, "An ERROR occurred while updating config file")
                End If
            End With

        Catch ex As Exception
            log.Error("Config.UpdateConfigFile", ex)
            DisplayMessage(True, "An ERROR occurred while updating config file")

        Finally
            oUserConfig = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Same flow as LoadCurrentConfigurations, except that the CConfig is constructed with True as
    ''' its second argument. The success message appears only when LoadConfigPage filled the form
    ''' without error. An exception while building the CConfig is only logged, leaving the message
    ''' area blank.
    ''' </summary>
    Private Sub RestoreDefaultConfigurations()
        Dim oUserConfig As AlvoTor.CConfig = Nothing

        Try
            log.Debug("Loading default user configurations")

            'Remove Error message from screen
            DisplayMessage(False)

            'Remove input style on fields
            RemoveStylesOnFields()

            'Load current configuration file
            oUserConfig = New AlvoTor.CConfig(_configFilePath, True)

            'Configure Config Page
            If LoadConfigPage(oUserConfig) Then
                DisplayMessage(True, "Default EMS WebView Configurations restored")
            End If

        Catch ex As Exception
            log.Error("Config.RestoreDefaultConfigurations", ex)

        Finally
            oUserConfig = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Copies a CConfig into the controls. The lists are rebuilt first, shippers and then classes,
    ''' because SetDropDownListSelectedItemByValue can only select values already present. For every
    ''' Boolean setting both radio items are written, since setting Selected on one ListItem does
    ''' not clear the other and a stale earlier choice would otherwise remain. On any exception the
    ''' method shows an error and returns False, leaving the fields already filled as they are.
    ''' </summary>
    Private Function LoadConfigPage(ByRef userConfig As AlvoTor.CConfig) As Boolean
        Dim status As Boolean = True

        Try
            log.Debug("Loading Configuration Page")

            With userConfig
                LoadExtraShippers()

                SetDropDownListSelectedItemByValue(ddlShippers, .DefaultShipper.ToString)

                If .DisplayRates Then
                    rblDisplayRates.Items(0).Selected = True
                    rblDisplayRates.Items(1).Selected = False
                Else
                    rblDisplayRates.Items(0).Selected = False
                    rblDisplayRates.Items(1).Selected = True
                End If

                LoadClassesOfService()

                SetDropDownListSelectedItemByValue(ddlDomClasses, .DefaultDomesticClassID.ToString)
                SetDropDownListSelectedItemByValue(ddlIntlClasses, .DefaultInternationalClassID.ToString)

                ' When the session flag is off, the certified-forms block is hidden with an inline
                ' display:none. The object's certified-forms values are reset before being copied
                ' below, so the hidden fields hold the reset values, and those are what a later
                ' Save posts back.
                If Not Session("USPSCertForms") Then
                    divUspsCertForms.Style.Add("display", "none")
                    .ResetUSPSCertifiedFormsConfig()
                End If

                If .USPSCertifiedForms Then
                    rblEnableCertForms.Items(0).Selected = True
                    rblEnableCertForms.Items(1).Selected = False
                Else
                    rblEnableCertForms.Items(0).Selected = False
                    rblEnableCertForms.Items(1).Selected = True
                End If

                txtUSPSCertUrl.Text = .USPSCertifiedFormsURL.Trim
                txtUSPSLoginId.Text = .USPSCertifiedFormsLoginId.Trim
                txtUSPSSenderId.Text = .USPSCertifiedFormsSenderId.Trim
                txtUSPSEmail.Text = .USPSCertifiedFormsEmail.Trim
                txtUSPSDuns.Text = .USPSCertifiedFormsDUNS.Trim

                ''''' Certified Forms Optional Label 
                For i As Integer = 0 To 3 Step 1
                    rblOptionalLabel.Items(i).Selected = False
                Next

                ' A stored "0" to "3" selects the item at that index, so "2" selects Items(2). Any
                ' other text, including an empty string, selects Items(3). UpdateConfigFile maps
                ' the same indexes back to the same strings.
                Select Case .USPSCertifiedFormsOptionalLabel.Trim
                    Case "0", "1", "2", "3"
                        rblOptionalLabel.Items(Convert.ToInt32(.USPSCertifiedFormsOptionalLabel.Trim)).Selected = True
                    Case Else
                        rblOptionalLabel.Items(3).Selected = True
                End Select
                If .USPSCertifiedFormsLCD811Form Then
                    rblEnableLCD811.Items(0).Selected = True
                    rblEnableLCD811.Items(1).Selected = False
                Else
                    rblEnableLCD811.Items(0).Selected = False
                    rblEnableLCD811.Items(1).Selected = True
                End If

                ' Only "2" selects item 1. A stored "1", or any unexpected value, selects item 0.
                Dim ver811 As String = .USPSCertifiedFormsLCD811Version.Trim
                If ver811 = "1" Then
                    rblLCDVersion.Items(0).Selected = True
                    rblLCDVersion.Items(1).Selected = False
                ElseIf ver811 = "2" Then
                    rblLCDVersion.Items(0).Selected = False
                    rblLCDVersion.Items(1).Selected = True
                Else
                    rblLCDVersion.Items(0).Selected = True
                    rblLCDVersion.Items(1).Selected = False
                End If

                If .USPSCertifiedFormsCEL43Form Then
                    rblEnableCEL43.Items(0).Selected = True
                    rblEnableCEL43.Items(1).Selected = False
                Else
                    rblEnableCEL43.Items(0).Selected = False
                    rblEnableCEL43.Items(1).Selected = True
                End If

                If .SendEmail Then
                    rblEnableEmail.Items(0).Selected = True
                    rblEnableEmail.Items(1).Selected = False
                Else
                    rblEnableEmail.Items(0).Selected = False
                    rblEnableEmail.Items(1).Selected = True
                End If

                If .EmailOnDemandOption Then
                    rblEmailOnDemand.Items(0).Selected = True
                    rblEmailOnDemand.Items(1).Selected = False
                Else
                    rblEmailOnDemand.Items(0).Selected = False
                    rblEmailOnDemand.Items(1).Selected = True
                End If

                txtFromAddress.Text = .FromEmailAddress.Trim
                txtToAddress.Text = .ToEmailAddress.Trim
                txtCCAddress.Text = .CCEmailAddress.Trim
                SetDropDownListSelectedItemByValue(ddlEmailPriority, .MessagePriority)
                txtEmailSubject.Text = .MessageSubject.Trim
                txtSMTPHost.Text = .SMTPHost.Trim
                txtSMTPPort.Text = .SMTPPort.ToString().Trim

                If .SMTPSSL Then
                    rblSSL.Items(0).Selected = True
                    rblSSL.Items(1).Selected = False
                Else
                    rblSSL.Items(0).Selected = False
                    rblSSL.Items(1).Selected = True
                End If

                If .SMTPAuthentication Then
                    rblAuthentication.Items(0).Selected = True
                    rblAuthentication.Items(1).Selected = False
                Else
                    rblAuthentication.Items(0).Selected = False
                    rblAuthentication.Items(1).Selected = True
                End If
                txtAuthDomain.Text = .SMTPAuthenticationDomain.Trim
                txtAuthUserName.Text = .SMTPAuthenticationUserName.Trim
                txtAuthPassword.Text = .SMTPAuthenticationPassword.Trim

                SetDropDownListSelectedItemByValue(ddlShipmentType, .DefaultShipmentType.Trim)

                If .DisplayPackageType Then
                    rblDisplayPackage.Items(0).Selected = True
                    rblDisplayPackage.Items(1).Selected = False
                Else
                    rblDisplayPackage.Items(0).Selected = False
                    rblDisplayPackage.Items(1).Selected = True
                End If
                If .DisplayCarrierEnvelopeType Then
                    rblDisplayCarEnv.Items(0).Selected = True
                    rblDisplayCarEnv.Items(1).Selected = False
                Else
                    rblDisplayCarEnv.Items(0).Selected = False
                    rblDisplayCarEnv.Items(1).Selected = True
                End If

                If .DisplayBatchOfMailType Then
                    rblDisplayBatchOfMail.Items(0).Selected = True
                    rblDisplayBatchOfMail.Items(1).Selected = False
                Else
                    rblDisplayBatchOfMail.Items(0).Selected = False
                    rblDisplayBatchOfMail.Items(1).Selected = True
                End If

                If .DisplayWeight Then
                    rblDisplayWeight.Items(0).Selected = True
                    rblDisplayWeight.Items(1).Selected = False
                Else
                    rblDisplayWeight.Items(0).Selected = False
                    rblDisplayWeight.Items(1).Selected = True
                End If
                ' Pounds and ounces are shown with ToString, so ounces appear in the server
                ' culture's decimal format, which Convert.ToDecimal reads back on Save under the
                ' same culture.
                txtWtLbs.Text = .DefaultWeightLbs.ToString
                txtWtOzs.Text = .DefaultWeightOzs.ToString

                If .DisplayShipToAddressSection Then
                    rblDisplayAddSection.Items(0).Selected = True
                    rblDisplayAddSection.Items(1).Selected = False
                Else
                    rblDisplayAddSection.Items(0).Selected = False
                    rblDisplayAddSection.Items(1).Selected = True
                End If
                ' Required flags are loaded as stored, independent of their Display flags. It is
                ' UpdateConfigFile that forces them off when the matching section is hidden.
                If .ShipToAddressRequired Then
                    rblShipToRequired.Items(0).Selected = True
                    rblShipToRequired.Items(1).Selected = False
                Else
                    rblShipToRequired.Items(0).Selected = False
                    rblShipToRequired.Items(1).Selected = True
                End If

                If .CarrierRequired Then
                    rblCarrierRequired.Items(0).Selected = True
                    rblCarrierRequired.Items(1).Selected = False
                Else
                    rblCarrierRequired.Items(0).Selected = False
                    rblCarrierRequired.Items(1).Selected = True
                End If
                If .DisplayCarrierDropDownList Then
                    rblDisplayCarrierDDL.Items(0).Selected = True
                    rblDisplayCarrierDDL.Items(1).Selected = False
                Else
                    rblDisplayCarrierDDL.Items(0).Selected = False
                    rblDisplayCarrierDDL.Items(1).Selected = True
                End If

                If .DisplayCarrierBestWay Then
                    rblDisplayCarrierBestWay.Items(0).Selected = True
                    rblDisplayCarrierBestWay.Items(1).Selected = False
                Else
                    rblDisplayCarrierBestWay.Items(0).Selected = False
                    rblDisplayCarrierBestWay.Items(1).Selected = True
                End If

                If .DisplayAccount1Section Then
                    rblDisplayAcct1.Items(0).Selected = True
                    rblDisplayAcct1.Items(1).Selected = False
                Else
                    rblDisplayAcct1.Items(0).Selected = False
                    rblDisplayAcct1.Items(1).Selected = True
                End If
                If .Account1Required Then
                    rblAcct1Required.Items(0).Selected = True
                    rblAcct1Required.Items(1).Selected = False
                Else
                    rblAcct1Required.Items(0).Selected = False
                    rblAcct1Required.Items(1).Selected = True
                End If
                txtAcct1Rename.Text = .RenameAccount1.Trim

                If .DisplayAccount2Section Then
                    rblDisplayAcct2.Items(0).Selected = True
                    rblDisplayAcct2.Items(1).Selected = False
                Else
                    rblDisplayAcct2.Items(0).Selected = False
                    rblDisplayAcct2.Items(1).Selected = True
                End If
                If .Account2Required Then
                    rblAcct2Required.Items(0).Selected = True
                    rblAcct2Required.Items(1).Selected = False
                Else
                    rblAcct2Required.Items(0).Selected = False
                    rblAcct2Required.Items(1).Selected = True
                End If
                txtAcct2Rename.Text = .RenameAccount2.Trim

                If .DisplayAccount3Section Then
                    rblDisplayAcct3.Items(0).Selected = True
                    rblDisplayAcct3.Items(1).Selected = False
                Else
                    rblDisplayAcct3.Items(0).Selected = False
                    rblDisplayAcct3.Items(1).Selected = True
                End If
                If .Account3Required Then
                    rblAcct3Required.Items(0).Selected = True
                    rblAcct3Required.Items(1).Selected = False
                Else
                    rblAcct3Required.Items(0).Selected = False
                    rblAcct3Required.Items(1).Selected = True
                End If
                txtAcct3Rename.Text = .RenameAccount3.Trim

                If .DisplayShippingNotesSection Then
                    rblDisplayNotes.Items(0).Selected = True
                    rblDisplayNotes.Items(1).Selected = False
                Else
                    rblDisplayNotes.Items(0).Selected = False
                    rblDisplayNotes.Items(1).Selected = True
                End If
                txtNotesRename.Text = .RenameNotes.Trim

                If .EnableEditAddressBook Then
                    rblEditAddress.Items(0).Selected = True
                    rblEditAddress.Items(1).Selected = False
                Else
                    rblEditAddress.Items(0).Selected = False
                    rblEditAddress.Items(1).Selected = True
                End If

                If .DisplayAttention Then
                    rblDisplayAttn.Items(0).Selected = True
                    rblDisplayAttn.Items(1).Selected = False
                Else
                    rblDisplayAttn.Items(0).Selected = False
                    rblDisplayAttn.Items(1).Selected = True
                End If

                If .DisplayAdditionalEmails Then
                    rblDisplayGlobalEmail.Items(0).Selected = True
                    rblDisplayGlobalEmail.Items(1).Selected = False
                Else
                    rblDisplayGlobalEmail.Items(0).Selected = False
                    rblDisplayGlobalEmail.Items(1).Selected = True
                End If

                ' Links load without any check. A Display-on link with an empty URL fills the form
                ' normally and is rejected only when the user tries to save.
                If .Link1Display Then
                    rblDisplayLink1.Items(0).Selected = True
                    rblDisplayLink1.Items(1).Selected = False
                Else
                    rblDisplayLink1.Items(0).Selected = False
                    rblDisplayLink1.Items(1).Selected = True
                End If
                txtLink1URL.Text = .Link1URL.Trim
                txtLink1Text.Text = .Link1Text.Trim
                txtLink1ToolTip.Text = .Link1ToolTip.Trim

                If .Link2Display Then
                    rblDisplayLink2.Items(0).Selected = True
                    rblDisplayLink2.Items(1).Selected = False
                Else
                    rblDisplayLink2.Items(0).Selected = False
                    rblDisplayLink2.Items(1).Selected = True
                End If
                txtLink2URL.Text = .Link2URL.Trim
                txtLink2Text.Text = .Link2Text.Trim
                txtLink2ToolTip.Text = .Link2ToolTip.Trim

                If .Link3Display Then
                    rblDisplayLink3.Items(0).Selected = True
                    rblDisplayLink3.Items(1).Selected = False
                Else
                    rblDisplayLink3.Items(0).Selected = False
                    rblDisplayLink3.Items(1).Selected = True
                End If
                txtLink3URL.Text = .Link3URL.Trim
                txtLink3Text.Text = .Link3Text.Trim
                txtLink3ToolTip.Text = .Link3ToolTip.Trim

                If .Link4Display Then
                    rblDisplayLink4.Items(0).Selected = True
                    rblDisplayLink4.Items(1).Selected = False
                Else
                    rblDisplayLink4.Items(0).Selected = False
                    rblDisplayLink4.Items(1).Selected = True
                End If
                txtLink4URL.Text = .Link4URL.Trim
                txtLink4Text.Text = .Link4Text.Trim
                txtLink4ToolTip.Text = .Link4ToolTip.Trim

            End With

        Catch ex As Exception
            log.Error("Config.LoadConfigPage", ex)
            DisplayMessage(True, "An ERROR occurred while loading Config page")
            status = False
        End Try

        Return status
    End Function

    ''' <summary>
    ''' Signs out of forms authentication, empties and abandons the session, then redirects to
    ''' Logout.aspx. Passing False to Redirect lets the request finish normally instead of aborting
    ''' the thread, so the Catch here is not hit by the redirect itself.
    ''' </summary>
    Private Sub Logout()
        Try

            log.Debug("User clicked Logout")

            FormsAuthentication.SignOut()

            Session.Clear()
            Session.Abandon()

            Response.Redirect("Logout.aspx", False)

        Catch ex As Exception
            log.Error("Config.Logout", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same sign-out and session teardown as Logout, but sends the user to the forms login page.
    ''' RedirectToLoginPage does not end the response, which is why Page_Load calls Response.End
    ''' right after this returns.
    ''' </summary>
    Private Sub InvalidEntry()
        Try
            log.Warn("User other than ADMIN attempted to access Config Page")

            FormsAuthentication.SignOut()
            Session.Clear()
            Session.Abandon()

            FormsAuthentication.RedirectToLoginPage()

        Catch ex As Exception
            log.Error("Config.InvalidEntry", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the header and footer message labels together and gives both the same text.
    ''' Calling it with False and no message both hides and blanks them. Label text is rendered as
    ''' HTML, so the &lt;br /&gt; in the validation message becomes a line break.
    ''' </summary>
    Private Sub DisplayMessage(ByVal how As Boolean, Optional ByVal msg As String = "")
        Try
            lblMessage.Visible = how
            lblMessageHdr.Visible = how
            lblMessage.Text = msg
            lblMessageHdr.Text = msg

        Catch ex As Exception
            log.Error("Config.DisplayMessage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both class drop-downs. Each list starts with a fixed default item ("2000" domestic,
    ''' "2534" international), then gets one item per row from AlvoTor.CCarrier, valued by
    ''' Carrier_ID. Clearing first stops repeated loads from Cancel or Restore stacking duplicates.
    ''' If the domestic query throws, the Catch also skips the international query, leaving that
    ''' list with only its default item.
    ''' </summary>
    Private Sub LoadClassesOfService()

        Dim oCarrier As AlvoTor.CCarrier = Nothing
        Dim readerDomClasses As System.Data.DataTableReader = Nothing
        Dim readerIntlClasses As System.Data.DataTableReader = Nothing
        Dim ddlItem As System.Web.UI.WebControls.ListItem = Nothing

        Try
            log.Debug("Initializing Domestic Classes DropDownList")
            ddlDomClasses.Items.Clear()
            'Add default item
            ddlItem = New ListItem("Use EMS WebView Default Class")
            ddlItem.Value = "2000"
            ddlDomClasses.Items.Add(ddlItem)

            log.Debug("Initializing Intl Classes DropDownList")
            ddlIntlClasses.Items.Clear()
            'Add default item
            ddlItem = New ListItem("Use EMS WebView Default International Class")
            ddlItem.Value = "2534"
            ddlIntlClasses.Items.Add(ddlItem)

            log.Debug("Attempting to retrieve Domestic Classes")
            oCarrier = New AlvoTor.CCarrier(_connectionFilePath)
            readerDomClasses = oCarrier.GetDomesticClassesOfService()

            If readerDomClasses.HasRows Then
                log.Debug("Retrieved domestic classes")

                Do While readerDomClasses.Read
                    ' The label avoids repeating the carrier name. If the class text already
                    ' contains the carrier name (compared upper-cased), the class text is used
                    ' alone; otherwise the text is "Carrier Class". For example, carrier "North"
                    ' with class "North Priority" gives "North Priority", and class "Priority"
                    ' also gives "North Priority".
                    If readerDomClasses("Class_VC").ToString().ToUpper().Contains(readerDomClasses("Carrier_VC").ToString().ToUpper()) Then
                        ddlItem = New ListItem(CStr(readerDomClasses("Class_VC")))
                    Else
                        ddlItem = New ListItem(CStr(readerDomClasses("Carrier_VC") & " " & readerDomClasses("Class_VC")))
                    End If

                    ddlItem.Value = CStr(readerDomClasses("Carrier_ID"))

                    ddlDomClasses.Items.Add(ddlItem)
                Loop
            Else
                log.Debug("No Domestic records returned")
            End If

            log.Debug("Attempting to retrieve Intl Classes")
            readerIntlClasses = oCarrier.GetIntlClassesOfService()


            If readerIntlClasses.HasRows Then
                log.Debug("Retrieved intl classes")

                Do While readerIntlClasses.Read
                    ' International rows use the same naming rule and Carrier_ID value as the
                    ' domestic rows above.
                    If readerIntlClasses("Class_VC").ToString().ToUpper().Contains(readerIntlClasses("Carrier_VC").ToString().ToUpper()) Then
                        ddlItem = New ListItem(CStr(readerIntlClasses("Class_VC")))
                    Else
                        ddlItem = New ListItem(CStr(readerIntlClasses("Carrier_VC") & " " & readerIntlClasses("Class_VC")))
                    End If

                    ddlItem.Value = CStr(readerIntlClasses("Carrier_ID"))

                    ddlIntlClasses.Items.Add(ddlItem)
                Loop
            Else
                log.Debug("No Intl records returned")
            End If


        Catch ex As Exception
            log.Error("Config.LoadClassesOfService", ex)
        Finally
            readerDomClasses = Nothing
            readerIntlClasses = Nothing
            oCarrier = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills ddlShippers from GetExtraShippers on AlvoTor.CSecurity, one item per row valued by
    ''' Company_ID. No default item is added, so an empty result leaves the list empty and the
    ''' stored DefaultShipper cannot be selected. On an exception the list is disabled so the user
    ''' cannot pick from a partly filled list.
    ''' </summary>
    Private Sub LoadExtraShippers()
        Dim oSecurity As AlvoTor.CSecurity = Nothing
        Dim readerShippers As System.Data.DataTableReader = Nothing
        Dim ddlItem As System.Web.UI.WebControls.ListItem = Nothing

        Try
            log.Debug("Initializing Extra Shipppers DropDownList")
            ddlShippers.Items.Clear()

            oSecurity = New AlvoTor.CSecurity(_connectionFilePath)
            readerShippers = oSecurity.GetExtraShippers()

            If readerShippers.HasRows Then
                log.Debug("Retrieved Shipper data")

                Do While readerShippers.Read
                    ' The text is "Company | ZIP State", with the ZIP cut to its first five
                    ' characters, so "12345-6789" becomes "12345". A shorter ZIP is shown whole.
                    ddlItem = New ListItem(String.Format("{0} | {1} {2}", readerShippers("Company_Name_VC"), Microsoft.VisualBasic.Left(readerShippers("Zip_VC").ToString().Trim, 5), readerShippers("State_VC").ToString().Trim))
                    ddlItem.Value = CStr(readerShippers("Company_ID"))
                    ddlShippers.Items.Add(ddlItem)
                Loop
            Else
                log.Warn("No Shipper records found!")
            End If

        Catch ex As Exception
            log.Error("Config.LoadExtraShippers", ex)
            'Disabling drop down will prevent records from having an invalid value
            ddlShippers.Enabled = False

        Finally
            oSecurity = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Weight is always checked; the certified-forms, SMTP and link fields are checked only while
    ''' their option is on. Every failing box is marked instead of stopping at the first, so one
    ''' Save shows all problems. Returns True when nothing failed. On an unexpected exception it
    ''' logs and falls off the end of the Function, which in VB returns the Boolean default False,
    ''' so the save is skipped.
    ''' </summary>
    Private Function ValidateUserInput() As Boolean
        Dim isValid As Boolean = True

        Try
            'Weight fields validation
            If ((txtWtLbs.Text.Trim = String.Empty) Or (txtWtLbs.Text.Trim = "0")) _
            And ((txtWtOzs.Text.Trim = String.Empty) Or (txtWtOzs.Text.Trim = "0")) Then
                ' Weight fails only when both boxes are empty or exactly "0". Pounds "0" with
                ' ounces "" fails, while pounds "0" with ounces "4.5" passes. Both boxes are
                ' marked together because either one would fix the problem.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtWtLbs)
                SetInvalidDataTextBoxStyle(StyleType.Required, txtWtOzs)
                isValid = False
            End If

            'UPSFC Configuration
            If rblEnableCertForms.Items(0).Selected Then

                ' These five fields are required only while certified forms are enabled, and only
                ' their presence is checked, not their format.
                If txtUSPSCertUrl.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtUSPSCertUrl)
                    isValid = False
                End If

                If txtUSPSLoginId.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtUSPSLoginId)
                    isValid = False
                End If

                If txtUSPSSenderId.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtUSPSSenderId)
                    isValid = False
                End If

                If txtUSPSEmail.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtUSPSEmail)
                    isValid = False
                End If

                If txtUSPSDuns.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtUSPSDuns)
                    isValid = False
                End If

            End If

            'SMTP Configuration
            If rblEnableEmail.Items(0).Selected Then
                'From Address
                If txtFromAddress.Text.Trim = String.Empty Then
                    ' From must be a single address. A blank box and an address rejected by
                    ' ValidEmailFormat both mark the box.
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtFromAddress)
                    isValid = False
                ElseIf Not AlvoTor.CAddressBook.ValidEmailFormat(txtFromAddress.Text.Trim) Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtFromAddress)
                    isValid = False
                End If

                'To Address
                If txtToAddress.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtToAddress)
                    isValid = False
                Else
                    'Address might have multiple email addresses separated by ';'
                    Dim separatorChar As Char() = {";"}
                    ' Split keeps empty pieces, and the loop skips them, so two addresses followed
                    ' by a trailing ';' are accepted. The first malformed address marks the box
                    ' and ends the loop.
                    Dim emailArr As String() = txtToAddress.Text.Trim.Split(separatorChar)
                    For Each emailAddr As String In emailArr
                        If Not emailAddr.Trim = String.Empty Then
                            If Not AlvoTor.CAddressBook.ValidEmailFormat(emailAddr.Trim) Then
                                SetInvalidDataTextBoxStyle(StyleType.Format, txtToAddress)
                                isValid = False
                                Exit For
                            End If
                        End If
                    Next
                End If

                'CC Address
                If Not txtCCAddress.Text.Trim = String.Empty Then
                    'CCAddress might have multiple email addresses separated by ';'
                    Dim separatorChar As Char() = {";"}
                    ' CC is optional. An empty box passes; otherwise each address gets the same
                    ' check as in To.
                    Dim emailArr As String() = txtCCAddress.Text.Trim.Split(separatorChar)
                    For Each emailAddr As String In emailArr
                        If Not emailAddr.Trim = String.Empty Then
                            If Not AlvoTor.CAddressBook.ValidEmailFormat(emailAddr.Trim) Then
                                SetInvalidDataTextBoxStyle(StyleType.Format, txtCCAddress)
                                isValid = False
                                Exit For
                            End If
                        End If
                    Next
                End If

                'Email subject label
                If txtEmailSubject.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtEmailSubject)
                    isValid = False
                End If

                'SMTP Host
                If txtSMTPHost.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtSMTPHost)
                    isValid = False
                End If

                'SMTP Port
                If txtSMTPPort.Text.Trim = String.Empty Then
                    ' Only presence is checked for the port. Non-numeric text passes here, and the
                    ' guarded conversion in UpdateConfigFile then leaves the stored port
                    ' unchanged.
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtSMTPPort)
                    isValid = False
                End If

                'SMTP Authentication Info
                If rblAuthentication.Items(0).Selected Then
                    ' With authentication on, user name and password are required, but the domain
                    ' is not.
                    If txtAuthUserName.Text.Trim = String.Empty Then
                        SetInvalidDataTextBoxStyle(StyleType.Required, txtAuthUserName)
                        isValid = False
                    End If
                    If txtAuthPassword.Text.Trim = String.Empty Then
                        SetInvalidDataTextBoxStyle(StyleType.Required, txtAuthPassword)
                        isValid = False
                    End If
                End If
            End If

            'Message Link1 URL
            If rblDisplayLink1.Items(0).Selected Then
                ' Each link needs a URL only when its Display option is on; link text and tooltip
                ' are never required.
                If txtLink1URL.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtLink1URL)
                    isValid = False
                End If
            End If

            'Message Link2 URL
            If rblDisplayLink2.Items(0).Selected Then
                If txtLink2URL.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtLink2URL)
                    isValid = False
                End If
            End If

            'Message Link3 URL
            If rblDisplayLink3.Items(0).Selected Then
                If txtLink3URL.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtLink3URL)
                    isValid = False
                End If
            End If

            'Message Link4 URL
            If rblDisplayLink4.Items(0).Selected Then
                If txtLink4URL.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtLink4URL)
                    isValid = False
                End If
            End If

            ' One summary message covers every failure, and the red borders show which fields need
            ' attention.
            If Not isValid Then
                DisplayMessage(True, "Configuration information not valid... please review form. <br /> Fields highlighted in Red indicate required data or invalid format.")
            End If

            'Return validated status
            Return isValid

        Catch ex As Exception
            log.Error("Config.ValidateUserInput", ex)
        End Try
    End Function

    ''' <summary>
    ''' Labels a marked field as either a missing value (Required) or a malformed one (Format) when
    ''' ValidateUserInput highlights it.
    ''' </summary>
    Private Enum StyleType
        Required = 1
        Format = 2
    End Enum

    ''' <summary>
    ''' Clears the red border from every field ValidateUserInput can mark. TextBox style properties
    ''' persist in view state across postbacks, so without this reset a field corrected since the
    ''' previous attempt would stay red. Errors here are swallowed without logging.
    ''' </summary>
    Private Sub RemoveStylesOnFields()
        Try
            'Remove Invalid Data style from fields
            'Weight fields
            RemoveInvalidDataStyle(txtWtLbs)
            RemoveInvalidDataStyle(txtWtOzs)
            'USPS Certified Forms fields
            RemoveInvalidDataStyle(txtUSPSCertUrl)
            RemoveInvalidDataStyle(txtUSPSLoginId)
            RemoveInvalidDataStyle(txtUSPSSenderId)
            RemoveInvalidDataStyle(txtUSPSEmail)
            RemoveInvalidDataStyle(txtUSPSDuns)
            'SMTP fields
            RemoveInvalidDataStyle(txtFromAddress)
            RemoveInvalidDataStyle(txtToAddress)
            RemoveInvalidDataStyle(txtCCAddress)
            RemoveInvalidDataStyle(txtEmailSubject)
            RemoveInvalidDataStyle(txtSMTPHost)
            RemoveInvalidDataStyle(txtSMTPPort)
            RemoveInvalidDataStyle(txtAuthUserName)
            RemoveInvalidDataStyle(txtAuthPassword)
            'Message hyperlinks
            RemoveInvalidDataStyle(txtLink1URL)
            RemoveInvalidDataStyle(txtLink2URL)
            RemoveInvalidDataStyle(txtLink3URL)
            RemoveInvalidDataStyle(txtLink4URL)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gives the box a 1-pixel solid red border, the highlight the validation message refers to.
    ''' </summary>
    Private Sub SetInvalidDataTextBoxStyle(ByVal style As StyleType, ByRef txtBox As TextBox)
        log.Debug("Applying style to TextBox: " & txtBox.ID)
        txtBox.BorderStyle = BorderStyle.Solid
        txtBox.BorderWidth = Unit.Pixel(1)
        txtBox.BorderColor = Drawing.Color.Red
    End Sub
    ''' <summary>
    ''' Returns the border to NotSet, with an empty width and colour, so the page's own styling
    ''' decides the border again.
    ''' </summary>
    Private Sub RemoveInvalidDataStyle(ByRef txtBox As TextBox)
        txtBox.BorderStyle = BorderStyle.NotSet
        txtBox.BorderWidth = Nothing
        txtBox.BorderColor = Nothing
    End Sub

    ''' <summary>
    ''' Opens the URL currently typed in the box, not the saved one, in a new window.
    ''' JavaScriptStringEncode escapes quotes and backslashes so the text stays inside the
    ''' single-quoted literal. The script is registered through ScriptManager so it is emitted on
    ''' both full and partial postbacks.
    ''' </summary>
    Protected Sub btnTestUSPSUrl_Click(sender As Object, e As System.EventArgs) Handles btnTestUSPSUrl.Click
        Dim StrScript As String = String.Format("window.open('{0}');", HttpUtility.JavaScriptStringEncode(txtUSPSCertUrl.Text))
        ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "PopupScript", StrScript, True)
    End Sub

    ''' <summary>
    ''' Builds a GET URL for generateCertified_NP.aspx under the typed base URL. The query mixes the
    ''' saved login ID, the typed email and DUNS, fixed test addressee values, and the sender
    ''' company data held in Session("UFD"). If anything throws, for example a missing
    ''' Session("UFD") entry, the method returns an empty string, and the test button then opens a
    ''' window with no address.
    ''' </summary>
    Private Function GetTestCertForm() As String
        Dim retMe As String

        Dim sbForm As System.Text.StringBuilder = Nothing
        Dim oConfig As AlvoTor.CConfig = Nothing

        Try
            sbForm = New System.Text.StringBuilder

            Dim url As String = txtUSPSCertUrl.Text.Trim
            If Not url.StartsWith("http://", StringComparison.CurrentCultureIgnoreCase) _
                    AndAlso Not url.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) Then
                url = "http://" & txtUSPSCertUrl.Text.Trim
            End If
            sbForm.Append(url & "/generateCertified_NP.aspx?")

            oConfig = New AlvoTor.CConfig(_configFilePath)

            sbForm.Append(String.Format("UserID={0}", oConfig.USPSCertifiedFormsLoginId))    'Must use the real ID 
            sbForm.Append(String.Format("&UserEmail={0}", txtUSPSEmail.Text.Trim))
            sbForm.Append("&FormType=2")

            'Destination
            sbForm.Append("&AddresseeContact=TestContact")
            sbForm.Append("&AddresseeCompany=TestCompany")
            sbForm.Append("&AddresseeAddress=TestAddress")
            sbForm.Append("&AddresseeAddress2=TestAddress2")
            sbForm.Append("&AddresseeCity=TestCity")
            sbForm.Append("&AddresseeState=TestState")
            sbForm.Append("&AddresseeZip=TestZip")
            sbForm.Append("&AddresseeCode=TestCode")
            sbForm.Append("&AddresseeCode2=TestCode2")
            sbForm.Append("&InternalCode=TestInternalCode")
            sbForm.Append("&FileNumber=TestFileNumber")
            sbForm.Append("&InternalFileNumber=TestInternalFileNumber")

            'Sender
            sbForm.Append("&SenderContact=John Doe")
            ' Sender values come from the late-bound Session("UFD") object and are escaped with
            ' Uri.EscapeDataString, so spaces or ampersands in a company name do not break the
            ' query string.
            sbForm.Append(String.Format("&SenderCompany={0}", Uri.EscapeDataString(Session("UFD").CompanyName)))
            sbForm.Append(String.Format("&SenderAddress={0}", Uri.EscapeDataString(Session("UFD").CompanyAddress1)))
            sbForm.Append(String.Format("&SenderAddress2={0}", Uri.EscapeDataString(Session("UFD").CompanyAddress2)))
            sbForm.Append(String.Format("&SenderCity={0}", Uri.EscapeDataString(Session("UFD").CompanyCity)))
            sbForm.Append(String.Format("&SenderState={0}", Uri.EscapeDataString(Session("UFD").CompanyState)))
            sbForm.Append(String.Format("&SenderZip={0}", Uri.EscapeDataString(Session("UFD").CompanyZIPCode)))

            sbForm.Append("&Weight=0")
            sbForm.Append("&ReturnReceipt=")
            sbForm.Append("&ERR=checkbox")
            sbForm.Append("&RestrictedDelivery=")
            sbForm.Append("&Optlbl=3")
            sbForm.Append("&SenderID=74")
            sbForm.Append(String.Format("&DUNSNumber={0}", Uri.EscapeDataString(txtUSPSDuns.Text.Trim)))
            sbForm.Append("&PackageType=Letter")

            retMe = sbForm.ToString

        Catch ex As Exception
            log.Error("Config.GetTestCertForm", ex)
            retMe = String.Empty
        End Try


        Return retMe
    End Function

    ''' <summary>
    ''' Opens the test form URL in a new window. Its script key differs from the one used by the URL
    ''' test button, so the two registrations cannot replace each other on the same page.
    ''' </summary>
    Protected Sub btnFormTest_Click(sender As Object, e As System.EventArgs) Handles btnFormTest.Click
        Dim StrScript As String = String.Format("window.open('{0}');", HttpUtility.JavaScriptStringEncode(GetTestCertForm))
        ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "PopupScript2", StrScript, True)
    End Sub

    ''' <summary>
    ''' Reads the feature setting through AlvoTor.CData built from _connectionFilePath. It pairs
    ''' with UpdateUSPSCertifiedFormsConfigType below, which writes 2 for on and -1 for off, values
    ''' this reader treats as on and off respectively.
    ''' </summary>
    Private Function USPSCertifiedFormsConfigAvailable() As Boolean
        Dim retVal As Boolean
        Dim oData As AlvoTor.CData = Nothing

        Try
            oData = New AlvoTor.CData(_connectionFilePath)
            ' A stored type of 1 or -1 counts as off; any other value counts as on, and a failed
            ' lookup counts as off.
            Dim configType = oData.GetUSPSCertifiedFormsConfigType()
            If configType = 1 OrElse configType = -1 Then
                'Feature disabled
                retVal = False
            Else
                'Feature enabled
                retVal = True
            End If

        Catch ex As Exception
            log.Error("", ex)
            retVal = False

        Finally
            oData = Nothing
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Writes 2 to enable the feature or -1 to disable it, and returns whatever the data call
    ''' reports. An exception is logged and returns False, so callers cannot tell a failed write
    ''' from an exception.
    ''' </summary>
    Private Function UpdateUSPSCertifiedFormsConfigType(ByVal enabled As Boolean) As Boolean
        Dim oData As AlvoTor.CData = Nothing

        Try
            oData = New AlvoTor.CData(_connectionFilePath)
            If enabled Then
                'Feature enabled
                Return oData.UpdateUSPSCertifiedFormsConfigType(2)
            Else
                'Feature disabled
                Return oData.UpdateUSPSCertifiedFormsConfigType(-1)
            End If

        Catch ex As Exception
            log.Error("Config.UpdateUSPSCertifiedFormsConfigType", ex)
            Return False

        Finally
            oData = Nothing
        End Try

    End Function
End Class
