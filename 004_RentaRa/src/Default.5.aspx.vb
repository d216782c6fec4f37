' Handles ZIP-based city/state lookup and customer-number checks for two address entry forms on
' the page: the address book (addBook True) and the new ship-to form (addBook False). It also sets
' country-dependent format labels and required fields, and runs the Inquiry search grid. Lookups
' and uniqueness checks go through a CAddressBook built from _connectionFilePath. Results reach
' the user either as an immediate alert or confirm startup script, or, for the ship-to form, as
' text assigned to a client variable (cityStateLookupPrompt, shipToNumPrompt). The Inquiry code
' coordinates new searches, paging and sorting through Session entries that the data source events
' read during DataBind. Most methods catch and log their own exceptions, but
' ProcessInquiryRowSelection rethrows to its caller.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlvoTor
Imports log4net

Partial Public Class _Default
    Inherits Page

#Region "AddressBook"

    ''' <summary>
    ''' Fills or checks city and state from the ZIP code, but only for countries whose text starts
    ''' with "US". If both boxes are empty, the lookup values are written directly. Otherwise an
    ''' empty box is filled and a non-empty box that differs (case-insensitive) triggers a confirm
    ''' prompt. addBook selects between an immediate confirm script and one stored in
    ''' cityStateLookupPrompt.
    ''' </summary>
    Private Sub CityStateLookup(country As String, ByRef zipTxtBox As TextBox, ByRef cityTxtBox As TextBox, ByRef stateTxtBox As TextBox, addBook As Boolean)
        Dim addressBook As CAddressBook = Nothing
        Dim lookupCity As String = String.Empty
        Dim lookupState As String = String.Empty

        Try
            ' A country text shorter than two characters makes Substring throw. The Catch logs it,
            ' and both the lookup and the city focus are skipped.
            If country.ToUpper.Substring(0, 2) = "US" Then
                log.Debug("Attempting to retrieve City/State from entered ZIP Code: " & zipTxtBox.Text)

                addressBook = New CAddressBook(_connectionFilePath)

                ' ProcessCityStateLookup fills lookupCity and lookupState through ByRef arguments.
                ' A False result leaves both boxes untouched.
                If addressBook.ProcessCityStateLookup(zipTxtBox.Text, lookupCity, lookupState) Then
                    'only update City/State fields if city/state was not entered by user
                    If (cityTxtBox.Text.Trim = String.Empty And stateTxtBox.Text.Trim = String.Empty) Then
                        log.Debug("City/State updated with lookup data")
                        cityTxtBox.Text = lookupCity.Trim
                        stateTxtBox.Text = lookupState.Trim
                    Else
                        'City entered by user, verify city/state is correct
                        If cityTxtBox.Text.Trim <> String.Empty Then
                            'if city doesn't match lookup, confirm with user
                            If cityTxtBox.Text.Trim.ToUpper <> lookupCity.Trim.ToUpper Then
                                log.Debug("City entered different from City lookup, prompt user to confirm")
                                ' Both the city and state checks register under the same type and
                                ' key "citystate". ScriptManager ignores a second registration
                                ' with an existing key, so at most one prompt is emitted. Either
                                ' prompt sets both city and state anyway.
                                If addBook = True Then
                                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "citystate", GetCityStateConfirmScript(zipTxtBox.Text.Trim, lookupCity, lookupState), True)
                                Else
                                    ' The script is wrapped in a JavaScript string literal rather
                                    ' than run on load. The five-argument overload therefore
                                    ' escapes its quotes and values one extra level.
                                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "citystate", "cityStateLookupPrompt = '" & GetCityStateConfirmScript(zipTxtBox.Text.Trim, lookupCity, lookupState, cityTxtBox, stateTxtBox) & "';", True)
                                End If
                            End If
                        Else
                            ' An empty city is filled from the lookup before the state is checked.
                            ' Example: state entered as "tx", city blank: the city gets the lookup
                            ' value and the state is compared to the lookup state.
                            cityTxtBox.Text = lookupCity.Trim
                        End If

                        'State entered by user, verify state is correct
                        If stateTxtBox.Text.Trim <> String.Empty Then
                            'if state doesn't match lookup, confirm with user
                            If stateTxtBox.Text.Trim.ToUpper <> lookupState.Trim.ToUpper Then
                                log.Debug("State entered different from State lookup, prompt user to confirm")
                                If addBook = True Then
                                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "citystate", GetCityStateConfirmScript(zipTxtBox.Text.Trim, lookupCity, lookupState), True)
                                Else
                                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "citystate", "cityStateLookupPrompt = '" & GetCityStateConfirmScript(zipTxtBox.Text.Trim, lookupCity, lookupState, cityTxtBox, stateTxtBox) & "';", True)
                                End If
                            End If
                        Else
                            stateTxtBox.Text = lookupState.Trim
                        End If
                    End If

                    ' The ship-to form's ZIP, city and state error markers are cleared whenever
                    ' the lookup succeeds, even if a confirm prompt was just registered. These
                    ' controls are fixed and do not depend on the boxes passed in.
                    If addBook = False Then
                        lblNewShipToInvalidZip.Style.Item("display") = "none"
                        lblNewShipToInvalidState.Style.Item("display") = "none"
                        RemoveInvalidDataStyle(txtNewShipToZipCode)
                        RemoveInvalidDataStyle(txtNewShipToCity)
                        RemoveInvalidDataStyle(txtNewShipToState)
                    End If
                Else
                    log.Debug("Unable to retrieve City/State from ZIP Code: " & zipTxtBox.Text.Trim)
                End If
            Else
                log.Debug("City/State lookup only available for US addresses")
            End If

            ' Focus moves to the city box after a successful, failed or non-US lookup alike; only
            ' an exception skips it.
            cityTxtBox.Focus()
        Catch ex As Exception
            log.Error("RTS.CityStateLookup", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a confirm script that runs directly on page load. It always writes into
    ''' txtAddBookCity and txtAddBookState, so it only fits the address book form. The values are
    ''' JavaScript-encoded once, and newlines are emitted as real \n escapes inside the script.
    ''' Returns an empty string if building fails.
    ''' </summary>
    Private Function GetCityStateConfirmScript(zip As String, city As String, state As String) As String
        Dim cityStateScript As StringBuilder = Nothing

        Try
            log.Debug("Creating startup Javascript for City/State confirm prompt")
            cityStateScript = New StringBuilder

            Dim jsZip As String = HttpUtility.JavaScriptStringEncode(zip)
            Dim jsCity As String = HttpUtility.JavaScriptStringEncode(city)
            Dim jsState As String = HttpUtility.JavaScriptStringEncode(state)

            With cityStateScript
                .AppendLine("if (confirm('Would you like to use the USPS default City/State standard: \n\n " & jsCity & ", " & jsState & " \n\n for Zip Code [" & jsZip & "]? \n\n Click OK to accept or CANCEL to decline'))")
                .AppendLine("{")
                .AppendLine("document.getElementById('" & txtAddBookCity.ClientID & "').value = '" & jsCity & "';")
                .AppendLine("document.getElementById('" & txtAddBookState.ClientID & "').value = '" & jsState & "';")
                .AppendLine("}")
            End With

            Return cityStateScript.ToString
        Catch ex As Exception
            log.Error("RTS.GetCityStateConfirmScript", ex)
            Return String.Empty
        Finally
            ' Clearing the local only drops the reference; the returned string has already been
            ' produced.
            If Not cityStateScript Is Nothing Then
                cityStateScript = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the same confirm script for caller-supplied boxes, formatted to sit inside a
    ''' single-quoted JavaScript string literal. Quotes are written as \' and newlines as \\n.
    ''' Values are encoded twice so that one level of escaping still remains once the outer literal
    ''' has been parsed into cityStateLookupPrompt.
    ''' </summary>
    Private Function GetCityStateConfirmScript(zip As String, lookupCity As String, lookupState As String, ByRef cityTxtBox As TextBox, ByRef stateTxtBox As TextBox) As String
        Dim cityStateScript As StringBuilder = Nothing

        Try
            log.Debug("Creating startup Javascript for City/State confirm prompt")
            cityStateScript = New StringBuilder

            Dim jsZip As String = HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(zip))
            Dim jsCity As String = HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(lookupCity))
            Dim jsState As String = HttpUtility.JavaScriptStringEncode(HttpUtility.JavaScriptStringEncode(lookupState))

            With cityStateScript
                ' Append is used instead of AppendLine so the result stays on one line; a line
                ' break would end the enclosing string literal.
                .Append("if (confirm(\'Would you like to use the USPS default City/State standard: \\n\\n " & jsCity & ", " & jsState & " \\n\\n for Zip Code [" & jsZip & "]? \\n\\n Click OK to accept or CANCEL to decline\'))")
                .Append("{")
                .Append("document.getElementById(\'" & cityTxtBox.ClientID & "\').value = \'" & jsCity & "\';")
                .Append("document.getElementById(\'" & stateTxtBox.ClientID & "\').value = \'" & jsState & "\';")
                .Append("}")
            End With

            Return cityStateScript.ToString
        Catch ex As Exception
            log.Error("RTS.GetCityStateConfirmScript", ex)
            Return String.Empty
        Finally
            If Not cityStateScript Is Nothing Then
                cityStateScript = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Address-book-only check of a customer number. Blank input does nothing. A case-insensitive
    ''' match with hdnAddBookNumber, the number the record already has, is accepted without a
    ''' database check. "0" is rejected, and any other value must pass IsShipToNumberUnique. On
    ''' rejection, the box is cleared and refocused.
    ''' </summary>
    Private Sub CheckShipToNumber(number As String)
        Dim addressBook As CAddressBook = Nothing

        Try
            log.Debug("Attempting to check for unique ShipToNumber")

            If number.Trim <> String.Empty Then
                If hdnAddBookNumber.Value <> String.Empty Then
                    ' The comparison uses number untrimmed, while the "0" test below uses the
                    ' trimmed value. So " 0 " is caught as zero, but " 12" does not match an
                    ' original "12".
                    If String.Compare(number, hdnAddBookNumber.Value, True) = 0 Then
                        log.Debug("ShipToNumber [" & number & "] entered is the original ShipToNumber for this record")
                        txtAddBookName.Focus()
                        Exit Sub
                    End If
                End If

                If number.Trim = "0" Then
                    log.Info("ShipToNumber can't be [0]")
                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "warn", "alert('Customer Number cannot be [0]!');", True)
                    txtAddBookNumber.Text = String.Empty
                    txtAddBookNumber.Focus()
                    Exit Sub
                End If

                addressBook = New CAddressBook(_connectionFilePath)

                If addressBook.IsShipToNumberUnique(number) = False Then
                    log.Info("ShipToNumber [" & number & "] already exists")
                    ' The alert text is taken from txtAddBookNumber rather than from the number
                    ' argument, and is encoded so quotes in it cannot break the script.
                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "warn", "alert('Customer Number [" & HttpUtility.JavaScriptStringEncode(txtAddBookNumber.Text.Trim) & "] already exists!');", True)
                    txtAddBookNumber.Text = String.Empty
                    txtAddBookNumber.Focus()
                    Exit Sub
                Else
                    log.Info("ShipToNumber [" & number & "] is unique")
                    txtAddBookName.Focus()
                End If
            End If
        Catch ex As Exception
            log.Error("RTS.CheckShipToNumber", ex)
        Finally
            If Not addressBook Is Nothing Then
                addressBook = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same checks as the other overload, for either form. In the address book (addBook True), the
    ''' record's original number is accepted without checking. For the ship-to form, that comparison
    ''' is skipped, and the previous message and invalid style are cleared before checking. Ship-to
    ''' errors are stored in shipToNumPrompt instead of shown via alert. Blank input just moves
    ''' focus to the name box.
    ''' </summary>
    Private Sub CheckShipToNumber(ByRef numTxtBox As TextBox, ByRef nameTxtBox As TextBox, addBook As Boolean)
        Dim addressBook As CAddressBook = Nothing

        Try
            log.Debug("Attempting to check for unique ShipToNumber")

            If numTxtBox.Text.Trim <> String.Empty Then
                If addBook = True Then
                    If hdnAddBookNumber.Value <> String.Empty Then
                        If String.Compare(numTxtBox.Text.Trim, hdnAddBookNumber.Value, True) = 0 Then
                            log.Debug("ShipToNumber [" & numTxtBox.Text.Trim & "] entered is the original ShipToNumber for this record")
                            nameTxtBox.Focus()
                            Exit Sub
                        End If
                    End If
                Else
                    lblNewShipToNumMsg.Style.Item("display") = "none"
                    RemoveInvalidDataStyle(txtNewShipToNumber)
                End If

                If numTxtBox.Text.Trim.Trim = "0" Then
                    log.Info("ShipToNumber can't be [0]")
                    If addBook = True Then
                        ScriptManager.RegisterStartupScript(Me, Me.GetType, "warn", "alert('Customer Number cannot be [0]!');", True)
                    Else
                        ScriptManager.RegisterStartupScript(Me, Me.GetType, "warn", "shipToNumPrompt = 'Customer Number cannot be [0]!';", True)
                    End If

                    numTxtBox.Text = String.Empty
                    numTxtBox.Focus()
                    Exit Sub
                End If

                ' Reached only for a non-empty, non-zero number that is not the record's original.
                ' Example: editing record "A1" and typing "a1" exits earlier, while typing "B2"
                ' queries uniqueness.
                addressBook = New CAddressBook(_connectionFilePath)

                If addressBook.IsShipToNumberUnique(numTxtBox.Text.Trim) = False Then
                    log.Info("ShipToNumber [" & numTxtBox.Text.Trim & "] already exists")
                    If addBook = True Then
                        ScriptManager.RegisterStartupScript(Me, Me.GetType, "warn", "alert('Customer Number [" & HttpUtility.JavaScriptStringEncode(numTxtBox.Text.Trim) & "] already exists!');", True)
                    Else
                        ScriptManager.RegisterStartupScript(Me, Me.GetType, "warn", "shipToNumPrompt = 'Customer Number [" & HttpUtility.JavaScriptStringEncode(numTxtBox.Text.Trim) & "] already exists!';", True)
                    End If

                    numTxtBox.Text = String.Empty
                    numTxtBox.Focus()
                    Exit Sub
                Else
                    log.Info("ShipToNumber [" & numTxtBox.Text.Trim & "] is unique")
                    nameTxtBox.Focus()
                End If
            Else
                nameTxtBox.Focus()
            End If
        Catch ex As Exception
            log.Error("RTS.CheckShipToNumber", ex)
        Finally
            If Not addressBook Is Nothing Then
                addressBook = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the phone and fax format hints when the address book country text starts with "US",
    ''' and hides them otherwise. The ship-to attention labels are driven by the same dropdown.
    ''' </summary>
    Private Sub DisplayUSPhoneFormatLabels()
        Try
            If ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                lblAddBookPhoneFormat.Style.Item("display") = "inline"
                lblAddBookFaxFormat.Style.Item("display") = "inline"
                lblAddBookAttnPhoneFormat.Style.Item("display") = "inline"
                lblAddBookAttnFaxFormat.Style.Item("display") = "inline"
                lblNewAttnPhoneFormat.Style.Item("display") = "inline"
                lblNewAttnFaxFormat.Style.Item("display") = "inline"
            Else
                lblAddBookPhoneFormat.Style.Item("display") = "none"
                lblAddBookFaxFormat.Style.Item("display") = "none"
                lblAddBookAttnPhoneFormat.Style.Item("display") = "none"
                lblAddBookAttnFaxFormat.Style.Item("display") = "none"
                lblNewAttnPhoneFormat.Style.Item("display") = "none"
                lblNewAttnFaxFormat.Style.Item("display") = "none"
            End If
        Catch ex As Exception
            log.Error("RTS.DisplayUSPhoneFormatLabels", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the ZIP format that CAddressBook reports for the selected country. Any exception in
    ''' the lookup shows "Format: Not Available" instead.
    ''' </summary>
    Private Sub DisplayZIPCodeFormatLabel()
        Try
            lblAddBookZIPFormat.Text = "Format: " + CAddressBook.GetCountryZIPCodeFormat(ddlAddBookCountries.SelectedItem.Text)
        Catch ex As Exception
            log.Error("RTS.DisplayZIPCodeFormatLabel", ex)
            lblAddBookZIPFormat.Text = "Format: Not Available"
        End Try
    End Sub

    ''' <summary>
    ''' Both fields are first reset to non-required so that a previous country's marking does not
    ''' linger. US, CA, MX and PR then require a state of at most 2 characters. Any other country
    ''' requires the phone and allows a 10-character state. Example: "MX - Mexico" marks the state
    ''' required with MaxLength 2, and leaves the phone optional.
    ''' </summary>
    Private Sub SetRequiredFields()
        Try
            RemoveRequiredFieldStyle(txtAddBookPhone)
            RemoveRequiredFieldStyle(txtAddBookState)

            If ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                SetRequiredStyleTextBox(txtAddBookState)
                txtAddBookState.MaxLength = 2
            ElseIf ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "CA" Then
                SetRequiredStyleTextBox(txtAddBookState)
                txtAddBookState.MaxLength = 2
            ElseIf ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "MX" Then
                SetRequiredStyleTextBox(txtAddBookState)
                txtAddBookState.MaxLength = 2
            ElseIf ddlAddBookCountries.SelectedItem.Text.Substring(0, 2) = "PR" Then
                SetRequiredStyleTextBox(txtAddBookState)
                txtAddBookState.MaxLength = 2
            Else
                SetRequiredStyleTextBox(txtAddBookPhone)
                txtAddBookState.MaxLength = 10
            End If
        Catch ex As Exception
            log.Error("RTS.SetRequiredFields", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Required and non-required fields differ only by CSS class. The ByRef is not needed for this,
    ''' because the TextBox object itself is changed.
    ''' </summary>
    Private Sub SetRequiredStyleTextBox(ByRef txtBox As TextBox)
        Try
            txtBox.CssClass = "addBookReqFieldShort"
        Catch ex As Exception
            log.Error("RTS.SetRequiredStyleTextBox", ex)
        End Try
    End Sub

    Private Sub RemoveRequiredFieldStyle(ByRef txtBox As TextBox)
        Try
            txtBox.CssClass = "addBookFieldShort"
        Catch ex As Exception
            log.Error("RTS.RemoveRequiredFieldStyle", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each called method has its own Try, so a failure in one does not stop the later ones from
    ''' running.
    ''' </summary>
    Private Sub SetAddBookForSelectedCountry()
        Try
            DisplayZIPCodeFormatLabel()
            DisplayUSPhoneFormatLabels()
            SetRequiredFields()
        Catch ex As Exception
            log.Error("RTS.SetAddBookForSelectedCountry", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hides every address book validation message by setting inline display to none.
    ''' </summary>
    Private Sub HideAddressBookLabels()
        Try
            lblAddBookAddressMsg.Style.Item("display") = "none"
            lblAddBookNumMsg.Style.Item("display") = "none"
            lblAddBookAttnMsg.Style.Item("display") = "none"
            lblAddBookGlobalEmailMsg.Style.Item("display") = "none"
            lblAddBookInvalidState.Style.Item("display") = "none"
            lblAddBookInvalidZip.Style.Item("display") = "none"
        Catch ex As Exception
            log.Error("RTS.HideAddressBookLabels", ex)
        End Try
    End Sub

    Private Sub btnAddBookCityStateLookup_Click(sender As Object, e As System.EventArgs) Handles btnAddBookCityStateLookup.Click
        log.Debug("RTS Page - btnAddBookCityStateLookup.Click")

        ' Passes True so any mismatch prompt is an immediate confirm that writes into the address
        ' book city and state boxes.
        CityStateLookup(ddlAddBookCountries.SelectedItem.Text, txtAddBookZipCode, txtAddBookCity, txtAddBookState, True)
    End Sub

#End Region

#Region "Inquiry"

    ''' <summary>
    ''' Runs a fresh Inquiry search. It clears the previous detail and disables the action buttons,
    ''' then binds the grid at page 0 through odsInquiry. The outcome depends on the row count:
    ''' none, one (auto-selected and loaded), or many. The grid data source is assigned on first use
    ''' only.
    ''' </summary>
    Private Sub ProcessInquirySearch()
        Try
            ClearInquiryTransDetail()
            EnableInquiryGetSigButton(False)
            EnableInquiryTrackItButton(False)
            EnableInquiryReprintFormButton(False)

            Dim searchType As String = String.Empty

            If ddlInquirySearchType.SelectedIndex = 0 Then
                searchType = "RTS Transaction"
            Else
                searchType = "Transaction"
            End If

            log.Debug("Attempting to search for " & searchType & " record(s)")

            If grdInquiry.DataSourceID = String.Empty Then
                log.Debug("Setting Inquiry search results grid datasource")
                grdInquiry.DataSourceID = "odsInquiry"
            End If

            ' This flag is read by odsInquiry_Selecting during DataBind to force the first page.
            ' It is reset in the Finally block so that later paging and sorting binds keep their
            ' position. Session is kept per user, so other users do not see the flag.
            Session("InquiryNewSearch") = True
            ' InquiryPage is reset as well as the grid index. After an earlier sort,
            ' InquirySorting stays True, and odsInquiry_Selected would otherwise restore the old
            ' page into the new results.
            Session("InquiryPage") = 0
            grdInquiry.PageIndex = 0

            log.Debug("Executing Inquiry search")

            grdInquiry.DataBind()

            ' Rows.Count counts only the rows on the displayed page. "Multiple" therefore means
            ' more than one row on page 0.
            If grdInquiry.Rows.Count = 0 Then
                log.Debug("No " & searchType & " records found")
                DisplaySearchMessage(lblInquirySearchMsg, SearchResults.None)
                grdInquiry.SelectedIndex = -1
            ElseIf grdInquiry.Rows.Count = 1 Then
                log.Debug("One " & searchType & " record found")
                DisplaySearchMessage(lblInquirySearchMsg, SearchResults.One)
                grdInquiry.SelectedIndex = 0
                'only one record found in search, automatically select record
                'and populate controls below
                log.Debug("Auto-selecting " & searchType & " record found")
                ' If loading the row throws, the exception comes back here, and the Catch shows
                ' the error message.
                ProcessInquiryRowSelection(grdInquiry.SelectedRow)
            Else
                log.Debug("Multiple " & searchType & " records found")
                DisplaySearchMessage(lblInquirySearchMsg, SearchResults.Multiple)
                grdInquiry.SelectedIndex = -1
            End If
        Catch ex As Exception
            log.Error("RTS.ProcessInquirySearch", ex)
            DisplaySearchMessage(lblInquirySearchMsg, SearchResults.Other, "An ERROR occurred while searching for records")
        Finally
            If Not Session("InquiryNewSearch") Is Nothing Then
                Session("InquiryNewSearch") = False
            End If
        End Try
    End Sub

    Private Sub btnInquirySearch_Click(sender As Object, e As System.EventArgs) Handles btnInquirySearch.Click
        ProcessInquirySearch()
    End Sub

    ''' <summary>
    ''' After a sort, restores the page index saved by the last paging. If no paging has happened
    ''' yet, the entry is Nothing and CInt(Nothing) gives page 0.
    ''' </summary>
    Private Sub odsInquiry_Selected(sender As Object, e As System.Web.UI.WebControls.ObjectDataSourceStatusEventArgs) Handles odsInquiry.Selected
        ' InquirySorting is only set by the paging and sorting handlers. Before either has run,
        ' this does nothing.
        If Not Session("InquirySorting") Is Nothing Then
            If CBool(Session("InquirySorting")) Then
                ' Example: the user pages to index 3 (InquiryPage 3) and then sorts; the grid is
                ' put back on page 3 after the sorted select.
                grdInquiry.PageIndex = CInt(Session("InquiryPage"))
            End If
        End If
    End Sub

    Private Sub odsInquiry_Selecting(sender As Object, e As System.Web.UI.WebControls.ObjectDataSourceSelectingEventArgs) Handles odsInquiry.Selecting
        ' Acts only after a paging event (InquirySorting False). In that case, a new search forces
        ' the first row, and the start row actually used is stored in InquiryRowIndex.
        If Not Session("InquirySorting") Is Nothing Then
            If Not Session("InquirySorting") Then
                If Not Session("InquiryNewSearch") Is Nothing Then
                    If CBool(Session("InquiryNewSearch")) Then
                        'a new search starts on the first page
                        e.Arguments.StartRowIndex = 0
                    End If
                End If

                Session("InquiryRowIndex") = e.Arguments.StartRowIndex
            End If
        End If
    End Sub

    Private Sub grdInquiry_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdInquiry.PageIndexChanging
        log.Debug("RTS Page/Inquiry - grdInquiry.PageIndexChanging")

        ' Paging clears the sort flag so that odsInquiry_Selected stops restoring a page and
        ' odsInquiry_Selecting records the row index again.
        Session("InquirySorting") = False
        Session("InquiryPage") = e.NewPageIndex
        ' The selection is cleared because a row index from the old page would point at a
        ' different record on the new page.
        grdInquiry.SelectedIndex = -1
    End Sub

    Private Sub grdInquiry_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdInquiry.RowCommand
        Try
            log.Debug("RTS Page/Inquiry - grdInquiry.RowCommand")

            If e.CommandName = "Select" Then
                log.Debug("Selecting Inquiry record in grid")

                ' CommandArgument holds the row's index within the current page, which matches
                ' grdInquiry.Rows.
                Dim rowIndex As Integer = Convert.ToInt32(e.CommandArgument)
                'load selected record's data into controls below
                ProcessInquiryRowSelection(grdInquiry.Rows(rowIndex))
            End If
        Catch ex As Exception
            log.Error("RTS.grdInquiry_RowCommand", ex)
        End Try
    End Sub

    Private Sub grdInquiry_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdInquiry.Sorting
        log.Debug("RTS Page/Inquiry - grdInquiry.Sorting")

        ' Stays True until the next page change, so every later select, including a new search,
        ' goes through the page restore in odsInquiry_Selected.
        Session("InquirySorting") = True
    End Sub

    ''' <summary>
    ''' Reads the transaction number from the second cell and loads it with FindInquiryTransaction.
    ''' Exceptions are logged and rethrown so the caller's handler also sees them.
    ''' </summary>
    Private Sub ProcessInquiryRowSelection(gridViewRow As GridViewRow)
        Try
            log.Debug("Loading selected Inquiry record")

            Dim transNum As Integer = 0
            ' Cell text is used as rendered. Text that is not numeric after the optional prefix
            ' makes Convert.ToInt32 throw.
            Dim searchRow As String = gridViewRow.Cells(1).Text.Trim

            'if SearchRow contains "RTS", get only numeric portion
            If searchRow.StartsWith("RTS") Then
                ' Example: "RTS1045" drops its first three characters and gives 1045, while "1045"
                ' is converted as is.
                transNum = Convert.ToInt32(gridViewRow.Cells(1).Text.Trim.Substring(3))
            Else
                transNum = Convert.ToInt32(searchRow)
            End If

            If FindInquiryTransaction(transNum) Then
                log.Debug("Selected Inquiry record loaded")
            Else
                DisplaySearchMessage(lblInquirySearchMsg, SearchResults.Other, "A possible ERROR occurred while loading record")
            End If
        Catch ex As Exception
            log.Error("RTS.ProcessInquiryRowSelection", ex)
            Throw
        End Try
    End Sub

#End Region

End Class
