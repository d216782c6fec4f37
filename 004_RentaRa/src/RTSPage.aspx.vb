' Validates the add-new Ship To address form of the RTS page and keeps the Account 1 search grid's
' paging and sorting in step across postbacks. The field helpers mostly check one text box each:
' they mark it with SetInvalidDataTextBoxStyle or clear it with RemoveInvalidDataStyle, and some
' also show or hide an error label. The section validators for address, attention and global
' e-mail call every helper without stopping at the first failure, so all bad fields are
' highlighted at once. CheckForAddressOnTheFlyValidation re-runs only the sections whose message
' label is already shown, then sets the summary text. The grid events share state through the
' session keys Acct1Sorting, Acct1Page, Acct1NewSearch and Acct1RowIndex.
Imports AlvoTor
Imports EllaNex
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Imports System.Configuration.ConfigurationManager

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Form Data Validation"

#Region "Ship To Add New Data Validation"

#Region "Add New Ship To Address Fields"

    ''' <summary>
    ''' Checks an optional Ship To number: empty text passes, "0" is rejected, and any other number
    ''' must not already exist in the address book master. hdnField holds the number already saved
    ''' for the record being edited; when it is Nothing or empty, the uniqueness lookup always runs.
    ''' On an exception the error is logged and the function returns False, the default Boolean
    ''' value.
    ''' </summary>
    Private Function ValidateAddBookNumber(ByRef txtBox As TextBox, ByRef lbl As Label, ByRef hdnField As HiddenField) As Boolean
        Try
            If txtBox.Text.Trim <> String.Empty Then
                If txtBox.Text.Trim = "0" Then
                    'Invalid value
                    SetInvalidDataTextBoxStyle(StyleType.Format, txtBox)
                    lbl.Text = "*Ship To Number cannot be [0]"
                    lbl.Style("display") = "inline"
                    Return False
                End If

                'Validate Ship To Number is unique.
                Dim validateNumber As Boolean = False
                If Not hdnField Is Nothing Then
                    ' The database lookup is skipped only when the entered number matches the
                    ' stored one ignoring case, so an unchanged number is not reported as a
                    ' duplicate of itself. Example: stored "AB12" and typed " ab12 " trims to
                    ' "ab12", String.Compare with ignoreCase gives 0, and validateNumber stays
                    ' False.
                    If (hdnField.Value = String.Empty) Or (hdnField.Value <> String.Empty And String.Compare(txtBox.Text.Trim, hdnField.Value, True) <> 0) Then
                        validateNumber = True
                    End If
                Else
                    validateNumber = True
                End If

                If validateNumber Then
                    ' CAddressBook is built from the page's connection file path and is created
                    ' only when the lookup has to run.
                    Dim bkObj As New CAddressBook(_connectionFilePath)
                    If Not bkObj.IsShipToNumberUnique(txtBox.Text.Trim) Then
                        'Return False - Ship To Number (Code) already exist in Master
                        SetInvalidDataTextBoxStyle(StyleType.Format, txtBox)
                        lbl.Text = "*Ship To Number already exists"
                        lbl.Style("display") = "inline"
                        Return False
                    End If
                    bkObj = Nothing
                End If
            End If

            ' Reached for empty input, for an unchanged number and for a unique one; it clears the
            ' highlight and hides a message label left visible by an earlier failure.
            RemoveInvalidDataStyle(txtBox)
            lbl.Style("display") = "none"
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateAddBookNumber", ex)
        End Try
    End Function

    ''' <summary>
    ''' Because the text is trimmed before the comparison, a box holding only whitespace fails as
    ''' empty.
    ''' </summary>
    Private Function ValidateAddBookRequiredField(ByRef txtBox As TextBox) As Boolean
        Try
            If txtBox.Text.Trim = String.Empty Then
                'Required Field.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateAddBookRequiredField", ex)
        End Try
    End Function

    ''' <summary>
    ''' Empty text is accepted here; whether an e-mail is required at all is decided by callers such
    ''' as ValidateAddBookGlobalEmail.
    ''' </summary>
    Private Function ValidateAddBookEmail(ByRef txtBox As TextBox) As Boolean
        Try
            If txtBox.Text.Trim <> String.Empty Then
                If Not CAddressBook.ValidEmailFormat(txtBox.Text.Trim) Then
                    'Email invalid format.
                    SetInvalidDataTextBoxStyle(StyleType.Format, txtBox)
                    Return False
                End If
            End If

            RemoveInvalidDataStyle(txtBox)
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateAddBookAttnEmail", ex)
        End Try
    End Function

    ''' <summary>
    ''' Enforces that an e-mail and its contact name are given together. An e-mail needs a name and
    ''' a valid format, a name alone marks the e-mail box as required, and both empty is valid. Both
    ''' checks in the e-mail branch always run, so each bad box gets highlighted.
    ''' </summary>
    Private Function ValidateAddBookGlobalEmail(ByRef emailTxtBox As TextBox, ByRef nameTxtBox As TextBox) As Boolean
        Dim valid As Boolean = True

        Try
            If emailTxtBox.Text.Trim <> String.Empty Then
                'Email added, need to validate name is also added.
                If Not ValidateAddBookRequiredField(nameTxtBox) Then
                    valid = False
                End If

                'Validate email format.
                If Not ValidateAddBookEmail(emailTxtBox) Then
                    valid = False
                End If
            Else
                'Name, validate if exist need to validate email also added (required).
                If nameTxtBox.Text.Trim <> String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, emailTxtBox)
                    valid = False
                End If
            End If

            'Remove invalid data style
            If valid Then
                RemoveInvalidDataStyle(emailTxtBox)
                RemoveInvalidDataStyle(nameTxtBox)
            End If

            Return valid
        Catch ex As Exception
            log.Error("RTS.ValidateAddBookGlobalEmail", ex)
        End Try
    End Function

    ''' <summary>
    ''' Optional field: empty passes, otherwise CAddressBook.ValidUSTelephoneFormat decides. Callers
    ''' use it only when the selected country text begins with "US".
    ''' </summary>
    Private Function ValidateUSTelephoneFormat(ByRef txtBox As TextBox) As Boolean
        Try
            If txtBox.Text.Trim <> String.Empty Then
                If Not CAddressBook.ValidUSTelephoneFormat(txtBox.Text.Trim) Then
                    'Telephone invalid format.
                    SetInvalidDataTextBoxStyle(StyleType.Format, txtBox)
                    Return False
                End If
            End If

            RemoveInvalidDataStyle(txtBox)
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateUSTelephoneFormat", ex)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other format checks, empty text is not skipped, so whether a blank postal code
    ''' passes is left to CAddressBook.ValidZIPCodeFormat and the country text passed in. A failure
    ''' is styled as Required rather than Format.
    ''' </summary>
    Private Function ValidateZIPCodeFormat(ByRef txtBox As TextBox, ByVal country As String) As Boolean
        Try
            If Not CAddressBook.ValidZIPCodeFormat(txtBox.Text.Trim, country) Then
                'Postal Code invalid format.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateZIPCodeFormat", ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the trimmed postal code through CAddressBook.ValidUSZIPCode and toggles the
    ''' not-found label. ValidateNewShipToAddress calls it only after the format check has passed.
    ''' </summary>
    Private Function ValidateUSZIPCode(ByRef txtBox As TextBox, ByRef invalidMsgLbl As Label) As Boolean
        Try
            If Not CAddressBook.ValidUSZIPCode(txtBox.Text.Trim) Then
                'Postal Code is not found at the database.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                invalidMsgLbl.Style("display") = "inline"
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            invalidMsgLbl.Style("display") = "none"
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateUSZIPCode", ex)
        End Try
    End Function

    ''' <summary>
    ''' The US, Canada, Mexico and Puerto Rico state checks share one pattern: look up the trimmed
    ''' text, highlight the box and show the label on a miss, otherwise clear both. Callers run them
    ''' only after the state box has passed the required check, so empty text never reaches the
    ''' lookup.
    ''' </summary>
    Private Function ValidateUSState(ByRef txtBox As TextBox, ByRef invalidMsgLbl As Label) As Boolean
        Try
            If Not CAddressBook.ValidUSState(txtBox.Text.Trim) Then
                'US State is not found at the database.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                invalidMsgLbl.Style("display") = "inline"
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            invalidMsgLbl.Style("display") = "none"
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateUSState", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ValidateUSState, checked against CAddressBook.ValidCanadaState; used when
    ''' the country text starts with "CA".
    ''' </summary>
    Private Function ValidateCAState(ByRef txtBox As TextBox, ByRef invalidMsgLbl As Label) As Boolean
        Try
            If Not CAddressBook.ValidCanadaState(txtBox.Text.Trim) Then
                'Canada State is not found at the database.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                invalidMsgLbl.Style("display") = "inline"
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            invalidMsgLbl.Style("display") = "none"
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateCAState", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, checked against CAddressBook.ValidMexicoStates; used for "MX".
    ''' </summary>
    Private Function ValidateMXState(ByRef txtBox As TextBox, ByRef invalidMsgLbl As Label) As Boolean
        Try
            If Not CAddressBook.ValidMexicoStates(txtBox.Text.Trim) Then
                'Mexico State is not found at the database.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                invalidMsgLbl.Style("display") = "inline"
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            invalidMsgLbl.Style("display") = "none"
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateMXState", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, checked against CAddressBook.ValidPuertoRicoStates; used for "PR".
    ''' </summary>
    Private Function ValidatePRState(ByRef txtBox As TextBox, ByRef invalidMsgLbl As Label) As Boolean
        Try
            If Not CAddressBook.ValidPuertoRicoStates(txtBox.Text.Trim) Then
                'Puerto Rico State is not found at the database.
                SetInvalidDataTextBoxStyle(StyleType.Required, txtBox)
                invalidMsgLbl.Style("display") = "inline"
                Return False
            End If

            RemoveInvalidDataStyle(txtBox)
            invalidMsgLbl.Style("display") = "none"
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidatePRState", ex)
        End Try
    End Function

#End Region

#Region "Ship To Add New Attn Fields"

    ''' <summary>
    ''' Attention contact rule: if any of the phone, extension, fax or first e-mail boxes is filled,
    ''' the attention name becomes required. When none is filled, or the name is present, the name
    ''' box's highlight is cleared. Or evaluates all four trims rather than short-circuiting, which
    ''' has no side effects here.
    ''' </summary>
    Private Function ValidateAddressOnTheFlyAttn() As Boolean
        Try
            If Not txtNewShipToAttnPhone.Text.Trim = String.Empty _
                Or Not txtNewShipToAttnPhoneExt.Text.Trim = String.Empty _
                Or Not txtNewShipToAttnFax.Text.Trim = String.Empty _
                Or Not txtNewShipToAttnEmail1.Text.Trim = String.Empty Then
                If txtNewShipToAttnName.Text.Trim = String.Empty Then
                    SetInvalidDataTextBoxStyle(StyleType.Required, txtNewShipToAttnName)
                    Return False
                End If
            End If

            RemoveInvalidDataStyle(txtNewShipToAttnName)
            Return True
        Catch ex As Exception
            log.Error("RTS.ValidateAddressOnTheFlyAttn", ex)
        End Try
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Classifies the shipment from the ship-to country and the carrier choice, then records the
    ''' result in hdnIntl: "Intl" for international, empty for domestic or when no ship-to country
    ''' is known.
    ''' </summary>
    Private Sub CheckForIntlShipment()
        Try
            Dim shipToCountry As String = GetShipToCountry()

            If shipToCountry = String.Empty Then
                hdnIntl.Value = String.Empty
            Else
                ' Index 0 is the All Available Carriers entry, so domestic availability is asked
                ' for any carrier. Otherwise SelectedValue is read as the carrier's integer id and
                ' only that carrier is checked. A non-numeric SelectedValue makes CInt throw; the
                ' error is logged and hdnIntl is left unchanged.
                If ddlCarriers.SelectedIndex = 0 Then
                    'All Available Carriers option
                    If CCarrier.IsAvailableForDomesticShipping(shipToCountry) Then
                        log.Debug("Domestic Shipment")
                        hdnIntl.Value = String.Empty
                    Else
                        log.Debug("International Shipment")
                        hdnIntl.Value = "Intl"
                    End If
                Else
                    'One Carrier selected
                    If CCarrier.IsAvailableForDomesticShipping(CInt(ddlCarriers.SelectedValue), shipToCountry) Then
                        log.Debug("Domestic Shipment")
                        hdnIntl.Value = String.Empty
                    Else
                        log.Debug("International Shipment")
                        hdnIntl.Value = "Intl"
                    End If
                End If
            End If
        Catch ex As Exception
            log.Error("RTS.CheckForIntlShipment", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the value in hdnSubmit, then calls upnlSubmit.Update so the update panel holding the
    ''' field is rendered again during a partial postback.
    ''' </summary>
    Private Sub UpdateSubmitValue(ByVal val As String)
        Try
            hdnSubmit.Value = val
            upnlSubmit.Update()
        Catch ex As Exception
            log.Error("RTS.UpdateSubmitValue", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Address On The Fly Validation. - 10/06/2015
    ''' </summary>
    ''' <remarks>Methods bellow have been updated since they required additional information not needed anymore.</remarks>
    Private Sub CheckForAddressOnTheFlyValidation()
        ' Each reVal flag records which section failed on this pass, so its message label can be
        ' shown or hidden on its own below.
        Dim valid As Boolean = True
        Dim reValAddress As Boolean = False
        Dim reValAttn As Boolean = False
        Dim reValG As Boolean = False

        Try
            ' Only sections whose message label is currently displayed are re-validated; a section
            ' whose label is hidden is not checked here.
            If lblNewShipToAddressMsg.Style("display") = "inline" Then
                If Not ValidateNewShipToAddress() Then
                    reValAddress = True
                    valid = False
                End If
            End If

            If lblNewShipToAttnMsg.Style("display") = "inline" Then
                If Not ValidateNewShipToAttn() Then
                    reValAttn = True
                    valid = False
                End If
            End If

            If lblNewShipToGlobalEmailMsg.Style("display") = "inline" Then
                If Not ValidateNewShipToGlobalEmail() Then
                    reValG = True
                    valid = False
                End If
            End If

            ' When any section still fails, the labels of sections that now pass are hidden, the
            ' failing ones stay visible, and the summary message is set. When all sections pass,
            ' HideNewShipToLabels clears every section message.
            If Not valid Then
                If reValAddress Then
                    lblNewShipToAddressMsg.Style("display") = "inline"
                Else
                    lblNewShipToAddressMsg.Style("display") = "none"
                End If

                If reValAttn Then
                    lblNewShipToAttnMsg.Style("display") = "inline"
                Else
                    lblNewShipToAttnMsg.Style("display") = "none"
                End If

                If reValG Then
                    lblNewShipToGlobalEmailMsg.Style("display") = "inline"
                Else
                    lblNewShipToGlobalEmailMsg.Style("display") = "none"
                End If

                log.Debug("Unable to validate RTS Address On The Fly information")
                lblSubmitMessage.Text = "Address Book information not validated. <br /><br /> Fields highlighted in Red indicate required data or invalid format, unless otherwise noted."
            Else
                log.Debug("Clearing any Address On THe Fly error messages")
                HideNewShipToLabels()
            End If
        Catch ex As Exception
            log.Error("RTS.CheckForAddressOnTheFlyValidation", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs every check in order without stopping early, so each invalid box is highlighted in one
    ''' pass. The number is checked with Nothing as the stored value, so uniqueness is always looked
    ''' up. On an exception the error is logged and False is returned; for example, Substring throws
    ''' when the selected text is shorter than two characters.
    ''' </summary>
    Private Function ValidateNewShipToAddress() As Boolean
        Dim valid As Boolean = True

        Try
            If Not ValidateAddBookNumber(txtNewShipToNumber, lblNewShipToNumMsg, Nothing) Then
                valid = False
            End If

            If Not ValidateAddBookRequiredField(txtNewShipToName) Then
                valid = False
            End If

            If Not ValidateAddBookRequiredField(txtNewShipToAdd1) Then
                valid = False
            End If

            If Not ValidateAddBookRequiredField(txtNewShipToCity) Then
                valid = False
            End If

            ' The country is the first two characters of the selected item's display text,
            ' upper-cased, so a text beginning "Ca" gives "CA". The full text is still what gets
            ' passed to ValidateZIPCodeFormat.
            Dim shipToCountry As String = ddlNewShipToCountries.SelectedItem.Text.ToUpper.Substring(0, 2)

            ' For US, the state must pass the required and lookup checks, and the postal code must
            ' pass both the format check and the database lookup. For CA, MX and PR, the state
            ' must be valid and the code well formed. Any other country gets only the postal code
            ' format check, with no state check.
            If shipToCountry = "US" Then
                If Not ValidateAddBookRequiredField(txtNewShipToState) Then
                    valid = False
                Else
                    If Not ValidateUSState(txtNewShipToState, lblNewShipToInvalidState) Then
                        valid = False
                    End If
                End If

                If Not ValidateZIPCodeFormat(txtNewShipToZipCode, ddlNewShipToCountries.SelectedItem.Text) Then
                    valid = False
                Else
                    ' The database lookup runs only after the format check passes, so a malformed
                    ' code never shows the not-found label.
                    If Not ValidateUSZIPCode(txtNewShipToZipCode, lblNewShipToInvalidZip) Then
                        valid = False
                    End If
                End If
            ElseIf shipToCountry = "CA" Then
                If Not ValidateAddBookRequiredField(txtNewShipToState) Then
                    valid = False
                Else
                    If Not ValidateCAState(txtNewShipToState, lblNewShipToInvalidState) Then
                        valid = False
                    End If
                End If

                If Not ValidateZIPCodeFormat(txtNewShipToZipCode, ddlNewShipToCountries.SelectedItem.Text) Then
                    valid = False
                End If
            ElseIf shipToCountry = "MX" Then
                If Not ValidateAddBookRequiredField(txtNewShipToState) Then
                    valid = False
                Else
                    If Not ValidateMXState(txtNewShipToState, lblNewShipToInvalidState) Then
                        valid = False
                    End If
                End If

                If Not ValidateZIPCodeFormat(txtNewShipToZipCode, ddlNewShipToCountries.SelectedItem.Text) Then
                    valid = False
                End If
            ElseIf shipToCountry = "PR" Then
                If Not ValidateAddBookRequiredField(txtNewShipToState) Then
                    valid = False
                Else
                    If Not ValidatePRState(txtNewShipToState, lblNewShipToInvalidState) Then
                        valid = False
                    End If
                End If

                If Not ValidateZIPCodeFormat(txtNewShipToZipCode, ddlNewShipToCountries.SelectedItem.Text) Then
                    valid = False
                End If
            Else
                If Not ValidateZIPCodeFormat(txtNewShipToZipCode, ddlNewShipToCountries.SelectedItem.Text) Then
                    valid = False
                End If
            End If

            ' Phone and fax format checks apply only to US. Unlike the country switch above, this
            ' text is compared without ToUpper.
            If ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                If Not ValidateUSTelephoneFormat(txtNewShipToPhone) Then
                    valid = False
                End If

                If Not ValidateUSTelephoneFormat(txtNewShipToFax) Then
                    valid = False
                End If
            End If

            Return valid
        Catch ex As Exception
            log.Error("RTS.ValidateNewShipToAddress", ex)
        End Try
    End Function

    ''' <summary>
    ''' Combines the attention rules: the name is required when any contact detail is filled, the
    ''' e-mail format is checked, and the phone and fax formats are checked for US only. All three
    ''' checks run regardless of earlier failures.
    ''' </summary>
    Private Function ValidateNewShipToAttn() As Boolean
        Dim valid As Boolean = True

        Try
            If Not ValidateAddressOnTheFlyAttn() Then
                valid = False
            End If

            If Not ValidateAddBookEmail(txtNewShipToAttnEmail1) Then
                valid = False
            End If

            If ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                If Not ValidateUSTelephoneFormat(txtNewShipToAttnPhone) Then
                    valid = False
                End If

                If Not ValidateUSTelephoneFormat(txtNewShipToAttnFax) Then
                    valid = False
                End If
            End If

            Return valid
        Catch ex As Exception
            log.Error("RTS.ValidateNewShipToAttn", ex)
        End Try
    End Function

    ''' <summary>
    ''' Applies the e-mail and name pairing rule to both global e-mail slots. The second slot is
    ''' checked even when the first fails, so both can be highlighted.
    ''' </summary>
    Private Function ValidateNewShipToGlobalEmail() As Boolean
        Dim valid As Boolean = True

        Try
            If Not ValidateAddBookGlobalEmail(txtNewShipToGlobalEmail1, txtNewShipToGlobalEmail1Name) Then
                valid = False
            End If

            If Not ValidateAddBookGlobalEmail(txtNewShipToGlobalEmail2, txtNewShipToGlobalEmail2Name) Then
                valid = False
            End If

            Return valid
        Catch ex As Exception
            log.Error("RTS.ValidateNewShipToGlobalEmail", ex)
        End Try
    End Function

#End Region

#Region "Events"

#Region "Search ToolBar"

    ''' <summary>
    ''' Each search button only logs the click and hands off to its matching ProcessFindAccount
    ''' routine.
    ''' </summary>
    Private Sub btnAcct1Search_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAcct1Search.Click
        log.Debug("RTS Page - btnAcct1Search.Click")

        ProcessFindAccount1()
    End Sub

    Private Sub btnAcct2Search_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAcct2Search.Click
        log.Debug("RTS Page - btnAcct2Search.Click")

        ProcessFindAccount2()
    End Sub

    Private Sub btnAcct3Search_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAcct3Search.Click
        log.Debug("RTS Page - btnAcct3Search.Click")

        ProcessFindAccount3()
    End Sub

#End Region

#Region "Grid Search Results Control - Grid Account 1"

    ''' <summary>
    ''' Runs after the data source has selected. When the last grid action was a sort, the grid's
    ''' PageIndex is restored from Acct1Page, which PageIndexChanging saved. If no paging has
    ''' happened yet, CInt of the missing session value gives 0, the first page.
    ''' </summary>
    Private Sub odsAccount1_Selected(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceStatusEventArgs) Handles odsAccount1.Selected
        'This allows to run paging and sorting actions only once
        If Not Session("Acct1Sorting") Is Nothing Then
            If CBool(Session("Acct1Sorting")) Then
                grdAcct1SearchResults.PageIndex = CInt(Session("Acct1Page"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before the data source selects, and acts only when Acct1Sorting exists and is False,
    ''' that is, after a page change. In that case the start row is reset to 0 if Acct1NewSearch is
    ''' set, and the resulting start row is stored in Acct1RowIndex. Before any sort or page change
    ''' the session key is missing, so nothing happens.
    ''' </summary>
    Private Sub odsAccount1_Selecting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceSelectingEventArgs) Handles odsAccount1.Selecting
        If Not Session("Acct1Sorting") Is Nothing Then
            If Not Session("Acct1Sorting") Then
                'This verifies when performing a new search to start on the first page if an earlier
                'search was conducted and/or successful. - 08/07/2014
                If Not Session("Acct1NewSearch") Is Nothing Then
                    If CBool(Session("Acct1NewSearch")) Then
                        'Reset start row index to 0.
                        e.Arguments.StartRowIndex = 0
                    End If
                End If

                Session("Acct1RowIndex") = e.Arguments.StartRowIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the next data source select as sort-driven, which makes odsAccount1_Selected restore
    ''' the saved page.
    ''' </summary>
    Private Sub grdAcct1SearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdAcct1SearchResults.Sorting
        log.Debug("RTS Page - grdAcct1SearchResults.Sorting")

        Session("Acct1Sorting") = True
    End Sub

    ''' <summary>
    ''' Marks the next select as page-driven and saves the target page index, so a later sort can
    ''' restore it.
    ''' </summary>
    Private Sub grdAcct1SearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdAcct1SearchResults.PageIndexChanging
        log.Debug("RTS Page - grdAcct1SearchResults.PageIndexChanging")

        Session("Acct1Sorting") = False
        Session("Acct1Page") = e.NewPageIndex
    End Sub

    ''' <summary>
    ''' Handles only the Select command; other command names are ignored. CommandArgument carries
    ''' the row index within the grid's current page, so Rows(index) is the clicked row. A
    ''' non-numeric argument or an out-of-range index throws, and the error is logged.
    ''' </summary>
    Private Sub grdAcct1SearchResults_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdAcct1SearchResults.RowCommand
        Try
            log.Debug("RTS Page - grdAcct1SearchResults.RowCommand")

            If e.CommandName = "Select" Then
                'Selecting a row
                log.Debug("Selecting Account 1 record in grid")
                'Convert the row index stored in the CommandArgument property to an Integer.
                Dim index As Integer = Convert.ToInt32(e.CommandArgument)

                'Process Selected Row on the grid - Account 1
                ProcessAcct1RowSelection(grdAcct1SearchResults.Rows(index))
            End If
        Catch ex As Exception
            log.Error("RTS.grdAcct1SearchResults_RowCommand", ex)
        End Try
    End Sub

#End Region

#End Region

End Class
