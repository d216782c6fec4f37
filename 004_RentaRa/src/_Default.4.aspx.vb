' Drives the address validation popup on this page: it decides whether the popup is needed, fills
' it with the entered and validated addresses and messages, and applies the user's choice back to
' the form. ShowAddressValidationPopup stores the validation object in Session("av"), and
' ProcessCleanAccept and ProcessDirtyAccept read it back on a later postback. Those handlers also
' read the Session values ValidationType and ValidateOnly, which pick the address book form or the
' new ship-to form and decide whether to save afterwards. The accept button's caption, set to
' ACCEPT or CANCEL when the popup opens, is what ProcessCleanAccept tests to tell a cancel from an
' acceptance. Hidden fields such as hdnAVResFlag and hdnRDIResponse carry the residential prompt
' state between requests.
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports AlvoTor
Imports log4net

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Global Address Validation Methods"

    ''' <summary>
    ''' Fills and opens the popup for one validation result, storing the object in Session("av")
    ''' first so the accept handlers can reuse it after the postback. When the address validated and
    ''' no DPV error was flagged, it shows the clean address and correction messages with an ACCEPT
    ''' button. Otherwise the clean side reads UNABLE TO VALIDATE and the button becomes CANCEL.
    ''' </summary>
    Private Sub ShowAddressValidationPopup(ByRef av As CAddressValidation, ByVal displayDPVError As Boolean)
        Try
            log.Debug("Setting up Address Validation modal popup")

            'Store the Address Validation object for later
            Session("av") = av

            'Clear out RDI Response
            hdnRDIResponse.Value = String.Empty

            ' ltlResults is built by appending further down, so all three literals are emptied
            ' first; otherwise messages from an earlier popup would still be there.
            ltlDirtyAddress.Text = String.Empty
            ltlCleanAddress.Text = String.Empty
            ltlResults.Text = String.Empty

            'Display the original (dirty) address
            ltlDirtyAddress.Text = GetAddressForDisplay(av, False)

            'Display the Accumail expiration warning
            If av.Satori Then
                ' With the Satori flag set, the expiration notice appears only for the
                ' SQLWithRemote type, and any other type hides it.
                If av.SystemConfiguredAVType = CAddressValidation.AVType.SQLWithRemote Then
                    'Display for CASS databases and system set to CASS
                    SetAVExpirationText("Satori", av.AVExpirationDays)
                Else
                    pnlAccumailExpiration.Visible = False
                    lblAccumailExpiration.Text = String.Empty
                End If
            Else
                ' Without the Satori flag, an unvalidated address or the StreetRite tool hides the
                ' notice, and AccumailGold and DPVwithRDI show it. Any other tool value leaves the
                ' panel and label unchanged by this call.
                If av.AddressValidated = False Or av.SystemConfiguredAVTool = CAddressValidation.AVTool.StreetRite Then
                    'Do not display for CCS databases or unvalidated addresses
                    pnlAccumailExpiration.Visible = False
                    lblAccumailExpiration.Text = String.Empty
                ElseIf av.SystemConfiguredAVTool = CAddressValidation.AVTool.AccumailGold Or av.SystemConfiguredAVTool = CAddressValidation.AVTool.DPVwithRDI Then
                    'Display for Accumail or ICS databases and system set to Accumail or ICS
                    SetAVExpirationText("Accumail Gold", av.AVExpirationDays)
                End If
            End If

            'Display correct type, handle status response, and correction codes in the AV Popup
            If av.AddressValidated And displayDPVError = False Then
                ' The caption is the signal ProcessCleanAccept reads back: ACCEPT leads to
                ' applying the clean address, and CANCEL leads to a not-validated status.
                btnAcceptClean.Text = "ACCEPT"
                btnAcceptClean.ToolTip = "Accept Validated Address"
                pnlAVError.Visible = False

                'Display validated (clean) address
                ltlCleanAddress.Text = GetAddressForDisplay(av, True)

                'Display correction codes
                If Not av.AVCorrectionCodeMessages Is Nothing Then
                    ' Blank or whitespace-only messages are skipped, and each kept message is
                    ' trimmed and followed by a line break, so the literal shows one message per
                    ' line.
                    For Each errMsg As String In av.AVCorrectionCodeMessages
                        If errMsg.Trim <> String.Empty Then
                            ltlResults.Text &= errMsg.Trim & "<br />"
                        End If
                    Next
                End If
                ' The DPV message is added only for DPVwithRDI, after the correction messages and
                ' without a trailing break.
                If av.SystemConfiguredAVTool = CAddressValidation.AVTool.DPVwithRDI Then
                    If av.AVDPVCodeMessage.Trim <> String.Empty Then
                        ltlResults.Text &= av.AVDPVCodeMessage.Trim
                    End If
                End If
            Else
                ' Reached when validation failed, or when a DPV error was flagged even though the
                ' address validated.
                pnlAVError.Visible = True
                ltlCleanAddress.Text = "UNABLE TO VALIDATE"
                ' A DPV error replaces the result and correction messages with the DPV message
                ' plus a fixed not-found note.
                If displayDPVError Then
                    ltlResults.Text &= av.AVDPVCodeMessage.Trim & "<br />"
                    ltlResults.Text &= "* Address not found in database... can NOT be validated! <br />" & _
                                        " * Please make sure your address validation software is up to date."
                Else
                    If av.AVResultCodeMessage <> String.Empty Then
                        ltlResults.Text &= av.AVResultCodeMessage
                    End If
                    'Display correction codes
                    If Not av.AVCorrectionCodeMessages Is Nothing Then
                        For Each errMsg As String In av.AVCorrectionCodeMessages
                            If errMsg.Trim <> String.Empty Then
                                ltlResults.Text &= errMsg.Trim & "<br />"
                            End If
                        Next
                    End If
                End If
                ' CANCEL here makes ProcessCleanAccept record the address as not validated instead
                ' of applying it.
                btnAcceptClean.Text = "CANCEL"
                btnAcceptClean.ToolTip = "Cancel Address Validation"
            End If

            log.Debug("Displaying Address Validtion modal popup")
            ' Refreshes the popup's update panel so the new literals and button caption reach the
            ' browser before the modal popup is shown.
            upnlAddValidation.Update()
            mpeAddValidation.Show()
        Catch ex As Exception
            ' Errors reach the browser only through the avErrorMsg client variable, set by a
            ' startup script. If the error came before Show, the popup is not opened by this call.
            log.Error("RTS.ShowAddressValidationPopup", ex)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "warn", _
                                                "avErrorMsg = 'An ERROR occurred while processing Address Validation';", True)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the user must confirm a residential or commercial change. It prompts only
    ''' when PromptForRDI is set and the input and output residential flags differ, and it stores in
    ''' hdnAVResFlag the type the validated address would switch to. For example, input not
    ''' residential and output residential stores Residential and returns True, while matching flags
    ''' store an empty string and return False. UpdateWithValidatedAddress treats an empty
    ''' hdnAVResFlag as acceptance on the address book form.
    ''' </summary>
    Private Function CheckForRDIPrompt(ByRef av As CAddressValidation) As Boolean
        Dim rdiPrompt As Boolean = False
        Try
            If av.PromptForRDI Then
                If av.OutResidentialFlag = True And av.InResidentialFlag = False Then
                    hdnAVResFlag.Value = "Residential"
                    rdiPrompt = True
                ElseIf av.OutResidentialFlag = False And av.InResidentialFlag = True Then
                    hdnAVResFlag.Value = "Commercial"
                    rdiPrompt = True
                Else
                    hdnAVResFlag.Value = String.Empty
                End If
            Else
                hdnAVResFlag.Value = String.Empty
            End If

            upnlAddValidation.Update()

            Return rdiPrompt
        Catch ex As Exception
            log.Error("RTS.CheckForRDIPrompt", ex)
            ' A failure counts as no prompt.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chooses the expiration notice by days remaining: zero or fewer says the database has
    ''' expired, 1 to 5 warns with the count, 6 to 15 gives the count without the WARNING prefix,
    ''' and 16 or more hides the panel. For example, 3 gives WARNING: The &lt;avName&gt; database
    ''' will expire in [3] day(s)!, while 10 gives The &lt;avName&gt; database will expire in [10]
    ''' days!
    ''' </summary>
    Private Sub SetAVExpirationText(ByVal avName As String, ByVal expiration As Integer)
        Try
            Select Case expiration
                Case Is <= 0
                    pnlAccumailExpiration.Visible = True
                    lblAccumailExpiration.Text = "WARNING: The " & avName & " database has expired!"
                Case 1 To 5
                    pnlAccumailExpiration.Visible = True
                    lblAccumailExpiration.Text = "WARNING: The " & avName & " database will expire in [" & expiration.ToString & "] day(s)!"
                Case 6 To 15
                    pnlAccumailExpiration.Visible = True
                    lblAccumailExpiration.Text = "The " & avName & " database will expire in [" & expiration.ToString & "] days!"
                Case Else
                    pnlAccumailExpiration.Visible = False
                    lblAccumailExpiration.Text = String.Empty
            End Select
        Catch ex As Exception
            ' Any error hides the notice rather than leaving old text in the label.
            pnlAccumailExpiration.Visible = False
            lblAccumailExpiration.Text = String.Empty
        End Try
    End Sub

    Private Function GetAddressForDisplay(ByRef av As CAddressValidation, Optional ByVal validated As Boolean = False) As String
        Dim address As System.Text.StringBuilder = Nothing
        ' Each part ends in a space plus a line-break tag, and the ZIP code comes last without
        ' one.
        Dim line As String = " <br />"
        Try
            address = New System.Text.StringBuilder
            With av
                If validated Then
                    address.Append(EncodeAddressPart(.OutCompanyName) & line)
                    address.Append(EncodeAddressPart(.OutAddress1) & line)
                    If .OutAddress2 <> String.Empty Then
                        address.Append(EncodeAddressPart(.OutAddress2) & line)
                    End If
                    If .OutAddress3 <> String.Empty Then
                        address.Append(EncodeAddressPart(.OutAddress3) & line)
                    End If
                    address.Append(EncodeAddressPart(.OutCity) & ", " & EncodeAddressPart(.OutState) & line)
                    address.Append(EncodeAddressPart(.OutZIPCode))
                Else
                    address.Append(EncodeAddressPart(.InCompanyName) & line)
                    address.Append(EncodeAddressPart(.InAddress1) & line)
                    If .InAddress2 <> String.Empty Then
                        address.Append(EncodeAddressPart(.InAddress2) & line)
                    End If
                    If .InAddress3 <> String.Empty Then
                        address.Append(EncodeAddressPart(.InAddress3) & line)
                    End If
                    address.Append(EncodeAddressPart(.InCity) & ", " & EncodeAddressPart(.InState) & line)
                    address.Append(EncodeAddressPart(.InZIPCode))
                End If
            End With
            Return address.ToString
        Catch ex As Exception
            log.Error("RTS.GetAddressForDisplay", ex)
            ' An error yields an empty string, so the popup shows no address rather than failing.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Uppercases each part and HTML-encodes it, so entered text such as A&amp;B becomes
    ''' A&amp;amp;B in the literal and cannot add markup. A Nothing part becomes an empty string.
    ''' </summary>
    Private Function EncodeAddressPart(ByVal value As String) As String
        If value Is Nothing Then
            Return String.Empty
        End If
        Return HttpUtility.HtmlEncode(value.ToUpper)
    End Function

    ''' <summary>
    ''' Keeps the entered address unchanged. The status is marked Override with the stored
    ''' validation date. Then, unless the ValidateOnly session flag is set, the record is saved: the
    ''' address book record when ValidationType is AddressBook, otherwise through SubmitRTS(True).
    ''' The popup is hidden last, after any save.
    ''' </summary>
    Private Sub ProcessDirtyAccept()
        Try
            UpdateSubmitValue("Cancel")

            log.Debug("User has accepted dirty address from Address Validation modal popup")
            ' Session("av") is read late-bound here, so this depends on ShowAddressValidationPopup
            ' having stored the object during an earlier request.
            DisplayAddressValidationStatus(Session("ValidationType"), ValidationStatus.Override, Session("av").AddressValidationDate)

            If Not Session("ValidateOnly") Then
                If Session("ValidationType") = ValidationType.AddressBook Then
                    log.Debug("Accepted Dirty Address and processing Address Book Record save/update")
                    SaveAddressBookRecord()
                Else
                    log.Debug("Accepted Dirty Address and processing Add On The Fly save")
                    SubmitRTS(True)
                End If
            End If

            ' If anything above throws, the Catch skips this call and the popup stays open.
            mpeAddValidation.Hide()
        Catch ex As Exception
            log.Error("RTS.ProcessDirtyAccept", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the popup's main button, whose caption was set by ShowAddressValidationPopup. CANCEL
    ''' marks the address as not validated and saves nothing. ACCEPT copies the validated address
    ''' into the form and sets the status, then saves the same way ProcessDirtyAccept does, subject
    ''' to ValidateOnly and ValidationType.
    ''' </summary>
    Private Sub ProcessCleanAccept()
        Try
            UpdateSubmitValue("Cancel")
            If btnAcceptClean.Text = "CANCEL" Then
                log.Debug("User selected to cancel out of Address Validation modal popup")
                DisplayAddressValidationStatus(Session("ValidationType"), _
                                                ValidationStatus.NotValidated, _
                                                Session("av").AddressValidationDate)
            Else
                log.Debug("User has accepted Validated address")
                ' The form is updated before the save calls below run, so they run with the
                ' validated address already in the fields.
                UpdateWithValidatedAddress(Session("av"))
                If Not Session("ValidateOnly") Then
                    If Session("ValidationType") = ValidationType.AddressBook Then
                        SaveAddressBookRecord()
                    Else
                        SubmitRTS(True)
                    End If
                End If
            End If

            mpeAddValidation.Hide()
        Catch ex As Exception
            log.Error("RTS.ProcessCleanAccept", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the popup is needed for a result, and sets dpvError to True for a DPV code
    ''' starting with N on some paths. It never sets dpvError back to False, so its incoming value
    ''' is kept otherwise. With Satori set, every case returns, so the tool checks are reached only
    ''' without it. When no branch returns, as with StreetRite and all fields matching, an unlisted
    ''' tool value, or an exception, the function ends with Boolean's default False.
    ''' </summary>
    Private Function DisplayAVPopup(ByVal av As CAddressValidation, ByRef dpvError As Boolean) As Boolean
        Try
            log.Debug("Checking if Address Validation modal popup should be displayed")
            With av
                'Only display the AV Popup when
                'SATORI
                '   Correction Codes = D - Display, possible DPV codes
                '   Correction Codes = N - Display, possible DPV codes
                '   Correction Codes = S - Display, possible DPV codes
                '   Correction Codes = T - Display, possible DPV codes
                '   Correction Codes = O - verify address didn't match
                'ACCUMAIL
                '   Correction Codes = < something other than just a "T" >
                'CCS
                '   In-Address1 <> Out-Address1 - Display AV window and user fixed address 
                'ICS
                '   In-Address1 <> Out-Address1 - Display AV Window and user fixed address
                '   IfCorrection Codes = Not Returned - Display AV Window
                '   Correction Codes = D - Display AV Window only on DPV Code = D 
                '   Correction Codes = There is no DPV code but a correction code T -Display AV window
                '   Correction Codes = N - Display AV Window on error only on DPV Code = N and 
                '                       there is no entry in T correction code.
                If .Satori Then
                    Select Case Convert.ToInt32(.AVCorrectionCodes)
                        Case 0, 7, 8
                            If Not .AVDPVCode Is Nothing Then
                                If .AVDPVCode.Length > 0 Then
                                    If .AVDPVCode.Substring(0, 1).ToUpper = "D" Then
                                        Return False
                                    ElseIf .AVDPVCode.Substring(0, 1).ToUpper = "N" Then
                                        Return True
                                    End If
                                End If
                            End If
                            If (String.Compare(.InAddress1, .OutAddress1, True) <> 0) Then
                                Return True
                            Else
                                Return False
                            End If
                        ' Every other value shows the popup, and a DPV code starting with N also
                        ' flags dpvError.
                        Case Else
                            If Not .AVDPVCode Is Nothing Then
                                If .AVDPVCode.Length > 0 Then
                                    If .AVDPVCode.Substring(0, 1).ToUpper = "N" Then
                                        dpvError = True
                                    End If
                                End If
                            End If
                            Return True
                    End Select
                End If

                ' Shows the popup when any field differs, ignoring case, checked in order so that
                ' the first difference decides. Only the first five ZIP characters are compared,
                ' so 12345-6789 against 12345 counts as equal. With no difference the code falls
                ' through to the default False.
                If .SystemConfiguredAVTool = CAddressValidation.AVTool.StreetRite Then
                    Dim displayPopup As Boolean = False
                    If (String.Compare(.InCompanyName, .OutCompanyName, True) <> 0) Then
                        displayPopup = True
                    ElseIf (String.Compare(.InAddress1, .OutAddress1, True) <> 0) Then
                        displayPopup = True
                    ElseIf (String.Compare(.InAddress2, .OutAddress2, True) <> 0) Then
                        displayPopup = True
                    ElseIf (String.Compare(.InAddress3, .OutAddress3, True) <> 0) Then
                        displayPopup = True
                    ElseIf (String.Compare(.InCity, .OutCity, True) <> 0) Then
                        displayPopup = True
                    ElseIf (String.Compare(.InState, .OutState, True) <> 0) Then
                        displayPopup = True
                    ElseIf (String.Compare(Microsoft.VisualBasic.Strings.Left(.InZIPCode, 5), Microsoft.VisualBasic.Strings.Left(.OutZIPCode, 5), True) <> 0) Then
                        displayPopup = True
                    End If

                    If displayPopup Then
                        Return True
                    End If
                ElseIf .SystemConfiguredAVTool = CAddressValidation.AVTool.DPVwithRDI Then
                    If .AVCorrectionCodes.Length = 0 Then
                        If .AVDPVCode.Length > 0 Then
                            If .AVDPVCode.Substring(0, 1) = "D" Then
                                Return False
                            ElseIf .AVDPVCode.Substring(0, 1) = "N" Then
                                dpvError = True
                                Return True
                            ElseIf String.Compare(.InAddress1, .OutAddress1, True) = 0 Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            If String.Compare(.InAddress1, .OutAddress1, True) = 0 Then
                                Return False
                            Else
                                Return True
                            End If
                        End If
                    ' With correction codes but no DPV code, a single T entry hides the popup and
                    ' anything else shows it. For example, length 1 holding T gives False, while
                    ' two entries give True.
                    ElseIf .AVDPVCode.Length = 0 Then
                        If .AVCorrectionCodes.Length = 1 And .AVCorrectionCodes(0) = "T" Then
                            Return False
                        Else
                            Return True
                        End If
                    ' When both codes are present, an N DPV code is tested before the lone-T rule,
                    ' so it wins and flags dpvError.
                    ElseIf .AVDPVCode.Substring(0, 1) = "N" Then
                        dpvError = True
                        Return True
                    ElseIf .AVCorrectionCodes.Length = 1 And .AVCorrectionCodes(0) = "T" Then
                        Return False
                    Else
                        Return True
                    End If
                ' AccumailGold shows the popup for any correction codes except a single T, and
                ' hides it when there are none.
                ElseIf .SystemConfiguredAVTool = CAddressValidation.AVTool.AccumailGold Then
                    If .AVCorrectionCodes.Length > 0 Then
                        If .AVCorrectionCodes.Length = 1 And .AVCorrectionCodes(0) = "T" Then
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return False
                    End If
                End If
            End With
        Catch ex As Exception
            log.Error("RTS.DisplayAVPopup", ex)
        End Try
    End Function

    ''' <summary>
    ''' Shows or hides the validate button and the new ship-to panel together, based on
    ''' ValidateWebViewAddressValidation called with an empty string.
    ''' </summary>
    Private Sub DisplayAddValidationButton()
        Try
            If ValidateWebViewAddressValidation(String.Empty) Then
                log.Debug("Address Validation button displayed")
                btnValidate.Visible = True
                pnlNewShipToAV.Visible = True
            Else
                log.Debug("Address Validation button not displayed")
                btnValidate.Visible = False
                pnlNewShipToAV.Visible = False
            End If
        Catch ex As Exception
            log.Error("RTS.DisplayAddValidationButton", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the status text and color for either the address book form or the new ship-to form,
    ''' then stores the status and date in that form's hidden fields. Validated is green with the
    ''' date, Override is red with the date, and every other status, including NotValidated, is
    ''' black with no date.
    ''' </summary>
    Private Sub DisplayAddressValidationStatus(ByVal type As ValidationType, ByVal status As ValidationStatus, ByVal validationDate As String)
        Try
            log.Debug("Displaying Address Book record Validation status")
            If type = ValidationType.AddressBook Then
                If status = ValidationStatus.Validated Then
                    lblAVStatus.ForeColor = Drawing.Color.Green
                    lblAVStatus.Text = "Address Validated - [ " & validationDate.Trim & " ]"
                ElseIf status = ValidationStatus.Override Then
                    lblAVStatus.ForeColor = Drawing.Color.Red
                    lblAVStatus.Text = "Address Validation Override - [ " & validationDate.Trim & " ]"
                Else
                    lblAVStatus.ForeColor = Drawing.Color.Black
                    lblAVStatus.Text = "Address Not Validated"
                End If
                ' The hidden fields keep the status and date with the page so later requests can
                ' read them along with the visible label.
                hdnAddValidation.Value = status
                hdnValidationDate.Value = validationDate
                upnlAddBook.Update()
            Else
                If status = ValidationStatus.Validated Then
                    txtLblNewShipToAVStatus.ForeColor = Drawing.Color.Green
                    txtLblNewShipToAVStatus.Text = "Address Validated - [ " & validationDate.Trim & " ]"
                ElseIf status = ValidationStatus.Override Then
                    txtLblNewShipToAVStatus.ForeColor = Drawing.Color.Red
                    txtLblNewShipToAVStatus.Text = "Address Validation Override - [ " & validationDate.Trim & " ]"
                Else
                    txtLblNewShipToAVStatus.ForeColor = Drawing.Color.Black
                    txtLblNewShipToAVStatus.Text = "Address Not Validated"
                End If
                hdnNewShipToAddValidation.Value = status
                hdnNewShipToValidationDate.Value = validationDate
                upnlAddress.Update()
            End If
        Catch ex As Exception
            log.Error("RTS.DisplayAddressValidationStatus", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the Out fields into the form chosen by the ValidationType session value, then records
    ''' the status. With PromptForRDI set, the residential flag is copied only if hdnRDIResponse is
    ''' accept, or on the address book form also when hdnAVResFlag is empty. A decline leaves the
    ''' checkbox alone but still applies the address and marks the status Override. Without
    ''' PromptForRDI, DPVwithRDI copies the flag directly and other tools leave the checkbox.
    ''' </summary>
    Private Sub UpdateWithValidatedAddress(ByRef av As CAddressValidation)
        Dim declineRDI As Boolean = False
        Try
            log.Debug("Updating Address with validated address")
            With av
                If Session("ValidationType") = ValidationType.AddressBook Then
                    If .PromptForRDI Then
                        ' hdnRDIResponse is cleared whenever the popup is shown, so accept here
                        ' reflects a value set after that point.
                        If hdnRDIResponse.Value.Trim = "accept" Or hdnAVResFlag.Value = String.Empty Then
                            log.Debug("User accepted RDI response")
                            chkAddBookRes.Checked = .OutResidentialFlag
                        Else
                            log.Debug("User declined RDI response")
                            declineRDI = True
                        End If
                    ElseIf .SystemConfiguredAVTool = CAddressValidation.AVTool.DPVwithRDI Then
                        chkAddBookRes.Checked = .OutResidentialFlag
                    End If
                    txtAddBookName.Text = .OutCompanyName
                    txtAddBookAdd1.Text = .OutAddress1
                    txtAddBookAdd2.Text = .OutAddress2
                    txtAddBookAdd3.Text = .OutAddress3
                    txtAddBookZipCode.Text = .OutZIPCode
                    txtAddBookCity.Text = .OutCity
                    txtAddBookState.Text = .OutState
                    upnlAddBook.Update()
                Else
                    If .PromptForRDI Then
                        ' Unlike the address book branch, an empty hdnAVResFlag does not count as
                        ' acceptance here. So with PromptForRDI set and no accept response, the
                        ' status becomes Override.
                        If hdnRDIResponse.Value.Trim = "accept" Then
                            log.Debug("User accepted RDI response")
                            chkNewShipToRes.Checked = .OutResidentialFlag
                        Else
                            log.Debug("User declined RDI response")
                            declineRDI = True
                        End If
                    ElseIf .SystemConfiguredAVTool = CAddressValidation.AVTool.DPVwithRDI Then
                        chkNewShipToRes.Checked = .OutResidentialFlag
                    End If
                    txtNewShipToName.Text = .OutCompanyName
                    txtNewShipToAdd1.Text = .OutAddress1
                    txtNewShipToAdd2.Text = .OutAddress2
                    txtNewShipToAdd3.Text = .OutAddress3
                    txtNewShipToZipCode.Text = .OutZIPCode
                    txtNewShipToCity.Text = .OutCity
                    txtNewShipToState.Text = .OutState
                    upnlAddress.Update()
                End If
                ' A declined residential change is the only way an accepted validated address ends
                ' up marked Override.
                If declineRDI Then
                    DisplayAddressValidationStatus(Session("ValidationType"), ValidationStatus.Override, .AddressValidationDate)
                Else
                    DisplayAddressValidationStatus(Session("ValidationType"), ValidationStatus.Validated, .AddressValidationDate)
                End If
            End With
        Catch ex As Exception
            log.Error("RTS.UpdateWithValidatedAddress", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills or checks the address book city and state from the ZIP code, only when the selected
    ''' country's text starts with US in any case. A text shorter than two characters makes
    ''' Substring throw, and the error is logged. The looked-up city and state are read from the
    ''' variables passed to ProcessCityStateLookup.
    ''' </summary>
    Private Sub CityStateLookup()
        Dim ab As CAddressBook = Nothing
        Dim city As String = String.Empty
        Dim state As String = String.Empty
        Try
            If ddlAddBookCountries.SelectedItem.Text.ToUpper.Substring(0, 2) = "US" Then
                log.Debug("Attempting to retrieve City/State from entered ZIP Code: " & txtAddBookZipCode.Text)
                ab = New CAddressBook(_connectionFilePath)
                If ab.ProcessCityStateLookup(txtAddBookZipCode.Text, city, state) Then
                    ' When both fields are blank, they are filled outright. Otherwise each field
                    ' is handled on its own: a blank one is filled, a differing one triggers a
                    ' confirmation script, and one that matches, ignoring case and surrounding
                    ' spaces, is left as is.
                    If txtAddBookCity.Text.Trim = String.Empty And txtAddBookState.Text.Trim = String.Empty Then
                        log.Debug("City/State updated with lookup data")
                        txtAddBookCity.Text = city.Trim
                        txtAddBookState.Text = state.Trim
                    Else
                        If txtAddBookCity.Text.Trim <> String.Empty Then
                            If txtAddBookCity.Text.Trim.ToUpper <> city.Trim.ToUpper Then
                                log.Debug("City entered different from City lookup, prompt user to confirm")
                                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "citystate", GetCityStateConfirmScript(txtAddBookZipCode.Text.Trim, city, state), True)
                            End If
                        Else
                            txtAddBookCity.Text = city.Trim
                        End If
                        If txtAddBookState.Text.Trim <> String.Empty Then
                            If txtAddBookState.Text.Trim.ToUpper <> state.Trim.ToUpper Then
                                log.Debug("State entered different from State lookup, prompt user to confirm")
                                ' Both registrations use the key citystate on the same type, and
                                ' ScriptManager ignores a second script with an existing key. So a
                                ' mismatch in both city and state still gives a single prompt.
                                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "citystate", GetCityStateConfirmScript(txtAddBookZipCode.Text.Trim, city, state), True)
                            End If
                        Else
                            txtAddBookState.Text = state.Trim
                        End If
                    End If
                Else
                    log.Debug("Unable to retrieve City/State from ZIP Code: " & txtAddBookZipCode.Text.Trim)
                End If
            Else
                log.Debug("City/State lookup only available for US addresses")
            End If
        Catch ex As Exception
            log.Error("RTS.CityStateLookup", ex)
        End Try
    End Sub

#End Region

End Class
