' Manages the address book form on this page: it resets session storage for attention details,
' deletes records, checks form input country by country, marks and clears invalid fields, and
' enables or disables attention controls. ProcessAddressSave runs ValidAddBookUserInput first. It
' then either saves directly or hands off to ProcessAddressValidation, which may save on the
' caller's behalf. ProcessAddressValidation stores the validation type in
' Session("ValidationType") before LoadAVObject runs, because LoadAVObject reads that key to
' choose between the address book fields and the new ship-to fields. Each method catches its own
' exceptions and logs them, except LoadAVObject, which rethrows.
#Region "Imports"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports log4net
Imports AlvoTor

#End Region

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Replaces both session entries with new empty collections, so earlier attention data is
    ''' dropped rather than merged; any exception is logged and swallowed.
    ''' </summary>
    Private Sub InitializeAddBookRecordSession()

        Try
            log.Debug("Initializing Address Book Session vars")

            Session("AddBookAttnDetail") = New ArrayList
            Session("AddBookAttnEmail") = New Hashtable

        Catch ex As Exception
            log.Error("RTS.InitializeAddBookRecordSession", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the record whose ID is held in the hidden ship-to field. On success it resets the
    ''' address book and registers a script to clear the ship-to; on failure the label shows the
    ''' error text returned by the delete call.
    ''' </summary>
    Private Sub DeleteAddBookRecord()

        Dim oAddressBook As CAddressBook = Nothing
        Dim sError As String = String.Empty

        Try
            log.Debug("Attempting to delete Address Book Record [ShipToID: " & hdnAddBookShipToID.Value & "]")

            oAddressBook = New CAddressBook(MGlobal._connectionFilePath)

            ' Convert.ToInt32 throws on an empty or non-numeric hidden value; the catch below logs
            ' it and leaves the message label unchanged.
            If CBool(oAddressBook.DeleteAddressBook(Convert.ToInt32(hdnAddBookShipToID.Value), sError)) Then
                log.Debug("Address Book record successfully deleted")
                ResetAddressBook()

                RegisterScriptToClearRTSShipTo()
            Else
                log.Debug("Unable to delete Address Book Record - " & sError)
                lblAddBookMsg.Text = sError
            End If
        Catch ex As Exception
            log.Error("RTS.DeleteAddBookRecord", ex)
        Finally
            oAddressBook = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Runs every check without stopping at the first failure, so all bad fields can be marked in
    ''' one pass. The three flags decide which section messages are shown, and any exception makes
    ''' the function return False.
    ''' </summary>
    Private Function ValidAddBookUserInput() As Boolean

        Dim bValid As Boolean = True
        Dim bAddrError As Boolean = False
        Dim bAttnError As Boolean = False
        Dim bEmailError As Boolean = False

        Try
            log.Debug("Validating Address Book information")

            If ValidateAddBookNumber(txtAddBookNumber, lblAddBookNumMsg, hdnAddBookNumber) = False Then
                bAddrError = True
                bValid = False
            End If
            If ValidateAddBookRequiredField(txtAddBookName) = False Then
                bAddrError = True
                bValid = False
            End If
            If ValidateAddBookRequiredField(txtAddBookAdd1) = False Then
                bAddrError = True
                bValid = False
            End If
            If ValidateAddBookRequiredField(txtAddBookCity) = False Then
                bAddrError = True
                bValid = False
            End If

            ' Takes the first two characters of the displayed country text, upper-cased; text
            ' beginning "US" selects the US branch. For US, CA, MX and PR, the state is required
            ' and then checked against that country's list. Only the US also checks the ZIP
            ' against a lookup after its format passes; every other country gets the format check
            ' only.
            Select Case ddlAddBookCountries.SelectedItem.Text.ToUpper.Substring(0, 2)
                Case "US"
                    If ValidateAddBookRequiredField(txtAddBookState) = False Then
                        bAddrError = True
                        bValid = False
                    Else
                        If Not ValidateUSState(txtAddBookState, lblAddBookInvalidState) Then
                            bAddrError = True
                            bValid = False
                        End If
                    End If
                    ' The ZIP lookup runs only when the format check passes, so a badly formatted
                    ' ZIP is not also looked up.
                    If Not ValidateZIPCodeFormat(txtAddBookZipCode, ddlAddBookCountries.SelectedItem.Text) Then
                        bAddrError = True
                        bValid = False
                    Else
                        If Not ValidateUSZIPCode(txtAddBookZipCode, lblAddBookInvalidZip) Then
                            bAddrError = True
                            bValid = False
                        End If
                    End If
                Case "CA"
                    If ValidateAddBookRequiredField(txtAddBookState) = False Then
                        bAddrError = True
                        bValid = False
                    Else
                        If Not ValidateCAState(txtAddBookState, lblAddBookInvalidState) Then
                            bAddrError = True
                            bValid = False
                        End If
                    End If
                    If Not ValidateZIPCodeFormat(txtAddBookZipCode, ddlAddBookCountries.SelectedItem.Text) Then
                        bAddrError = True
                        bValid = False
                    End If
                Case "MX"
                    If ValidateAddBookRequiredField(txtAddBookState) = False Then
                        bAddrError = True
                        bValid = False
                    Else
                        If Not ValidateMXState(txtAddBookState, lblAddBookInvalidState) Then
                            bAddrError = True
                            bValid = False
                        End If
                    End If
                    If Not ValidateZIPCodeFormat(txtAddBookZipCode, ddlAddBookCountries.SelectedItem.Text) Then
                        bAddrError = True
                        bValid = False
                    End If
                Case "PR"
                    If ValidateAddBookRequiredField(txtAddBookState) = False Then
                        bAddrError = True
                        bValid = False
                    Else
                        If ValidatePRState(txtAddBookState, lblAddBookInvalidState) = False Then
                            bAddrError = True
                            bValid = False
                        End If
                    End If
                    If Not ValidateZIPCodeFormat(txtAddBookZipCode, ddlAddBookCountries.SelectedItem.Text) Then
                        bAddrError = True
                        bValid = False
                    End If
                ' Countries outside the four codes need no state and only have their ZIP format
                ' checked against the selected country text.
                Case Else
                    If Not ValidateZIPCodeFormat(txtAddBookZipCode, ddlAddBookCountries.SelectedItem.Text) Then
                        bAddrError = True
                        bValid = False
                    End If
            End Select

            ' Unlike the Select above, this compares without ToUpper, so the phone and fax checks
            ' run only when the text starts with an uppercase "US". Attention phone and fax
            ' failures are counted as address errors.
            If ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                If ValidateUSTelephoneFormat(txtAddBookPhone) = False Then
                    bAddrError = True
                    bValid = False
                End If
                If ValidateUSTelephoneFormat(txtAddBookFax) = False Then
                    bAddrError = True
                    bValid = False
                End If

                If ValidateUSTelephoneFormat(txtAddBookAttnPhone) = False Then
                    bAddrError = True
                    bValid = False
                End If
                If ValidateUSTelephoneFormat(txtAddBookAttnFax) = False Then
                    bAddrError = True
                    bValid = False
                End If
            End If

            If ValidateAddBookEmail(txtAddBookAttnEmail1) = False Then
                bAttnError = True
                bValid = False
            End If
            ' Each global email is checked together with its name box; a failure sets only the
            ' email section flag.
            If ValidateAddBookGlobalEmail(txtGlobalEmail1, txtGlobalEmail1Name) = False Then
                bValid = False
                bEmailError = True
            End If
            If ValidateAddBookGlobalEmail(txtGlobalEmail2, txtGlobalEmail2Name) = False Then
                bValid = False
                bEmailError = True
            End If

            ' Section messages are shown by switching their CSS display to block;
            ' RemoveStylesOnAddBookFields sets them back to none.
            If bValid = False Then
                If bAddrError Then
                    lblAddBookAddressMsg.Style("display") = "block"
                End If
                If bAttnError Then
                    lblAddBookAttnMsg.Style("display") = "block"
                End If
                If bEmailError Then
                    lblAddBookGlobalEmailMsg.Style("display") = "block"
                End If

                log.Debug("Unable to validate Address Book information")
                lblAddBookMsg.Text = "Address Book information not validated... please review form. <br /> Fields highlighted in Red indicate required data or invalid format, unless otherwise noted."
            Else
                log.Debug("Validated Address Book information")
            End If

            Return bValid
        Catch ex As Exception
            log.Error("RTS.ValidAddBookUserInput", ex)
            lblAddBookMsg.Text = "An ERROR has occurred while validating Address Book Record."
        End Try

        ' Reached only after an exception, so a failed check run never counts as valid.
        Return False

    End Function
    ''' <summary>
    ''' Hides the four section messages and clears the red border from every address book field,
    ''' undoing the styling that SetInvalidDataTextBoxStyle applies.
    ''' </summary>
    Private Sub RemoveStylesOnAddBookFields()

        log.Debug("Removing all styling on textboxes")

        lblAddBookAddressMsg.Style("display") = "none"
        lblAddBookNumMsg.Style("display") = "none"
        lblAddBookAttnMsg.Style("display") = "none"
        lblAddBookGlobalEmailMsg.Style("display") = "none"

        RemoveInvalidDataStyle(txtAddBookNumber)
        RemoveInvalidDataStyle(txtAddBookName)
        RemoveInvalidDataStyle(txtAddBookAdd1)
        RemoveInvalidDataStyle(txtAddBookCity)
        RemoveInvalidDataStyle(txtAddBookState)
        RemoveInvalidDataStyle(txtAddBookZipCode)
        RemoveInvalidDataStyle(txtAddBookPhone)
        RemoveInvalidDataStyle(txtAddBookFax)
        RemoveInvalidDataStyle(txtAddBookAttnPhone)
        RemoveInvalidDataStyle(txtAddBookAttnFax)
        RemoveInvalidDataStyle(txtAddBookAttnEmail1)
        RemoveInvalidDataStyle(txtGlobalEmail1)
        RemoveInvalidDataStyle(txtGlobalEmail2)
        RemoveInvalidDataStyle(txtGlobalEmail1Name)
        RemoveInvalidDataStyle(txtGlobalEmail2Name)

    End Sub
    ''' <summary>
    ''' The style argument is not read; every call gives the box the same 1-pixel solid red border.
    ''' </summary>
    Private Sub SetInvalidDataTextBoxStyle(ByVal style As StyleType, ByRef txtBox As TextBox)

        log.Debug("Applying style to TextBox: " & txtBox.ID)

        txtBox.BorderStyle = BorderStyle.Solid
        txtBox.BorderWidth = 1
        txtBox.BorderColor = Drawing.Color.Red

    End Sub
    ''' <summary>
    ''' Assigning Nothing to the width and colour structures resets them to their default values (an
    ''' empty Unit and Color.Empty), so the border falls back to the page's normal look.
    ''' </summary>
    Private Sub RemoveInvalidDataStyle(ByRef txtBox As TextBox)

        txtBox.BorderStyle = BorderStyle.NotSet
        txtBox.BorderWidth = Nothing
        txtBox.BorderColor = Nothing

    End Sub

    ''' <summary>
    ''' Turns the attention phone, extension and fax boxes on or off, then does the same for each
    ''' attention email box and its paired name box.
    ''' </summary>
    Private Sub EnableAddBookAttnControls(ByVal how As Boolean)

        Dim hAddBookAttnEmailCtrl As Hashtable
        Dim hAddBookAttnEmailNameCtrl As Hashtable

        Try
            If how Then
                log.Debug("Enabling Address Book Attention controls")
            Else
                log.Debug("Disabling Address Book Attention controls")
            End If

            txtAddBookAttnPhone.Enabled = how
            txtAddBookAttnPhoneExt.Enabled = how
            txtAddBookAttnFax.Enabled = how

            ' Cleared so that LoadAttnEmailCtrlsIntoHashTable fills them; if either is still
            ' Nothing afterwards, .Count throws and the catch logs it.
            hAddBookAttnEmailCtrl = Nothing
            hAddBookAttnEmailNameCtrl = Nothing
            LoadAttnEmailCtrlsIntoHashTable(hAddBookAttnEmailCtrl, hAddBookAttnEmailNameCtrl)

            ' Walks integer keys 0 to Count-1, so both tables must be keyed by consecutive indexes
            ' from 0 and hold the same number of entries. The late-bound .enabled call fails on a
            ' missing key, and the catch logs that failure.
            For idx As Integer = 0 To hAddBookAttnEmailCtrl.Count - 1
                hAddBookAttnEmailCtrl(idx).enabled = how
                hAddBookAttnEmailNameCtrl(idx).enabled = how
            Next
            hAddBookAttnEmailCtrl = Nothing
            hAddBookAttnEmailNameCtrl = Nothing
        Catch ex As Exception
            log.Error("RTS.EnableAddBookAttnControls", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for saving. Invalid input stops here. Otherwise, when address validation is
    ''' configured and this address book address has not been validated yet, the validation flow
    ''' decides whether to save; in every other case the record is saved at once.
    ''' </summary>
    Private Sub ProcessAddressSave()

        Try
            log.Debug("Attempting to save/update Address Book Record")

            'Validate Add Book User Input
            If ValidAddBookUserInput() = False Then Exit Sub

            'Address Validation
            If ValidateWebViewAddressValidation(String.Empty) And Not CheckAddressValidated(ValidationType.AddressBook) Then
                ProcessAddressValidation(ValidationType.AddressBook, False)
            Else
                SaveAddressBookRecord()
            End If
        Catch ex As Exception
            ' Exceptions here are logged at Debug level, not Error.
            log.Debug("RTS.ProcessAddressSave", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the residential or commercial prompt is put back on the page. Every
    ''' other exit returns the default False. When validateOnly is True, every path skips the save
    ''' or submit.
    ''' </summary>
    Private Function ProcessAddressValidation(ByVal type As ValidationType, ByVal validateOnly As Boolean) As Boolean

        Dim cAV As CAddressValidation = Nothing
        Dim bDPVError As Boolean = False
        Dim bUSAddress As Boolean = True

        Try
            ' The submit value is set to "Cancel" before any early exit, so it applies even when
            ' validation is skipped.
            UpdateSubmitValue("Cancel")

            ' LoadAVObject reads this key to choose its source fields, so it must be set before
            ' LoadAVObject is called.
            Session("ValidationType") = type

            If type = ValidationType.AddressBook Then
                log.Debug("Attempting to process Address Validation for Address Book")

                If txtAddBookAdd1.Text = String.Empty Then
                    log.Debug("No value entered for Address Line 1")
                    Return False
                End If

                If Not ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                    'This is a non-US address
                    bUSAddress = False
                End If
            Else
                log.Debug("Attempting to process Address Validation for Address On The Fly")

                If txtNewShipToAdd1.Text = String.Empty Then
                    log.Debug("No value entered for Address Line 1")
                    Return False
                End If

                If Not ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                    'This is a non-US address
                    bUSAddress = False
                End If
            End If

            'Address Validation must only be applied to U.S destination addresses
            If bUSAddress = False Then
                log.Warn("Address Validation only avaible for US addresses")

                ' Non-US addresses skip the lookup and continue straight to save or submit unless
                ' validateOnly is set.
                If type = ValidationType.AddressBook Then
                    If Not validateOnly Then SaveAddressBookRecord()
                Else
                    If Not validateOnly Then SubmitRTS(True)
                End If

                Exit Function
            End If

            Dim sMsg As String = String.Empty
            ' sMsg is filled by reference with the configuration problem. It goes to the client as
            ' avErrorMsg, and the save or submit still goes ahead.
            If Not ValidateWebViewAddressValidation(sMsg) Then
                log.Warn("Unable to validate RentaRa Address Validation configuration")
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "warn", "avErrorMsg = '" & sMsg & "';", True)

                If Not validateOnly Then
                    If type = ValidationType.AddressBook Then
                        SaveAddressBookRecord()
                    Else
                        SubmitRTS(True)
                    End If
                End If

                Exit Function
            End If

            Session("ValidateOnly") = validateOnly

            cAV = New CAddressValidation(MGlobal._connectionFilePath)

            'Load Address Validation object properties
            LoadAVObject(cAV)

            With cAV
                ' Uses the same session tool setting that was passed to the configuration check in
                ' ValidateWebViewAddressValidation.
                .SystemConfiguredAVTool = Session("AVToolConfig")
                If .ValidateAddress Then
                    log.Debug("Address has been validated")

                    ' For on-the-fly addresses, a successful lookup clears the red borders and
                    ' hides the invalid ZIP and state messages before any popup appears.
                    If type = ValidationType.OnTheFly Then
                        RemoveInvalidDataStyle(txtNewShipToAdd1)
                        RemoveInvalidDataStyle(txtNewShipToCity)
                        RemoveInvalidDataStyle(txtNewShipToState)
                        RemoveInvalidDataStyle(txtNewShipToZipCode)

                        lblNewShipToInvalidZip.Style("display") = "none"
                        lblNewShipToInvalidState.Style("display") = "none"
                    End If

                    ' When a popup is needed, CheckForRDIPrompt is called and its result ignored,
                    ' then the popup is shown; nothing is saved on this path.
                    If DisplayAVPopup(cAV, bDPVError) Then
                        'Display changes to users
                        Call CheckForRDIPrompt(cAV)
                        ShowAddressValidationPopup(cAV, bDPVError)
                    Else
                        log.Debug("Address Validation modal popup does not need to be displayed")

                        'ensure user has indicated Residential Or Commercial address
                        If CheckForRDIPrompt(cAV) Then
                            log.Debug("Prompting user for RDI")
                            ' The object is kept in session, so it stays available after the
                            ' Finally below clears only the local reference.
                            Session("av") = cAV
                            'Clear any responses selected so far by the end-user to force them to make new selections
                            hdnRDIResponse.Value = String.Empty
                            'Put the page back into prompt user mode
                            hdnAVResFlag.Value = hdnAVResFlag.Value & ",prompt"
                            ' Refreshes the validation update panel so the prompt reappears
                            ' without a full page reload.
                            upnlAddValidation.Update()

                            Return True
                        End If

                        ' Copies the validated values back into the form before saving or
                        ' submitting.
                        Call UpdateWithValidatedAddress(cAV)

                        If Not validateOnly Then
                            If type = ValidationType.AddressBook Then
                                SaveAddressBookRecord()
                            Else
                                SubmitRTS(True)
                            End If
                        End If
                    End If
                Else
                    ' Three cases apply when the lookup fails. A result message shows the popup. A
                    ' non-empty list of correction messages also shows the popup. When that list
                    ' is Nothing, any error text is encoded for JavaScript and shown, then the
                    ' save or submit continues. An empty but non-null list does neither.
                    log.Debug("Address was NOT validated")

                    'Keep changes from being persisted to/from database
                    If .AVResultCodeMessage <> String.Empty Then
                        Call ShowAddressValidationPopup(cAV, False)
                    Else
                        If cAV.AVCorrectionCodeMessages IsNot Nothing Then
                            If cAV.AVCorrectionCodeMessages.Length > 0 Then Call ShowAddressValidationPopup(cAV, False)
                        Else
                            If .Message.Trim <> String.Empty Then System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "warn", "avErrorMsg = 'An ERROR occurred while processing Address Validation: " & HttpUtility.JavaScriptStringEncode(.Message.Trim) & "';", True)

                            If Not validateOnly Then
                                If type = ValidationType.AddressBook Then
                                    SaveAddressBookRecord()
                                Else
                                    SubmitRTS(True)
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            log.Error("RTS.ProcessAddressValidation", ex)
        Finally
            ' Releases only the local reference; any copy placed in Session("av") remains.
            cAV = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Passes the session's address validation values to CSecurity, which fills msg by reference;
    ''' an exception counts as not valid. ProcessAddressSave passes String.Empty only to use the
    ''' True/False result.
    ''' </summary>
    Private Function ValidateWebViewAddressValidation(ByRef msg As String) As Boolean

        Dim oSecurity As CSecurity = Nothing

        Try
            log.Debug("Verifying RentaRa Address Validation")

            oSecurity = New CSecurity

            If oSecurity.CheckWebViewAddressValidation(msg, Session("AddressValidation"), Session("AVToolConfig")) Then
                log.Debug("RentaRa Address Validation valid")
                Return True
            Else
                log.Info("RentaRa Address Validation not valid - " & msg.Trim)
                Return False
            End If
        Catch ex As Exception
            log.Error("RTS.ValidateWebViewAddressValidation", ex)
            Return False
        Finally
            oSecurity = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Copies the address book or new ship-to fields into the validation object, trimmed, based on
    ''' Session("ValidationType"). For ZIP "12345-6789", the dash is at index 5, so InPlus4 becomes
    ''' "6789" while InZIPCode keeps the full "12345-6789". A dash at index 0 or no dash leaves
    ''' InPlus4 unset.
    ''' </summary>
    Private Sub LoadAVObject(ByRef av As CAddressValidation)

        Try
            With av
                If Session("ValidationType") = ValidationType.AddressBook Then
                    .InResidentialFlag = chkAddBookRes.Checked
                    .InCompanyName = txtAddBookName.Text.Trim
                    .InAddress1 = txtAddBookAdd1.Text.Trim
                    .InAddress2 = txtAddBookAdd2.Text.Trim
                    .InAddress3 = txtAddBookAdd3.Text.Trim
                    .InCity = txtAddBookCity.Text.Trim
                    .InState = txtAddBookState.Text.Trim
                    .InZIPCode = txtAddBookZipCode.Text.Trim
                    If txtAddBookZipCode.Text.IndexOf("-") > 0 Then
                        .InPlus4 = txtAddBookZipCode.Text.Trim.Substring(txtAddBookZipCode.Text.Trim.IndexOf("-") + 1)
                    End If
                Else
                    .InResidentialFlag = chkNewShipToRes.Checked
                    .InCompanyName = txtNewShipToName.Text.Trim
                    .InAddress1 = txtNewShipToAdd1.Text.Trim
                    .InAddress2 = txtNewShipToAdd2.Text.Trim
                    .InAddress3 = txtNewShipToAdd3.Text.Trim
                    .InCity = txtNewShipToCity.Text.Trim
                    .InState = txtNewShipToState.Text.Trim
                    .InZIPCode = txtNewShipToZipCode.Text.Trim
                    If txtNewShipToZipCode.Text.IndexOf("-") > 0 Then
                        .InPlus4 = txtNewShipToZipCode.Text.Trim.Substring(txtNewShipToZipCode.Text.Trim.IndexOf("-") + 1)
                    End If
                End If
            End With
        Catch ex As Exception
            log.Error("RTS.LoadAVObject", ex)
            ' Rethrows so the caller's catch sees the failure and does not go on with a partly
            ' loaded object.
            Throw
        End Try

    End Sub

End Class
