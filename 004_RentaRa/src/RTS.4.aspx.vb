Imports System.IO
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.Runtime.Remoting.Messaging
Imports System.Web.UI
Imports AlvoTor
Imports EllaNex

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Methods"


    ''' <summary>
    ''' Both styles are removed first so that switching countries leaves no stale required marker.
    ''' Only the first two characters of the country text are compared. Text shorter than two
    ''' characters throws, is caught and logged, and then neither field is marked required.
    ''' </summary>
    Private Sub SetNewShipToRequiredFields()

        Try
            'Set default required fields
            RemoveRequiredFieldStyle(txtNewShipToPhone)
            RemoveRequiredFieldStyle(txtNewShipToState)

            'Set fields as required based on country
            If ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                'If US then set State as REQUIRED
                SetRequiredStyleTextBox(txtNewShipToState)
                ' The limit is set on the address book state box, not on txtNewShipToState.
                txtAddBookState.MaxLength = 2
            ElseIf ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "CA" Then
                'If CA then set State as REQUIRED
                SetRequiredStyleTextBox(txtNewShipToState)
                txtAddBookState.MaxLength = 2
            ElseIf ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "MX" Then
                'If MX then set State as REQUIRED
                SetRequiredStyleTextBox(txtNewShipToState)
                txtAddBookState.MaxLength = 2
            ElseIf ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "PR" Then
                'If PR then set State as REQUIRED
                SetRequiredStyleTextBox(txtNewShipToState)
                txtAddBookState.MaxLength = 2
            Else
                'Otherwise TEL is REQUIRED as is expected
                SetRequiredStyleTextBox(txtNewShipToPhone)
                txtAddBookState.MaxLength = 10
            End If

        Catch ex As Exception
            log.Error("RTS.SetNewShipToRequiredFields", ex)
        End Try

    End Sub

    Private Sub SetNewShipToPrivateCheckBox()

        Try
            ' A missing session value compares as not equal to "ADMIN", so the checkbox is shown.
            If Session("User") = "ADMIN" Then
                chkNewShipToPrivate.Style("display") = "none"
            Else
                chkNewShipToPrivate.Style("display") = "inline"
            End If

        Catch ex As Exception
            log.Error("RTS.SetNewShipToPrivateCheckBox", ex)
        End Try

    End Sub

    Private Sub ShowEditShipToRecordButton()
        Try

            ' A missing session value converts to False. A non-boolean value throws, is caught and
            ' logged, and the buttons keep their current display.
            If CBool(Session("EditAddress")) Then
                If txtShipToNumber.Text.Trim = String.Empty Then
                    'If no ship to record is selected then hide the edit option
                    lblEditShipToDivider.Style("display") = "none"
                    btnEditShipTo.Style("display") = "none"
                Else
                    'If user can modify the address book then show the edit option
                    lblEditShipToDivider.Style("display") = "inline"
                    btnEditShipTo.Style("display") = "inline"
                End If
            Else
                'If user can't modify address book then don't show option
                lblEditShipToDivider.Style("display") = "none"
                btnEditShipTo.Style("display") = "none"
            End If

        Catch ex As Exception
            log.Error("RTS.ShowEditShipToRecordButton", ex)
        End Try
    End Sub

    Private Function CheckForNewAddressOnTheFly() As Boolean
        Try

            ' Any non-blank value in the hidden flag counts as adding an address on the fly.
            If hdnNewShipToFlag.Value.Trim <> String.Empty Then
                log.Debug("User is adding Address Book Record on the fly")
                Return True
            Else
                log.Debug("User is NOT adding Address Book Record on the fly")
                Return False
            End If

        Catch ex As Exception
            log.Error("RTS.CheckForNewAddressOnTheFly", ex)
            ' The exception is rethrown because callers decide submission from this result.
            Throw
        End Try
    End Function

    Private Sub btnNewShipToCityStateLookup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNewShipToCityStateLookup.Click
        log.Debug("RTS Page - btnNewShipToCityStateLookup.Click")

        CityStateLookup(ddlNewShipToCountries.SelectedItem.Text, txtNewShipToZipCode, txtNewShipToCity, txtNewShipToState, False)

        'Call GetRate
        GetRate()
    End Sub

    ''' <summary>
    ''' The fields are filled on the caller's object. The email flags are only ever set to True
    ''' here; one that is already False stays False if no entry is added.
    ''' </summary>
    Private Sub LoadAddressOnTheFlyAddBookObject(ByRef add As CAddressBook)
        Try
            With add
                'Set Private Record indicator
                .ShipTo_AvailableToName = DeterminePrivateAddress(.ShipTo_AvailableToName, chkNewShipToPrivate)

                'Set General Information
                .ShipTo_Country = ddlNewShipToCountries.SelectedItem.Text
                .ShipTo_Number = txtNewShipToNumber.Text
                .ShipTo_Name = txtNewShipToName.Text
                .ShipTo_Address1 = txtNewShipToAdd1.Text
                .ShipTo_Address2 = txtNewShipToAdd2.Text
                .ShipTo_Address3 = txtNewShipToAdd3.Text
                .ShipTo_City = txtNewShipToCity.Text
                .ShipTo_State = txtNewShipToState.Text
                .ShipTo_ZipCode = txtNewShipToZipCode.Text
                .ShipTo_PhoneNumber = txtNewShipToPhone.Text
                .ShipTo_PhoneExtension = txtNewShipToPhoneExt.Text
                .ShipTo_FaxNumber = txtNewShipToFax.Text
                .ShipTo_ResidentialFlag = chkNewShipToRes.Checked

                'Set Attention Information
                .ShipTo_AttentionName = txtNewShipToAttnName.Text
                ' Attention contact and attention email are stored only when an attention name is
                ' given.
                If txtNewShipToAttnName.Text.Trim <> String.Empty Then
                    'Set default attention name
                    .AttnDetail.Add(New String() {txtNewShipToAttnName.Text, txtNewShipToAttnPhone.Text, txtNewShipToAttnPhoneExt.Text, txtNewShipToAttnFax.Text})

                    'If attention email populated then add that record
                    If txtNewShipToAttnEmail1.Text.Trim <> String.Empty Then
                        ' The event is stored as the dropdown's SelectedIndex, so the order of its
                        ' items matters to whoever reads it back.
                        .AttnEmail.Add(0, New String() {txtNewShipToAttnEmail1.Text, CStr(ddlNewShipToAttnEmail1Event.SelectedIndex)})
                        .Misc_AttentionEmailFlag = True
                    End If
                End If

                'Add only Global Email
                If txtNewShipToGlobalEmail1Name.Text.Trim <> String.Empty Then
                    .GlobalEmail.Add(New String() {txtNewShipToGlobalEmail1Name.Text, txtNewShipToGlobalEmail1.Text, CStr(ddlNewShipToGlobalEmail1Event.SelectedIndex)})
                    .Misc_GlobalEmailFlag = True
                End If

                If txtNewShipToGlobalEmail2Name.Text.Trim <> String.Empty Then
                    .GlobalEmail.Add(New String() {txtNewShipToGlobalEmail2Name.Text, txtNewShipToGlobalEmail2.Text, CStr(ddlNewShipToGlobalEmail2Event.SelectedIndex)})
                    .Misc_GlobalEmailFlag = True
                End If
            End With
        Catch ex As Exception
            log.Error("RTS.LoadCAddressBookObject", ex)
            Throw
        End Try

    End Sub

    Private Sub ReloadRTSAddressOnTheFly(ByRef addBook As CAddressBook)
        Try
            log.Debug("Loading New Address On The Fly record")

            ' When the reset box is checked, the new address is not reloaded into the form.
            If Not chkResetForm.Checked Then
                ProcessAddressRowSelection(addBook, False)
                hdnAddress.Value = String.Empty
            End If

            log.Debug("Successfully loaded Address On The Fly record")
        Catch ex As Exception
            log.Error("RTS.ReloadRTSAddressOnTheFly", ex)
        End Try
    End Sub

    Private Sub chkNewShipToRes_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNewShipToRes.CheckedChanged
        log.Debug("RTS Page - chkNewShipToRes.CheckedChanged")

        'Only GetRate for ShipTo Res if a domestic shipment
        If Not Me.IsInternationalShipment Then GetRate()
    End Sub

    Private Sub RegisterScriptToClearRTSShipTo()
        Try
            ' The ship-to section is not cleared while a new address is being typed in. Any
            ' exception here, including one rethrown by the check, is swallowed, and no script is
            ' registered.
            If Not CheckForNewAddressOnTheFly() Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "clearShipTo", "ClearAddressSection();", True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnNewShipToValidation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewShipToValidation.Click
        log.Debug("RTS Page - btnAddNewValidate.Click")
        ProcessAddressValidation(ValidationType.OnTheFly, True)
    End Sub

    Private Sub ClearAddNewShipToMessages()
        Try
            HideNewShipToLabels()

            'Turn the red background off for all items 
            RemoveInvalidDataStyle(txtNewShipToNumber)
            RemoveInvalidDataStyle(txtNewShipToName)
            RemoveInvalidDataStyle(txtNewShipToAdd1)
            RemoveInvalidDataStyle(txtNewShipToCity)
            RemoveInvalidDataStyle(txtNewShipToState)
            RemoveInvalidDataStyle(txtNewShipToZipCode)
            RemoveInvalidDataStyle(txtNewShipToPhone)
            RemoveInvalidDataStyle(txtNewShipToFax)
            RemoveInvalidDataStyle(txtNewShipToAttnName)
            RemoveInvalidDataStyle(txtNewShipToAttnPhone)
            RemoveInvalidDataStyle(txtNewShipToAttnFax)
            RemoveInvalidDataStyle(txtNewShipToGlobalEmail1)
            RemoveInvalidDataStyle(txtNewShipToGlobalEmail1Name)
            RemoveInvalidDataStyle(txtNewShipToGlobalEmail2)
            RemoveInvalidDataStyle(txtNewShipToGlobalEmail2Name)

        Catch ex As Exception
            log.Error("RTS.ClearAddNewMessages", ex)
        End Try
    End Sub

    Private Sub Email(ByVal rts As CTransaction)
        Dim em As CEmail = Nothing

        Try
            'Load the email object if email is on
            em = New CEmail(_configFilePath)

            If em.SendEmail Then
                log.Debug("Email turned ON in user configuration settings")

                'Check either email is ON by default or is email on demand ON and user has selected to send email
                If (Not em.EmailOnDemand) Or (em.EmailOnDemand And chkEmailOnDemand.Checked) Then

                    'Check the email configuration settings to see if all required values have been set
                    If em.ValidEmailConfigurations Then
                        log.Debug("Loading RTS information into email object")

                        'load other email related object variables
                        em.EmailFilePath = _emailFilePath

                        'load RTS related variables
                        em.RTS_ID = "RTS" & CStr(rts.Main_ID)
                        em.RTS_SubmitTime = rts.Main_SystemDateTime
                        em.RTS_MachineOperator = rts.Strings_MachineOperator
                        em.RTS_ShipDate = rts.Main_ManifestDateTime
                        em.RTS_CarrierClass = SelectedCarrierClass()
                        em.RTS_Notes = rts.TransactionNotes

                        ' BeginInvoke is given DelegateCallback, which ends the call and logs its
                        ' result; this page does not wait for the send.
                        Dim td As New AsyncTaskDelegate(AddressOf em.SendEmailSynchronously)
                        td.BeginInvoke(AddressOf DelegateCallback, Nothing)

                        log.Debug("Call made to send out email asynchronously")
                    Else
                        log.Warn("User configured email settings not valid")
#If DEBUG = 0 Then
                        lblSubmitMessage.Text = "Email configuration parameters not passing validation"
#End If
                    End If
                Else
                    log.Debug("Email On Demand Option ON but user did not choose to send email")
                End If
            Else
                log.Debug("Email turned OFF in user configuration settings")
            End If

        Catch ex As Exception
            log.Error("RTS.Email", ex)
        Finally
            em = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' EndInvoke has to be called on the same delegate that began the call, so it is recovered from
    ''' AsyncResult.AsyncDelegate. The inner Try keeps errors raised by the send apart from cast
    ''' errors.
    ''' </summary>
    Private Sub DelegateCallback(ByVal ar As IAsyncResult)
        Dim ar2 As AsyncResult = Nothing
        ' The send may end after the page is disposed, which releases the page's log.
        Dim log As log4net.ILog = log4net.LogManager.GetLogger(GetType(_Default))

        Try
            log.Debug("Asynchronous email callback")

            ar2 = CType(ar, AsyncResult)
            Dim td As AsyncTaskDelegate = CType(ar2.AsyncDelegate, AsyncTaskDelegate)

            Try
                td.EndInvoke(ar)
                log.Debug("No errors recieved while sending email asynchronously")
            Catch ex As Exception
                log.Error("RTS.DelegateCallback - ERROR in asynchronous call to send email", ex)
            End Try

        Catch ex As Exception
            log.Error("RTS.DelegateCallback", ex)
        Finally
            ar2 = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' The message is passed as the SendAsync user state so SMTPClient_Completed can dispose it
    ''' once the send finishes. The Finally block below disposes the message and client only when
    ''' the send was not started, because otherwise the send may still be in flight.
    ''' </summary>
    Private Sub SendRTSEmailAsync(ByVal rts As CTransaction)
        Dim em As CEmail = Nothing
        Dim mm As MailMessage = Nothing
        Dim smtp As SmtpClient = Nothing
        Dim sendStarted As Boolean = False

        Try
            'Load the email object if email is on
            em = New CEmail(_configFilePath)

            If em.SendEmail Then

                'Initialize the email message object
                mm = New MailMessage

                If em.ValidEmailConfigurations Then

                    'Load the email message object with the body and configuration settings
                    em.EmailBody = GetEmailBody(rts)
                    em.LoadEmailMessageObject(mm)

                    'Load the SMTP client object with configuration settings
                    smtp = New SmtpClient
                    em.LoadSMTPClientObject(smtp)

                    'Add a handler for the callback.  This is called when the e-mail has been submitted for sending.
                    AddHandler smtp.SendCompleted, New SendCompletedEventHandler(AddressOf SMTPClient_Completed)
                    Dim userState As Object = mm 'Pass the e-mail message object to the callback
                    smtp.SendAsync(mm, userState)
                    sendStarted = True
                Else
                    lblSubmitMessage.Text = "Email configuration settings did not pass validation"
                End If

            End If

        Catch ex As Exception
            log.Error("RTS.SendRTSEmailAsync", ex)
        Finally
            'Release email object
            em = Nothing

            If Not sendStarted Then
                If smtp IsNot Nothing Then smtp.Dispose()
                If mm IsNot Nothing Then mm.Dispose()
            End If

            'Release smtp object
            smtp = Nothing
            mm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The class as the RTS form and the e-mail show it: "Not Selected" if either the carrier or
    ''' the class is unchosen, otherwise only the class text.
    ''' </summary>
    Private Function SelectedCarrierClass() As String
        If ddlCarriers.SelectedIndex = 0 Or ddlClasses.SelectedIndex = 0 Then Return "Not Selected"
        Return ddlClasses.SelectedItem.Text
    End Function

    ''' <summary>
    ''' Placeholders are replaced with plain, case-sensitive matching. Missing Session values become
    ''' empty text. Any failure, such as a missing template file, yields an empty body instead of an
    ''' exception.
    ''' </summary>
    Private Function GetEmailBody(ByRef rts As CTransaction) As String
        Dim sr As StreamReader = Nothing
        Dim msg As String = String.Empty

        Try

            'Get the site formatted email file
            sr = New IO.StreamReader(_emailFilePath)
            msg = sr.ReadToEnd

            'populate RTS specific fields
            msg = msg.Replace("@RTSID", CStr(Session("RTSID")))
            msg = msg.Replace("@SubmitTime", CStr(rts.Main_SystemDateTime))
            msg = msg.Replace("@User", rts.Strings_MachineOperator)
            msg = msg.Replace("@ShipDate", CStr(Session("ShipDate")))
            msg = msg.Replace("@CarClass", CStr(Session("Carrier")))
            msg = msg.Replace("@ShippingNotes", CStr(Session("Notes")))

            'Trim off whitespace
            Return msg.Trim
        Catch ex As Exception
            log.Error("RTS.GetEmailBody", ex)
            Return String.Empty
        Finally
            'Close/Dispose of any unmanaged resources
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' The message is disposed whatever the outcome, and other errors here are swallowed.
    ''' </summary>
    Protected Sub SMTPClient_Completed(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        Dim mm As MailMessage = Nothing

        Try
            mm = CType(e.UserState, MailMessage)

            If e.Cancelled Then
                lblSubmitMessage.Text = "Email cancelled"
            End If

            If Not (e.Error Is Nothing) Then
                lblSubmitMessage.Text = "An ERROR occurred while sending email, err=" & e.Error.Message
            Else
            End If
        Catch
        Finally
            If Not (mm Is Nothing) Then
                mm.Dispose()
                mm = Nothing
            End If
            If TypeOf sender Is SmtpClient Then
                CType(sender, SmtpClient).Dispose()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' This overload only opens the window. The form shows whatever Session holds from the last
    ''' DisplayRTSForm(CTransaction), which is what a reprint relies on.
    ''' </summary>
    Private Sub DisplayRTSForm(Optional ByVal inquiry As Boolean = False)
        Try
            log.Debug("Creating startup Javascript to display RTS Requisition form")

            Dim pageUrl As String = "RTSForm.aspx"

            If inquiry Then
                pageUrl += "?inquiry=true"
            End If

            ' Registering on upnlSubmit lets the script run on that panel's partial postback.
            ScriptManager.RegisterStartupScript(upnlSubmit, Me.GetType(), "Requisition", GetDisplayWindowJavaScript(pageUrl, "", 830, 615, True, 0, 0, 1, "yes"), True)

        Catch ex As Exception
            log.Error("RTS.DisplayRTSForm", ex)
        End Try
    End Sub

    Private Sub DisplayRTSForm(ByRef trans As CTransaction)
        Try
            log.Debug("Loading Session vars before displaying RTS Requisition print page")

            With trans
                Session("ShipDate") = .Main_ManifestDateTime
                Session("BarcodeURL") = "ImageGenerator.aspx?imgtext=" & Server.UrlEncode("RTS" & CStr(.Main_ID))
                Session("RTSID") = "RTS" & CStr(.Main_ID)
                Session("Acct1Number") = .Account_Number1
                Session("Acct1Name") = .Account_Name1
                Session("Acct2Number") = .Account_Number2
                Session("Acct2Name") = .Account_Name2
                Session("Acct3Number") = .Account_Number3
                Session("Acct3Name") = .Account_Name3
                Session("ShipToAttn") = .ShipTo_AttentionName
                Session("ShipToName") = .ShipTo_Name
                Session("ShipToAdd1") = .ShipTo_Address1
                Session("ShipToAdd2") = .ShipTo_Address2
                Session("ShipToAdd3") = .ShipTo_Address3
                Session("ShipToCity") = .ShipTo_City
                Session("ShipToState") = .ShipTo_State
                Session("ShipToZIP") = .ShipTo_ZipCode
                Session("Carrier") = SelectedCarrierClass()
                Session("Notes") = .TransactionNotes
            End With

            DisplayRTSForm()
            log.Debug("Successfully invoked RTS print form")
        Catch ex As Exception
            log.Error("RTS.DisplayRTSForm", ex)
        End Try
    End Sub


    ''' <summary>
    ''' The page name and title are placed between single quotes in the script as they are, so they
    ''' must not contain a quote.
    ''' </summary>
    Private Function GetDisplayWindowJavaScript(ByVal aspxPage As String, ByVal windowTitle As String, ByVal width As Integer, ByVal height As Integer, ByVal center As Boolean, ByVal left As Integer, ByVal top As Integer, ByVal scrollBars As Integer, ByVal resize As String) As String
        Dim pageWidth As Integer = 0
        Dim pageHeight As Integer = 0
        Dim dynamicLeft As Integer = 0
        Dim dynamicTop As Integer = 0

        Dim displayPrintWin As String = String.Empty

        Try
            If center = True Then
                ' hdnWidth and hdnHeight are converted implicitly; an empty or non-numeric value
                ' throws, and the exception is rethrown to the caller.
                pageWidth = hdnWidth.Value
                pageHeight = hdnHeight.Value
                ' Integer division by / yields a Double that is rounded to even on assignment. For
                ' example, (1025 - 830) / 2 = 97.5 becomes 98. The result is negative when the
                ' window is narrower than the popup.
                dynamicLeft = (pageWidth - width) / 2
                dynamicTop = (pageHeight - height) / 2
            Else
                dynamicLeft = left
                dynamicTop = top
            End If

            displayPrintWin = "window.open('" & aspxPage & "','" & windowTitle & "','width=" & width & ",height=" & height & ",left=" & dynamicLeft & ",top=" & dynamicTop & ",scrollbars=" & scrollBars & ",resizable=" & resize & "');"

            Return displayPrintWin

        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Function FormatBarcode(ByVal str As String) As String
        Dim barcode As CBarcode = Nothing

        Try
            barcode = New CBarcode

            Return barcode.FormatBarCode(str)

        Catch ex As Exception
            Throw
        Finally
            barcode = Nothing
        End Try
    End Function

    Protected Sub btnLogout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogout.Click
        'This procedure logs the user out of the system
        log.Debug("RTS Page - btnLogout.Click")
        Logout()
    End Sub

    Private Sub btnReprint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReprint.Click
        log.Debug("RTS Page - btnReprint.Click")
        DisplayRTSForm()
    End Sub


    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click
        log.Debug("RTS Page - btnSubmit.Click")
        ProcessSubmitRTS()
    End Sub

    ''' <summary>
    ''' The flag is set before ResetCarrierSection so that the reset reads the new value. On an
    ''' exception, the previous flag remains.
    ''' </summary>
    Private Sub SetIntlFlag(ByVal shipToCountry As String)
        Try
            log.Debug("Checking if domestic shipping is available for selected ShipToCountry [" & shipToCountry & "]")

            'Set the hidden Intl flag so that we know NOT to call GetRate for international shipments
            If CCarrier.IsAvailableForDomesticShipping(shipToCountry) Then
                log.Debug("Domestic Shipment")
                hdnIntl.Value = String.Empty
            Else
                log.Debug("International Shipment")
                hdnIntl.Value = "Intl"
            End If

            'Reset Carrier section appropriately based on the hdnIntl flag
            ResetCarrierSection()

        Catch ex As Exception
            log.Error("RTS.DisableCarrierSectionForIntlAddress", ex)
        End Try
    End Sub

    Private Function IsInternationalShipment() As Boolean
        Try
            If hdnIntl.Value = String.Empty Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            log.Error("RTS.IsInternationalShipment", ex)
            ' An error is treated as a domestic shipment.
            Return False
        End Try
    End Function

    Private Sub DisplayLastRecord(ByVal show As Boolean)
        lblLastTrans.Visible = show
        lblIDLabel.Visible = show
        lblID.Visible = show
        lblRecordTimeLabel.Visible = show
        lblRecordTime.Visible = show
        pnlReprint.Visible = show
    End Sub


    ''' <summary>
    ''' hdnSubmit is set to "Cancel" when validation fails, which tells the client the request was
    ''' not sent. The on-the-fly address is validated before the rest of the form. Exceptions are
    ''' logged as errors and also cancel the submission.
    ''' </summary>
    Private Sub ProcessSubmitRTS()
        Dim isNewShipToOnTheFly As Boolean = False

        Try
            log.Debug("User clicked RTS Submit button")

            'Clear out the submit label
            lblSubmitMessage.Text = String.Empty
            hdnSubmit.Value = String.Empty

            If CheckForNewAddressOnTheFly() Then
                'Don't submit the form if the Ship To Address On the Fly is not valid
                If Not ValidateRTSAddressOnTheFly() Then
                    hdnSubmit.Value = "Cancel"
                    Exit Sub
                End If

                'Indicate that we're adding a new Ship To Address On the Fly
                isNewShipToOnTheFly = True
            End If

            'Don't submit form if we have any errors
            If Not ValidateRTS() Then
                hdnSubmit.Value = "Cancel"
                Exit Sub
            End If

            'Do Address Validation if it is configured and the new address has not yet been validated
            If isNewShipToOnTheFly And (Not CheckAddressValidated(ValidationType.OnTheFly)) And ValidateWebViewAddressValidation(String.Empty) Then
                ProcessAddressValidation(ValidationType.OnTheFly, False)
            Else
                SubmitRTS(isNewShipToOnTheFly)
            End If

        Catch ex As Exception
            log.Error("RTS.ProcessSubmitRTS", ex)
            lblSubmitMessage.Text = "An error occurred while submitting the request"
            hdnSubmit.Value = "Cancel"
        End Try
    End Sub

#End Region

End Class
