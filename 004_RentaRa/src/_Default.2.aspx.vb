' Validates an RTS shipping form and records it as a transaction. ValidateRTS runs a chain of
' checks and stops at the first failure, and each check writes its reason into lblSubmitMessage.
' ValidateRTSAddressOnTheFly separately checks the fields for a new ship-to address. SubmitRTS
' builds a CTransaction from the form controls and Session values. For a new address it inserts
' the address book record and the transaction inside one database transaction; otherwise it
' records the transaction alone. After a successful save it shows the result, sends email, and
' then either closes the browser (when Session "Auto" is set) or refreshes the form.
Imports System.Web.UI
Imports log4net
Imports AlvoTor

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Check User Input Methods"

    ''' <summary>
    ''' Returns True only when every check passes. Because the later checks sit in an ElseIf chain,
    ''' each one runs only if all earlier ones passed, so the message label reflects the first
    ''' failure. Exceptions are logged and rethrown to the caller.
    ''' </summary>
    Private Function ValidateRTS() As Boolean
        Try
            log.Debug("Validating RTS page before submitting to database")

            ' Any text already in the carrier message label blocks submission, whatever set it.
            If Not lblCarMsg.Text.Trim = String.Empty Then
                lblSubmitMessage.Text = "Please select a valid Class of Service OR Clear Carrier"

                Return False
            End If

            ' Applies only when Certified Mail and electronic return receipt are both checked and
            ' no certificate form number is held in the hidden field. And (not AndAlso) evaluates
            ' all three operands.
            If chkCertMail.Checked And chkEReturnReceipt.Checked And (hdnCertFormNo.Value.Trim = String.Empty) Then
                'If no USPS electronic certificate form is being used, allow the Certified Mailing to be allowed (no USPS Article Number) only if Return Receipt is chosen.
                'Otherwise, bypass re-implementation of certificate forms (they won't be populated due to not using USPS electronic certificates),
                '   indicate if user wants to bypass re-using certificate forms
                If Not Session("G2ERRConfig") Then
                    ' Both branches reject the submission when the electronic return receipt flag
                    ' in Session is off. The Config setting only chooses which instruction is
                    ' shown to the user.
                    If Session("Config").USPSCertifiedForms Then
                        lblSubmitMessage.Text = "USPS Electronic Return Receipt NOT configured in G2. Please print the Certified Form within G2 WebView or change selection to Return Receipt"

                    Else
                        lblSubmitMessage.Text = "USPS Electronic Return Receipt NOT configured in G2. Please change selection to Return Receipt"

                    End If

                    Return False
                End If
            End If

            ' Order is ship date, carrier/class, daily transaction limit, then configured required
            ' fields. The limit check runs only after the form-only checks have passed.
            If Not CheckShipDate() Then
                Return False
            ElseIf Not CheckClassOfService() Then
                Return False
            ElseIf Not CheckNumberOfTransactions() Then
                Return False
            ElseIf Not CheckConfiguredRequiredFields() Then
                Return False
            Else
                log.Debug("Passed RTS page validation")

                Return True
            End If
        Catch ex As Exception
            log.Error("RTS.ValidateRTS", ex)

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unlike ValidateRTS, all three validators always run, so every invalid group is flagged in
    ''' one pass. The has*Error flags remember which message labels to reveal. If an exception
    ''' occurs, the Catch sets a message and the function falls through to return False, the Boolean
    ''' default.
    ''' </summary>
    Private Function ValidateRTSAddressOnTheFly() As Boolean
        Dim validationPassed As Boolean = True
        Dim hasAddressError As Boolean = False
        Dim hasAttentionError As Boolean = False
        Dim hasGlobalEmailError As Boolean = False

        Try
            log.Debug("Validating RTS Address On The Fly information")

            ' Runs before the validators, so anything it resets happens before this attempt's
            ' results are applied.
            Call ClearAddNewShipToMessages()
            If Not ValidateNewShipToAddress() Then
                hasAddressError = True
                validationPassed = False
            End If
            If Not ValidateNewShipToAttn() Then
                hasAttentionError = True
                validationPassed = False
            End If
            If Not ValidateNewShipToGlobalEmail() Then
                hasGlobalEmailError = True
                validationPassed = False
            End If

            If Not validationPassed Then

                ' Only labels for groups that failed are switched to inline display. Labels for
                ' passing groups keep whatever state they had after the clear.
                If hasAddressError Then lblNewShipToAddressMsg.Style("display") = "inline"
                If hasAttentionError Then lblNewShipToAttnMsg.Style("display") = "inline"
                If hasGlobalEmailError Then lblNewShipToGlobalEmailMsg.Style("display") = "inline"

                log.Debug("Unable to validate RTS Address On The Fly information")

                ' A single summary is shown regardless of how many groups failed.
                lblSubmitMessage.Text = "Address Book information not validated. <br /><br />" & _
                                        " Fields highlighted in Red indicate required data or invalid format, unless otherwise noted."
            Else
                log.Debug("Validated RTS Address On The Fly information")

            End If

            Return validationPassed
        Catch ex As Exception
            log.Error("RTS.ValidateRTSAddressOnTheFly", ex)
            lblSubmitMessage.Text = "An ERROR has occurred while validating RTS Address On The Fly Record"

        End Try
    End Function

    ''' <summary>
    ''' Check if Ship Date is valid - not earlier than today and less than or equal to 60 days from today
    ''' </summary>
    ''' <returns> True if Ship Date is valid 
    ''' <para>
    ''' False if Ship Date is NOT valid
    ''' </para>
    ''' </returns>
    Private Function CheckShipDate() As Boolean
        ' The allowed range runs from today to 60 days ahead, inclusive at both ends. With today
        ' as day D, D and D+60 pass, while D-1 and D+61 fail. Text that cannot be read as a date,
        ' including empty text, makes Convert.ToDateTime throw; that exception is logged and
        ' rethrown.
        Try
            log.Debug("Validating RTS Ship Date")

            ' Date.Today has no time part, so any time entered on today's date still counts as
            ' today or later.
            If Convert.ToDateTime(txtShipDate.Text) < Date.Today Then
                lblSubmitMessage.Text = "The Planned Ship Date can NOT be a date that has already passed"
                log.Warn("The Planned Ship Date can NOT be a date that has already passed")

                Return False
            ElseIf Convert.ToDateTime(txtShipDate.Text) > Date.Today.AddDays(60) Then
                lblSubmitMessage.Text = "The Planned Ship Date can NOT be greater than 60 days from today's date"
                log.Warn("The Planned Ship Date can NOT be greater than 60 days from today's date")

                Return False
            Else
                log.Debug("Passed RTS Ship Date validation")

                Return True
            End If
        Catch ex As Exception
            log.Error("RTS.CheckShipDate", ex)

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Index 0 of each dropdown is the unselected entry. A carrier without a class is rejected.
    ''' Selecting no carrier at all passes, which lets SubmitRTS fall back to the default
    ''' carrier/class.
    ''' </summary>
    Private Function CheckClassOfService() As Boolean
        Try
            log.Debug("Validating RTS Carrier/Class")

            If ddlCarriers.SelectedIndex > 0 And ddlClasses.SelectedIndex = 0 Then
                lblSubmitMessage.Text = "Please select a Class of Service OR Clear Carrier"
                log.Warn("Carrier selected but no Class was selected")

                Return False
            Else
                log.Debug("Passed Carrier/Class validation")

                Return True
            End If
        Catch ex As Exception
            log.Error("RTS.CheckClassOfService", ex)

            Throw
        End Try
    End Function

    ''' <summary>
    ''' The pass/fail result comes from CSecurity.CheckNumberOfTransPerDay, given the per-day limit
    ''' held in Session "TransPerDay".
    ''' </summary>
    Private Function CheckNumberOfTransactions() As Boolean
        Dim security As CSecurity = Nothing
        Dim error_msg As String = String.Empty

        Try
            log.Debug("Validating RentaRa Transactions Per Day")

            security = New CSecurity(MGlobal._connectionFilePath)
            Return security.CheckNumberOfTransPerDay(error_msg, Session("TransPerDay"))
        Catch ex As Exception
            log.Error("RTS.CheckNumberOfTransactions", ex)

            Throw
        Finally
            ' Runs on every exit, including success, so the message label is overwritten with
            ' error_msg even when that text is empty.
            lblSubmitMessage.Text = error_msg.Trim

            If error_msg.Trim <> String.Empty Then log.Warn(error_msg)

            security = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every configured requirement is checked before returning, so all unmet sections are logged.
    ''' The user still sees one generic message. The CConfig settings are reloaded from the config
    ''' file on each call.
    ''' </summary>
    Private Function CheckConfiguredRequiredFields() As Boolean
        Dim config As CConfig = Nothing
        Dim validationPassed As Boolean = True

        Try
            config = New CConfig(MGlobal._configFilePath)

#Region "ShipTo Fields"

            log.Debug("Validating user configured required fields/sections")

            ' A required ship-to is satisfied either by an address entered on the fly or by a
            ' non-empty ship-to number.
            If config.ShipToAddressRequired Then
                If Not CheckForNewAddressOnTheFly() Then
                    If txtShipToNumber.Text.Trim = String.Empty Then
                        validationPassed = False
                    End If
                End If
            End If

#End Region

            ' The carrier requirement is skipped for international shipments and shipments to PR.
            ' Where it applies, it needs a carrier, a class and a total rate; a missing one fails
            ' the check.
            If Not (IsInternationalShipment() Or ShippingToPR()) Then
                If config.CarrierRequired Then
                    If ddlCarriers.SelectedIndex = 0 Or ddlClasses.SelectedIndex = 0 Or txtTotalRate.Text.Trim = String.Empty Then
                        log.Warn("Carrier Section required but not fulfilled")

                        validationPassed = False
                    End If
                End If
            End If

            If config.Account1Required Then
                If txtAcct1Number.Text.Trim = String.Empty Then
                    log.Warn("Acct 1 Section required but not fulfilled")

                    validationPassed = False
                End If
            End If

            If config.Account2Required Then
                If txtAcct2Number.Text.Trim = String.Empty Then
                    log.Warn("Acct 2 Section required but not fulfilled")

                    validationPassed = False
                End If
            End If

            If config.Account3Required Then
                If txtAcct3Number.Text.Trim = String.Empty Then
                    log.Warn("Acct 3 Section required but not fulfilled")

                    validationPassed = False
                End If
            End If

            If Not validationPassed Then lblSubmitMessage.Text = "Please complete ALL required sections"

            Return validationPassed
        Catch ex As Exception
            log.Error("RTS.CheckConfigRequiredFields", ex)

            Throw
        Finally
            config = Nothing
        End Try
    End Function

#End Region

#Region "Check User Drop Down Selections"

    ''' <summary>
    ''' Returns True for an empty country, and always for USPS. For other carriers, an international
    ''' shipment is refused when Session "IntlShipping" is False. For example, a USPS shipment to
    ''' any country passes even when that setting is off.
    ''' </summary>
    Private Function IsIntlShippingAllowed(ByVal carrierNum As Integer, ByVal shipToCountry As String) As Boolean
        Try
            If shipToCountry.Trim.Length = 0 Then Return True

            log.Debug("Checking if International Shipping is allowed, if this is truly an Intl shipment")

            Select Case carrierNum
                Case CCarrier.Carrier.USPS
                    Return True
                Case CCarrier.Carrier.UPS
                    ' For this carrier, a country whose first two characters are "PR" is treated
                    ' as needing the international option. A one-character country makes Substring
                    ' throw; the Catch logs the exception and the function returns False, the
                    ' Boolean default.
                    If shipToCountry.Substring(0, 2) = "PR" And Not Session("IntlShipping") Then
                        Return False
                    ElseIf IsInternationalShipment() And Not Session("IntlShipping") Then
                        Return False
                    Else
                        Return True
                    End If
                Case Else
                    ' All remaining carriers rely only on IsInternationalShipment and the Session
                    ' setting.
                    If IsInternationalShipment() And Not Session("IntlShipping") Then
                        Return False
                    Else
                        Return True
                    End If
            End Select
        Catch ex As Exception
            log.Error("RTS.IsIntlShippingAllowed", ex)
        End Try
    End Function

    ''' <summary>
    ''' Check if ship date is a Saturday Delivery and also if a Carrier requires a Saturday Delivery fee
    ''' </summary>
    ''' <param name="classID"> 
    ''' Primary Key of selected class
    ''' </param>
    ''' <param name="calMonth"> 
    ''' Planned Ship Month for Ground Transaction
    ''' </param>
    ''' <param name="calDate"> 
    ''' Planned Ship Date for Ground Transaction
    ''' </param>
    ''' <returns> True if Ship Date is a Saturday Delivery and the Carrier requires a Saturday Delivery fee 
    ''' <para>
    ''' False if Ship Date is NOT a Saturday Delivery OR if the carrier does NOT allow a Saturday Delivery
    ''' </para>
    ''' </returns>
    Private Function IsSaturdayDelivery(ByVal classID As Integer, ByVal calMonth As String, ByVal calDate As String) As Boolean
        ' The carrier is looked up from the class key. USPS never counts as Saturday delivery;
        ' every other carrier defers to IsSaturday with the month and date strings. An exception
        ' is swallowed and yields False.
        Try
            Select Case CCarrier.GetCarrierNumber(classID)
                Case CCarrier.Carrier.USPS
                    Return False
                Case Else
                    Return IsSaturday(calMonth, calDate)
            End Select
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "RTS Submission Process"

    ''' <summary>
    ''' Returns True only when the transaction is stored. Every failure path sets the submit value
    ''' to "Cancel" and puts a reason in lblSubmitMessage. addOnTheFly selects both the address
    ''' source and the save path.
    ''' </summary>
    Private Function SubmitRTS(ByVal addOnTheFly As Boolean) As Boolean
        'RTS Transaction Item
        Dim transaction As CTransaction = Nothing
        'RTS Address Book Item
        Dim addressBook As CAddressBook = Nothing
        Dim data As CData = Nothing
        Dim transactionID As String = String.Empty
        Dim succeeded As Boolean

        Try
            log.Debug("Attempting to submit RTS Transaction")
            ' The submit value is cleared at the start, so only a failure during this call leaves
            ' "Cancel" behind.
            Call UpdateSubmitValue(String.Empty)

            transaction = New CTransaction(MGlobal._connectionFilePath)

            log.Debug("Loading CTransaction object")
            With transaction
                .Flags_RentaRa = True
                .Main_CompanyID = Session("ShipperId")
                .Shipper_ID = Session("UFD").ShipperId
                .Strings_MachineOperator = Session("User")
                log.Debug("User: " & Session("User"))

                .Main_ManifestDateTime = txtShipDate.Text.Trim
                log.Debug("Ship Date: " & txtShipDate.Text.Trim)

                ' Items(0) is Package, Items(1) is Letter and Items(2) is Batch of Mail. Batch of
                ' Mail fills no ship-to or special services; it only takes the default
                ' carrier/class with an empty country and zone.
                If rblShipType.Items(2).Selected Then 'Batch of Mail
                    log.Debug("Shipment Type: Batch of Mail")

                    ' Reset so it does not accidentally append at end of ticket
                    hdnIntl.Value = String.Empty

                    Call GetDefaultCarrierClass(.Main_CarrierNumberID, .Main_CarrierID, "", "")

                    ' Comment10 marks transactions whose carrier/class was not chosen by the user.
                    .Comment10 = "Default Car/Class"

                Else
                    If rblShipType.Items(0).Selected Then 'Package
                        .Strings_PackageLetterType = "P-Customer Packaging"
                        log.Debug("Shipment Type: Package")

                    Else
                        .Strings_PackageLetterType = "L-Letter"
                        log.Debug("Shipment Type: Letter")

                    End If

                    .ShipTo_ID = 0 'Always zero for RTS
                    ' A new address is read from the NewShipTo controls. Otherwise the fields of
                    ' the address already shown on the form are used, and the attention name is
                    ' taken only when an entry beyond index 0 is selected.
                    If addOnTheFly Then
                        .Private_Address = Me.DeterminePrivateAddress(String.Empty, chkNewShipToPrivate)
                        .ShipTo_Country = ddlNewShipToCountries.SelectedItem.Text
                        .ShipTo_Number = txtNewShipToNumber.Text
                        .ShipTo_Name = txtNewShipToName.Text
                        .ShipTo_Address1 = txtNewShipToAdd1.Text
                        .ShipTo_Address2 = txtNewShipToAdd2.Text
                        .ShipTo_Address3 = txtNewShipToAdd3.Text
                        .ShipTo_AttentionName = txtNewShipToAttnName.Text
                        .ShipTo_City = txtNewShipToCity.Text
                        .ShipTo_State = txtNewShipToState.Text
                        .ShipTo_ZipCode = txtNewShipToZipCode.Text
                        .ShipTo_ResidentialFlag = chkNewShipToRes.Checked

                    Else
                        .ShipTo_Country = txtShipToCountry.Text
                        .ShipTo_ResidentialFlag = IsShipToResidentialAddress()
                        .ShipTo_Number = txtShipToNumber.Text
                        .ShipTo_Name = txtShipToName.Text
                        .ShipTo_Address1 = txtShipToAdd1.Text
                        .ShipTo_Address2 = txtShipToAdd2.Text
                        .ShipTo_Address3 = txtShipToAdd3.Text
                        .ShipTo_City = txtShipToCity.Text
                        .ShipTo_State = txtShipToState.Text
                        .ShipTo_ZipCode = txtShipToZipCode.Text
                        .Private_Address = hdnAddressAvailUser.Value

                        If (ddlShipToAttention.SelectedIndex > 0) Then
                            .ShipTo_AttentionName = ddlShipToAttention.SelectedItem.Text
                        Else
                            .ShipTo_AttentionName = ""
                        End If
                    End If

                    ' The default is used only when both dropdowns are at index 0. The country and
                    ' destination zone set above are passed in.
                    If ddlCarriers.SelectedIndex = 0 And ddlClasses.SelectedIndex = 0 Then  'This is a default choice 
                        log.Debug("Carrier Class not selected by user")

                        Call GetDefaultCarrierClass(.Main_CarrierNumberID, .Main_CarrierID, .ShipTo_Country, .Strings_DestinationZone)

                        .Comment10 = "Default Car/Class"
                    Else
                        .Main_CarrierNumberID = ddlCarriers.SelectedValue
                        .Main_CarrierID = ddlClasses.SelectedValue
                    End If

                    ' Saturday delivery and pickup fees are copied from hidden fields as they
                    ' stand.
                    .Service_SaturdayDeliveryFee = hdnSatDelivery.Value
                    .Service_SaturdayPickupFee = hdnSatPickup.Value

                    ' A USPS tracking number found by GetUspsTrackingNum is also stored as the
                    ' certified article number.
                    If GetUspsTrackingNum(.Strings_TrackingNumber) Then
                        .Service_CertifiedArticleNumber = .Strings_TrackingNumber.Trim
                    End If

                    If chkCertMail.Checked Then 'Certified Mail
                        ' Each fee is read from its checkbox's "value" attribute. Text that is not
                        ' a number makes Convert.ToDecimal throw into the outer Catch, which
                        ' cancels the submission.
                        .Service_CertifiedFee = Convert.ToDecimal(chkCertMail.Attributes("value"))
                    End If

                    If chkRestrictedDelivery.Checked Then 'Restricted Delivery
                        .Service_RestrictedDeliveryFee = Convert.ToDecimal(chkRestrictedDelivery.Attributes("value"))
                    End If

                    If chkReturnReceipt.Enabled And chkReturnReceipt.Checked Then 'Return Receipt
                        .Service_ReturnReceiptFee = Convert.ToDecimal(chkReturnReceipt.Attributes("value"))
                        .Service_ElectronicReturnReceipt = False
                    End If

                    ' Evaluated after the paper return receipt, so if both are checked, the
                    ' electronic fee and ElectronicReturnReceipt = True overwrite the paper
                    ' values.
                    If chkEReturnReceipt.Visible Then 'Electronic Return Receipt
                        If chkEReturnReceipt.Enabled And chkEReturnReceipt.Checked Then
                            .Service_ReturnReceiptFee = Convert.ToDecimal(chkEReturnReceipt.Attributes("value"))
                            .Service_ElectronicReturnReceipt = True
                        End If
                    End If
                End If

                ' Runs after the carrier is settled, including a default carrier, so the defaulted
                ' carrier is checked as well.
                If Not IsIntlShippingAllowed(.Main_CarrierNumberID, .ShipTo_Country) Then
                    lblSubmitMessage.Text = "The International Shipping option has NOT been activated for this system"
                    log.Warn("The International Shipping option has NOT been activated for this system")

                    Call UpdateSubmitValue("Cancel")

                    Return False
                End If

                .Account_Number1 = txtAcct1Number.Text.Trim
                .Account_Name1 = txtAcct1Name.Text.Trim
                .Account_Number2 = txtAcct2Number.Text.Trim
                .Account_Name2 = txtAcct2Name.Text.Trim
                .Account_Number3 = txtAcct3Number.Text.Trim
                .Account_Name3 = txtAcct3Name.Text.Trim

                .TransactionNotes = txtNotes.Text.Trim
                ' Every RTS transaction is recorded as a single piece.
                .Main_NumberOfPieces = 1

                ' In auto mode the transaction is flagged pending and given the XML transaction
                ' directory. Otherwise the directory is left empty.
                If Session("Auto") Then
                    .Flags_Pending = True
                    transaction.XMLTransactionDirectory = MGlobal._xmlTransDirPath
                Else
                    .Flags_Pending = False
                    transaction.XMLTransactionDirectory = String.Empty
                End If

                ' A blank rate field leaves the corresponding amount unset instead of converting
                ' empty text.
                If Not txtBaseRate.Text.Trim = String.Empty Then
                    .Main_BaseRate = Convert.ToDecimal(txtBaseRate.Text.Trim)
                End If

                If Not txtTotalRate.Text.Trim = String.Empty Then
                    .Main_TotalCharge = Convert.ToDecimal(txtTotalRate.Text.Trim)
                End If
            End With

            succeeded = False

            ' The address book insert and the transaction insert share one database transaction. A
            ' failure in the address insert, the transaction insert or the XML write rolls back
            ' both, and commit happens only when all steps succeeded.
            If addOnTheFly Then
                addressBook = New CAddressBook(MGlobal._connectionFilePath)
                Call LoadAddressOnTheFlyAddBookObject(addressBook)

                Try
                    data = New CData(MGlobal._connectionFilePath)
                    Call data.BeginTransaction()

                    If Not data.UpdateAddressBook(addressBook, addressBook.AttnDetail, addressBook.AttnEmail, addressBook.GlobalEmail, True) Then
                        log.Error("An error occurred while inserting RTS Address On The Fly record - submit aborted")

                        Call data.RollBackTransaction()

                        succeeded = False
                    Else
                        transaction.ShipTo_Number = addressBook.ShipTo_ID
                        transaction.ShipTo_Number = addressBook.ShipTo_Number

                        If data.InsertRTSTransaction(transaction, True) Then
                            ' The XML file is written only when DoRtsTransXml is set, and its
                            ' failure undoes the database inserts as well.
                            If transaction.DoRtsTransXml Then
                                If Not transaction.WriteRTSTransXML Then
                                    log.Error("An error occurred while writing RTS Transaction xml - submit aborted")

                                    Call data.RollBackTransaction()

                                    succeeded = False
                                Else
                                    succeeded = True
                                End If
                            Else
                                succeeded = True
                            End If
                        Else
                            log.Error("An error occurred while submitting RTS Transaction - submit aborted")

                            Call data.RollBackTransaction()

                            succeeded = False
                        End If
                    End If

                    If succeeded Then Call data.CommitTransaction()
                Catch ex As Exception
                    ' Any exception inside the shared transaction rolls it back and turns into a
                    ' normal failure result instead of reaching the outer Catch.
                    Call data.RollBackTransaction()

                    log.Error("RTS.SubmitRTS", ex)

                    succeeded = False
                End Try
            Else
                ' Without a new address, the transaction object records itself through
                ' RecordRTSTransaction.
                succeeded = transaction.RecordRTSTransaction(transactionID)
            End If

            If succeeded Then
                log.Debug("RTS Transaction successfully submitted")

                log.Debug("Update last submitted transaction")
                ' The displayed ID is "RTS" followed by the stored Main_ID; for example, ID 1234
                ' shows as RTS1234.
                lblID.Text = "RTS" & transaction.Main_ID.ToString
                lblRecordTime.Text = transaction.Main_SystemDateTime.ToString

                ' Clearing the certificate form number means the next submission starts without
                ' one, which matters for the certified/electronic receipt check in ValidateRTS.
                hdnCertFormNo.Value = String.Empty

                ' In auto mode, email is sent first. A startup script then closes the browser
                ' window after the response loads, and no form refresh follows.
                If Session("Auto") Then
                    log.Debug("Auto-closing browser")

                    Call Email(transaction)
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "autoClose", "window.opener=self;" & _
                                                                            "window.open('','_self','');" & _
                                                                            "window.close();", True)
                    Return True
                Else
                    ' Otherwise the last record and the RTS form are shown, email is sent, and a
                    ' newly added address is reloaded.
                    Call DisplayLastRecord(True)
                    Call DisplayRTSForm(transaction)
                    Call Email(transaction)
                    If addOnTheFly Then Call ReloadRTSAddressOnTheFly(addressBook)

                    ' When the reset box is checked, the shipment type is reset, the new-address
                    ' country returns to "US-UNITED STATES", and the international state is
                    ' rechecked.
                    If chkResetForm.Checked Then
                        Call ResetShipmentType()
                        Call SetDropDownListSelectedItemByText(ddlNewShipToCountries, "US-UNITED STATES")

                        Call CheckForIntlShipment()
                    End If

                    lblSubmitMessage.Text = "RTS Transaction successfully submitted"

                    Return True
                End If
            Else
                lblSubmitMessage.Text = "An ERROR occurred while recording RTS Transaction"
                log.Warn("An ERROR occurred while recording RTS Transaction")

                Call UpdateSubmitValue("Cancel")

                Return False
            End If
        Catch ex As Exception
            ' Exceptions outside the shared database transaction end here: they are logged, the
            ' user sees an error and the submit value becomes "Cancel".
            log.Error("RTS.SubmitRTS", ex)
            lblSubmitMessage.Text = "An ERROR occurred while recording RTS Transaction"

            Call UpdateSubmitValue("Cancel")

            Return False
        Finally
            transaction = Nothing
            addressBook = Nothing
            data = Nothing
        End Try
    End Function

#End Region

End Class
