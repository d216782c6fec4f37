Imports System
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports AlvoTor
Imports System.IO
Imports System.Drawing

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region " Private Methods & Functions "

#Region " Global Shipping Methods & Functions "
    Private Sub ShowCertifiedMailOptions(ByVal how As Boolean)
        'Show Certified Post options when not printing 
        'Mailing Labels & and USPS certified forms set up in config file and
        'Adding Certified Mail or Return Receipt
        If how And Session("Config").USPSCertifiedForms Then
            'Check both forms are set up, otherwise just show one
            If Session("Config").USPSCertifiedFormsLCD811Form And Session("Config").USPSCertifiedFormsCEL43Form Then
                'If they want Return Receipt Request option then 
                'default to LCD811 form - NO use having both since both have to be printed 
                'to complete Certified Mail & Return Receipt Request.
                If chkReturnReceipt.Checked Then
                    'Default to use LCD811 form and option for Use CEL43 form 
                    rbUseLCD811.Visible = True
                    ' With both forms set up and Return Receipt checked, only LCD811 is offered
                    ' and it is preselected. The CEL43 controls are hidden and unchecked.
                    rbUseLCD811.Checked = True
                    lblUseLCD811.Visible = True
                    rbUseCEL43.Visible = False
                    rbUseCEL43.Checked = False
                    chkUseCEL43B.Visible = False
                    chkUseCEL43B.Checked = False
                    lblUseCEL43.Visible = False
                    btnPrintCertForm.Visible = True
                Else
                    'Default to show both options
                    rbUseLCD811.Visible = True
                    rbUseLCD811.Checked = True
                    lblUseLCD811.Visible = True
                    rbUseCEL43.Visible = True
                    rbUseCEL43.Checked = False
                    chkUseCEL43B.Visible = True
                    chkUseCEL43B.Checked = False
                    lblUseCEL43.Visible = True
                    btnPrintCertForm.Visible = True
                End If
            ElseIf Session("Config").USPSCertifiedFormsLCD811Form Then
                'Default to LCD811 form
                rbUseLCD811.Visible = True
                rbUseLCD811.Checked = True
                lblUseLCD811.Visible = True
                rbUseCEL43.Checked = False
                rbUseCEL43.Visible = False
                chkUseCEL43B.Visible = False
                lblUseCEL43.Visible = False
                btnPrintCertForm.Visible = True
            ElseIf Session("Config").USPSCertifiedFormsCEL43Form Then
                'Default to CEL43 form
                If chkReturnReceipt.Checked Then
                    'Cannot combine both CEL43 and LCD811 so don't give 
                    'them the opportunity for RR to pick up
                    rbUseLCD811.Checked = False
                    ' With only CEL43 set up, Return Receipt cannot be combined with it, so every
                    ' form option and the print button are hidden.
                    rbUseLCD811.Visible = False
                    lblUseLCD811.Visible = False
                    rbUseCEL43.Checked = False
                    rbUseCEL43.Visible = False
                    chkUseCEL43B.Visible = False
                    lblUseCEL43.Visible = False
                    btnPrintCertForm.Visible = False
                Else
                    'Default to CEL43 form - but STILL give them LCD811 form option
                    rbUseCEL43.Visible = True
                    ' CEL43 starts checked, and CEL43B starts unchecked.
                    rbUseCEL43.Checked = True
                    chkUseCEL43B.Visible = True
                    chkUseCEL43B.Checked = False
                    lblUseCEL43.Visible = True
                    rbUseLCD811.Checked = False
                    rbUseLCD811.Visible = False
                    lblUseLCD811.Visible = False
                    btnPrintCertForm.Visible = True
                End If
            Else
                'No USPS form - don't know how we got here but...
                rbUseLCD811.Checked = False
                rbUseLCD811.Visible = False
                lblUseLCD811.Visible = False
                rbUseCEL43.Checked = False
                rbUseCEL43.Visible = False
                chkUseCEL43B.Visible = False
                lblUseCEL43.Visible = False
                btnPrintCertForm.Visible = False
            End If
        Else
            'Do not show Certified Post/PS Forms options
            rbUseLCD811.Checked = False
            rbUseLCD811.Visible = False
            lblUseLCD811.Visible = False
            rbUseCEL43.Checked = False
            rbUseCEL43.Visible = False
            'NO such THING as CEL43B - that's why this button is different
            chkUseCEL43B.Visible = False
            lblUseCEL43.Visible = False
            btnPrintCertForm.Visible = False
        End If
    End Sub
    Private Function GetCertifiedFee() As Decimal
        'Get USPS Certified fee amount
        Try
            ' A failed lookup is logged and returns 0, so callers see a zero fee rather than an
            ' error. The two fee functions below behave the same way.
            Return CCarrier.GetUSPSCertifiedMailFee(_uspsXMLRateFilesDirectory)
        Catch ex As Exception
            log.Error("RTS.GetCertifiedFee", ex)
            Return 0
        End Try
    End Function
    Private Function GetReturnReceiptFee(ByVal elect As Boolean) As Decimal
        'Get USPS Return Receipt fees for both electronic and manual return receipt request 
        Try
            ' elect selects the electronic or the manual return receipt fee.
            Return CCarrier.GetUSPSReturnReceiptFee(_uspsXMLRateFilesDirectory, elect)
        Catch ex As Exception
            log.Error("RTS.GetReturnReceiptFee", ex)
            Return 0
        End Try
    End Function
    Private Function GetRestrictedDeliveryFee() As Decimal
        'Get USPS Restricted Delivery Charge amount
        Try
            Return CCarrier.GetUSPSRestrictedDeliveryFee(_uspsXMLRateFilesDirectory)
        Catch ex As Exception
            log.Error("RTS.GetRestictedDeliveryFee", ex)
            Return 0
        End Try
    End Function
#End Region
#Region " Process Multiple Address Find Methods & Functions "

    Private Sub ProcessFindAddress()
        'Searches for Address record(s) in Address Book and displays the search result(s) 
        Try
            SetSearchCookieValue(SearchType.ShipToAddress, ddlAddressSearchBy, ddlAddressMatchBy)

            If txtFindAddress.Text.Trim() = String.Empty Then
                log.Debug("Address search criteria not entered")

                DisplaySearchMessage(lblAddressSearchMsg, SearchResults.NoCriteria)

                ShowAddressSearchResults(False)
            Else
                log.Debug("Attempting to search for Address record(s)")

                'Bind the datasource to the returned results in the grid
                If grdAddressSearchResults.DataSourceID = String.Empty Then
                    log.Debug("Setting Address search results grid datasource")
                    grdAddressSearchResults.DataSourceID = "odsAddress"
                End If

                ' The flag must be True before DataBind, because odsAddress_Selecting reads it to
                ' restart the grid at row 0 for a new search. The Finally block sets it back to
                ' False.
                Session("AddressNewSearch") = True

                'Search for Address record(s) based on search criteria entered
                log.Debug("Executing Address search")
                grdAddressSearchResults.DataBind()

                ' Rows.Count counts only the rows bound on the current grid page.
                If grdAddressSearchResults.Rows.Count = 0 Then
                    log.Debug("No Address records found")

                    DisplaySearchMessage(lblAddressSearchMsg, SearchResults.None)

                    ShowAddressSearchResults(True)
                ElseIf grdAddressSearchResults.Rows.Count = 1 Then
                    log.Debug("One Address record found")

                    DisplaySearchMessage(lblAddressSearchMsg, SearchResults.One)

                    'Set 1st Address record as selected row, even though there's only one...
                    grdAddressSearchResults.SelectedIndex = 0

                    log.Debug("Auto-selecting Address record found")

                    ProcessAddressRowSelection(grdAddressSearchResults.SelectedRow)
                Else
                    log.Debug("Multiple Address records found")

                    DisplaySearchMessage(lblAddressSearchMsg, SearchResults.Multiple)

                    'Set no Address record in grid as selected row since multiple
                    'records were returned
                    grdAddressSearchResults.SelectedIndex = -1

                    ShowAddressSearchResults(True)
                End If
            End If

            ' This runs after every search outcome. The ship-to panel shows only when a ship-to
            ' number is present.
            DisplayShipToPanel()
        Catch ex As Exception
            log.Error("RTS.ProcessFindAddress", ex)

            DisplaySearchMessage(lblAddressSearchMsg, SearchResults.Other, "An ERROR occurred while searching for records")

            ShowAddressSearchResults(False)
        Finally
            ' The flag is reset only if the key exists, so an error before it was set does not
            ' create it.
            If Not Session("AddressNewSearch") Is Nothing Then
                Session("AddressNewSearch") = False
            End If
        End Try
    End Sub

    Private Sub ProcessAddressRowSelection(ByVal gridViewRow As GridViewRow,
                                         Optional ByVal fromAddBook As Boolean = False)
        'Given a selected Address row in the search grid, load Address into ship to panel

        Dim res As CheckBox = Nothing

        Try
            log.Debug("Loading selected Address record")
            ' The grid's column order is fixed. Cell 10 must hold a CheckBox as its first control
            ' (the residential flag), and cells 1 to 9 are number, name, three address lines,
            ' city, state, zip and country in that order.
            res = CType(gridViewRow.Cells(10).Controls(0), CheckBox)
            SetShipToResComLabel(res.Checked)

            txtShipToNumber.Text = CleanGridViewText(gridViewRow.Cells(1).Text)
            txtShipToName.Text = CleanGridViewText(gridViewRow.Cells(2).Text)
            txtShipToAdd1.Text = CleanGridViewText(gridViewRow.Cells(3).Text)
            txtShipToAdd2.Text = CleanGridViewText(gridViewRow.Cells(4).Text)
            txtShipToAdd3.Text = CleanGridViewText(gridViewRow.Cells(5).Text)
            txtShipToCity.Text = CleanGridViewText(gridViewRow.Cells(6).Text)
            txtShipToState.Text = CleanGridViewText(gridViewRow.Cells(7).Text)
            txtShipToZipCode.Text = CleanGridViewText(gridViewRow.Cells(8).Text)
            txtShipToCountry.Text = CleanGridViewText(gridViewRow.Cells(9).Text)

            ' The attentions are loaded for the grid's ship-to number before ProcessAddressLoad
            ' recomputes the panel, carriers and rate.
            LoadRTSPageAttention(txtShipToNumber.Text)

            ProcessAddressLoad()

            ' An address selected from the address book skips the repeat lookup by the same
            ' number.
            If Not fromAddBook Then
                'If selected Address search result came from ship to sel, no need
                'to search Address book on same used search number
                If FindAddress(txtShipToNumber.Text, True) Then
                    'User is attempting to find an Address in the Address book
                    'based on the @ Address number on the Address record
                    'previously selected, and an Address book record
                    'was found. Refresh update panel to reflect
                    'selected Address record attention(s)
                    'NO need to reload Attention(s) due to the fact that
                    'in FindAddress function, if an Address book record is
                    'found to match the Address record, the attention(s)
                    'on the Address record is REPLACED by the attentions for
                    'the associated Address book record.
                    'What keeps the attention(s) in place also is the fact
                    'that when you select an Address record from the Address
                    'search grid the attention(s) that were on
                    'it are saved and then RELOADED into the attention(s)
                    'drop down list if NO Address book record is found!
                    'This function will be used in many other parts of the
                    'program also!
                    upnlAddBook.Update()
                End If
            End If

            log.Debug("Successfully loaded Address record")
        Catch ex As Exception
            log.Error("RTS.ProcessAddressRowSelection", ex)
            ' The error is rethrown after logging, so the caller decides how to handle it. The
            ' RowCommand handler catches and logs it.
            Throw
        Finally
            ' Only the CheckBox reference found in the grid row is released here.
            If Not res Is Nothing Then
                res.Dispose()
                res = Nothing
            End If
        End Try
    End Sub

    Private Sub ProcessAddressLoad()
        'This should be called for an Address selection to load the Address
        'fields into the RTS page and to do other setup functions as well

        Try
            DisplayShipToPanel() 'Show ship to since address loaded

            ShowEditShipToRecordButton()

            ' The international check and the carrier reload come before GetRate, so the rate is
            ' taken against the current carrier list.
            CheckForIntlShipment()

            ReloadAvailableCarriers()

            'Get rate on page load
            GetRate()

            ' Client script text is kept in a hidden field and travels with the response.
            hdnAddress.Value = "CollapseAddressSearch();CancelAddNewShipTo(false);"
        Catch ex As Exception
            log.Error("RTS.ProcessAddressLoad", ex)
        End Try
    End Sub

    Private Sub btnAddressSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddressSearch.Click
        'Process the Address record search button click
        log.Debug("RTS Page - btnAddressSearch.Click")
        ProcessFindAddress()
    End Sub

    Private Sub grdAddressSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdAddressSearchResults.PageIndexChanging
        'Called when user changes page of records with the grid
        log.Debug("RTS Page - grdAddressSearchResults.PageIndexChanging")
        ' Paging clears the sorting flag and stores the new page index. odsAddress_Selected
        ' restores that index only after a sort.
        Session("AddressSorting") = False
        Session("AddressPage") = e.NewPageIndex
    End Sub

    Private Sub grdAddressSearchResults_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdAddressSearchResults.RowCommand
        'Called when a button is clicked within the search results grid
        Dim rowIndex As Integer

        Try
            log.Debug("RTS Page - grdAddressSearchResults.RowCommand")

            If e.CommandName = "Select" Then 'View command
                log.Debug("Selecting Address record in grid")

                rowIndex = Convert.ToInt32(e.CommandArgument)

                ProcessAddressRowSelection(grdAddressSearchResults.Rows(rowIndex))
            End If
        Catch ex As Exception
            log.Error("RTS.grdAddressSearchResults_RowCommand", ex)
        End Try
    End Sub

    Private Sub grdAddressSearchResults_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdAddressSearchResults.Sorting
        'Called when user sorts a column in the grid
        log.Debug("RTS Page - grdAddressSearchResults.Sorting")
        ' This tells odsAddress_Selecting not to reset the start row, and tells
        ' odsAddress_Selected to restore the saved page index.
        Session("AddressSorting") = True
    End Sub

    Private Sub odsAddress_Selected(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceStatusEventArgs) Handles odsAddress.Selected
        'Called ON the Address ObjectDataSource (ODS) control object when retrieving records
        'Resets the index of the first row to be displayed in grid back to original value
        If Not (Session("AddressSorting") Is Nothing) Then
            If CType(Session("AddressSorting"), Boolean) Then
                ' If AddressPage was never stored, CType(Nothing, Integer) gives 0, so the grid
                ' returns to the first page.
                grdAddressSearchResults.PageIndex = CType(Session("AddressPage"), Integer)
            End If
        End If
    End Sub
    Private Sub odsAddress_Selecting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceSelectingEventArgs) Handles odsAddress.Selecting
        'Called just BEFORE the Address ObjectDataSource (ODS) control object
        'retrieves records. Resets the index of the first row to be displayed in grid
        Session("AddressSearch") = "Address"

        If Not (Session("AddressSorting") Is Nothing) Then
            ' Only paging and new searches reach here, not sorting. A new search forces the start
            ' row to 0, and the start row used is always saved in AddressRowIndex.
            If CType(Not (Session("AddressSorting")), Boolean) Then
                If Not (Session("AddressNewSearch") Is Nothing) Then
                    If CType(Session("AddressNewSearch"), Boolean) Then
                        e.Arguments.StartRowIndex = 0
                    End If
                End If
                Session("AddressRowIndex") = e.Arguments.StartRowIndex
            End If
        End If
    End Sub

#End Region

#Region " Display Methods & Functions "

    Private Sub DisplayShipToPanel()
        'Given that there is a ship to address, then show ship to panel
        Try
            If txtShipToNumber.Text.Trim() = String.Empty Then
                ShowShipToPanel(False)
            Else
                ShowShipToPanel(True)
            End If
        Catch ex As Exception
            log.Error("RTS.DisplayShipToPanel", ex)
        End Try
    End Sub

#Region " Panel Show/Hide Methods & Functions "

    Private Sub ShowShipToPanel(ByVal how As Boolean)
        'Show/hide ship to panel and set collapse/expand GIF
        Try
            If how Then
                log.Debug("Show Ship To Section")

                ' The hidden field and the inline style are set together so both hold the same
                ' display value.
                hdnPnlShipToState.Value = "block"
                pnlShipTo.Style.Add("display", "block")
            Else
                log.Debug("Hide Ship To Section")

                hdnPnlShipToState.Value = "none"
                pnlShipTo.Style.Add("display", "none")
            End If
        Catch ex As Exception
            log.Error("RTS.ShowShipToPanel", ex)
        End Try
    End Sub

    Private Sub ShowAddressSearchResults(ByVal how As Boolean)
        'Show/hide Address search results panel and set collapse/expand GIF
        Try
            If how Then
                log.Debug("Show Address Search Results Section")

                hdnPnlAddressSearchResultsState.Value = "block"
                pnlAddressSearchResults.Style.Add("display", "block")
            Else
                log.Debug("Hide Address Search Results Section")

                hdnPnlAddressSearchResultsState.Value = "none"
                pnlAddressSearchResults.Style.Add("display", "none")
            End If
        Catch ex As Exception
            log.Error("RTS.ShowAddressSearchResults", ex)
        End Try
    End Sub

#End Region

#Region " Address Display Methods & Functions "
    Private Sub LoadRTSPageAttention(ByVal shipToNumber As String)
        'Load Attention(s) for the Address object
        Dim addBook As CAddressBook = Nothing,
            attnName As String = String.Empty,
            availUser As String = String.Empty

        Try
            log.Debug("Retrieving Address record Attention(s)")

            'The Address record is not associated with an Address book record so just load the attention(s)
            addBook = New CAddressBook(_connectionFilePath)
            addBook.LoadAddBookAttention(shipToNumber, attnName, availUser)

            'Set whether private or not
            SetPrivateAddressLabel(availUser)

            'Load ALL attention(s) into dropdown list
            LoadAttentionIntoDropDown(ddlShipToAttention, addBook.AttnDetail)

            If attnName = String.Empty Then
                log.Debug("Attention not set for Address record")

                'No attention set for Address record OR you
                'have the default no attention value in the
                'attention(s) dropdown list - so select it
                ddlShipToAttention.SelectedIndex = 0
            Else
                log.Debug("Selecting Attention for Address record")

                'Select the proper item in the Attention drop down list
                SetDropDownListSelectedItemByText(ddlShipToAttention, attnName)
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, so the dropdown may keep a partial or earlier list.
            log.Error("RTS.LoadRTSPageAttention", ex)
        End Try
    End Sub
    Private Sub LoadRTSPageAttention(ByRef addBook As CAddressBook)
        'Load Attention(s) for the Address object
        Try
            'Set whether private or not
            SetPrivateAddressLabel(addBook.ShipTo_AvailableToName)

            'Load ALL attention(s) into dropdown list
            LoadAttentionIntoDropDown(ddlShipToAttention, addBook.AttnDetail)

            ' This overload reads the attention name and the available user directly from an
            ' already loaded address book object.
            If addBook.ShipTo_AttentionName = String.Empty Then
                log.Debug("Attention not set for Address record")

                'No attention set for Address record OR you
                'have the default no attention value in the
                'attention(s) dropdown list - so select it
                ddlShipToAttention.SelectedIndex = 0
            Else
                log.Debug("Selecting Attention for Address record")

                'Select the proper item in the Attention drop down list
                SetDropDownListSelectedItemByText(ddlShipToAttention, addBook.ShipTo_AttentionName)
            End If
        Catch ex As Exception
            log.Error("RTS.LoadRTSPageAttention", ex)
        End Try
    End Sub
    Private Sub HideNewShipToLabels()
        'Hide all new ship to error labels
        Try
            lblNewShipToAddressMsg.Style("display") = "none"
            lblNewShipToNumMsg.Style("display") = "none"
            lblNewShipToAttnMsg.Style("display") = "none"
            lblNewShipToGlobalEmailMsg.Style("display") = "none"
            lblNewShipToInvalidState.Style("display") = "none"
            lblNewShipToInvalidZip.Style("display") = "none"
        Catch ex As Exception
            log.Error("RTS.HideNewShipToLabels", ex)
        End Try
    End Sub

    Private Sub SetPrivateAddressLabel(ByVal availUser As String)
        'Given the Available user Name on an Address object, set the Address private label.
        'If the address is NOT associated with an Address book record then the availUser
        'value should be an empty string or "g2public". If found in a particular Address
        'book file, then the availUser would be the Name of the Address book file.
        Try
            ' The hidden field is set before the check, so it keeps the value even if the label
            ' update fails.
            hdnAddressAvailUser.Value = availUser

            'If not admin and you have a private Address book AND 
            'Address available to a specific user and not all
            If Session("User") <> "ADMIN" And Not (availUser.Trim() = String.Empty _
                                 Or availUser.Trim().ToUpper() = "G2PUBLIC") Then
                lblPrivateAddress.Text = "[ Private Address Book ]"
            Else
                lblPrivateAddress.Text = String.Empty
            End If
        Catch ex As Exception
            log.Error("RTS.SetPrivateAddressLabel", ex)
        End Try
    End Sub

    Private Sub SetShipToResComLabel(ByVal res As Boolean)
        'Set the ship to ResCom label
        Try
            log.Debug("Setting Address record residential/commercial indicator label")

            If res Then
                lblShipToResCom.Text = "** Residential Address **"
            Else
                lblShipToResCom.Text = "** Commercial Address **"
            End If
        Catch ex As Exception
            log.Error("RTS.SetShipToResComLabel", ex)
        End Try
    End Sub

    Private Function IsShipToResidentialAddress() As Boolean
        'Returns true if ship to address is residential, false if commercial.
        Try
            ' Addresses entered on the fly use the checkbox. Loaded addresses use the label set
            ' during row selection.
            If CheckForNewAddressOnTheFly() Then
                IsShipToResidentialAddress = chkNewShipToRes.Checked
            Else
                ' This depends on the label text set in SetShipToResComLabel. "** Residential
                ' Address **" contains "Res" and "** Commercial Address **" does not, so changing
                ' either text changes the result here.
                IsShipToResidentialAddress = lblShipToResCom.Text.Contains("Res")
            End If

            If IsShipToResidentialAddress Then
                log.Debug("ShipTo Residential Address")
            Else
                log.Debug("ShipTo Commercial Address")
            End If
        Catch ex As Exception
            log.Error("RTS.IsShipToResidentialAddress", ex)
            Return False
        End Try
    End Function

    Private Function GetShipToCountry() As String
        'Get ship to address country
        Try
            If CheckForNewAddressOnTheFly() Then
                ' If no country is selected, SelectedItem is Nothing, the error is logged and an
                ' empty string is returned.
                Return ddlNewShipToCountries.SelectedItem.Text
            Else
                Return txtShipToCountry.Text.Trim()
            End If
        Catch ex As Exception
            log.Error("RTS.GetShipToCountry", ex)
            Return String.Empty
        End Try
    End Function

    Private Function CheckAddressValidated(ByVal type As ValidationType) As Boolean
        'Returns TRUE if a user has either:
        'OPTION 1: Searched for a ship to address number and ship to address
        '   number FOUND a matching customer record in the database
        'Regardless of an address number existing or not a user has:
        'OPTION 2: Entered data into the new ship to address fields and the
        '   entered address has been validated to the best of our capabilities -
        '   never 100% assurance (with user acknowledgment of invalid address
        '   entered.)
        'Will return value of FALSE if:
        'A user has not done or failed at either option.
        Try
            Dim ship As String

            If type = ValidationType.OnTheFly Then
                ship = hdnNewShipToAddValidation.Value

                ' CType on an enum gives its numeric value as a string, so the hidden field must
                ' hold the number (for example "2"), not the member name. Either Processed or Ack
                ' counts as validated.
                If ship = CType(AddShipToCommands.Processed, String) OrElse ship = CType(AddShipToCommands.Ack, String) Then
                    CheckAddressValidated = True
                Else
                    CheckAddressValidated = False
                End If
            Else
                ship = hdnAddValidation.Value

                If ship = CType(AddShipToCommands.Processed, String) OrElse ship = CType(AddShipToCommands.Ack, String) Then
                    CheckAddressValidated = True
                Else
                    CheckAddressValidated = False
                End If
            End If
        Catch ex As Exception
            log.Error("RTS.CheckNewAddressValidated", ex)
            Return False
        End Try
    End Function

    Private Function IsIntlShipmentToCanada() As Boolean
        'Attempts to determine if an international shipment is to Canada.
        Try
            If IsInternationalShipment() Then
                'Canada
                If CheckForNewAddressOnTheFly() Then
                    ' The first two characters are upper-cased before comparing, so "Canada"
                    ' matches "CA". A country text shorter than two characters throws, and the
                    ' function then returns False.
                    If ddlNewShipToCountries.SelectedItem.Text.ToUpper().Substring(0, 2) = "CA" Then
                        IsIntlShipmentToCanada = True
                    End If
                Else
                    If txtShipToCountry.Text.ToUpper().Substring(0, 2) = "CA" Then
                        IsIntlShipmentToCanada = True
                    End If
                End If
            End If

            Return IsIntlShipmentToCanada
        Catch ex As Exception
            log.Error("RTS.IsIntlShipmentToCanada", ex)
        End Try
    End Function

    Private Function ShippingToPR() As Boolean
        'Returns TRUE if shipping to PR
        Try
            If CheckForNewAddressOnTheFly() Then
                ' Unlike the Canada check, this comparison is case-sensitive. The new-address path
                ' has no length guard, so a short entry throws and the function returns False.
                Return (ddlNewShipToCountries.SelectedItem.Text.Trim.Substring(0, 2) = "PR")
            Else
                ' An empty loaded country returns False instead of throwing in Substring.
                If Not txtShipToCountry.Text.Trim() = String.Empty Then
                    Return (txtShipToCountry.Text.Trim().Substring(0, 2) = "PR")
                End If
            End If

            Return False
        Catch ex As Exception
            log.Error("RTS.ShippingToPR", ex)
            Return False
        End Try
    End Function
#End Region
#End Region

#End Region

#Region " Control Event Handlers "

#Region " Address SelectionPanel Event Handlers "

    Private Sub ddlNewShipToCountries_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlNewShipToCountries.SelectedIndexChanged
        'Set zip format and phone number fields as appropriate
        SetAddNewShipToForSelectedCountry()
    End Sub

    Private Sub btnValidateShipToNum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnValidateShipToNum.Click
        log.Debug("RTS Page - btnValidateShipToNum.Click")
        CheckShipToNumber(txtNewShipToNumber, txtNewShipToName, False)
    End Sub
#End Region

#End Region

#Region " New Sel Pnls. Record Method & Functions "

    Private Sub SetAddNewShipToForSelectedCountry()
        'Set address for new ship to country
        Try
            DisplayNewShipToZipCodeFormat() 'Set zip code format for new ship to
            DisplayNewShipToUSPhoneFormat() 'Based on ship to country

            ' The steps run in order: zip format, phone formats, required fields, international
            ' check, carrier reload, then the rate last for the newly chosen country.
            SetNewShipToRequiredFields() 'If US, then require state/prov also           

            CheckForIntlShipment() 'INTL shipment canada, checking account numbers, reset 

            ReloadAvailableCarriers() 'Reload Available Carriers, based on value of ddlNewShipToCountries.SelectedItem.Text

            GetRate() 'Get rate based on change in ship to country value
        Catch ex As Exception
            log.Error("RTS.SetAddNewShipToForSelectedCountry", ex)
        End Try
    End Sub

    Private Sub DisplayNewShipToZipCodeFormat()
        'Display zip code format required on the new ship to creation panel  
        Try
            lblNewShipToZipFormat.Text = "Format: " + CAddressBook.GetCountryZIPCodeFormat( _
                                                        ddlNewShipToCountries.SelectedItem.Text)
        Catch ex As Exception
            log.Error("RTS.DisplayNewShipToZipCodeFormat", ex)
            ' On failure the label still shows a readable value instead of a stale format.
            lblNewShipToZipFormat.Text = "Format: Not Available"
        End Try
    End Sub

    Private Sub DisplayNewShipToUSPhoneFormat()
        'Display phone and fax number formats if US
        Try
            ' The text is neither trimmed nor upper-cased, so only an exact leading "US" shows the
            ' phone formats. Text shorter than two characters throws and leaves the labels as they
            ' were.
            If ddlNewShipToCountries.SelectedItem.Text.Substring(0, 2) = "US" Then
                lblNewShipToPhoneFormat.Style("display") = "inline"
                lblNewShipToFaxFormat.Style("display") = "inline"

                lblNewShipToAttnPhoneFormat.Style("display") = "inline"
                lblNewShipToAttnFaxFormat.Style("display") = "inline"
            Else
                lblNewShipToPhoneFormat.Style("display") = "none"
                lblNewShipToFaxFormat.Style("display") = "none"

                lblNewShipToAttnPhoneFormat.Style("display") = "none"
                lblNewShipToAttnFaxFormat.Style("display") = "none"
            End If
        Catch ex As Exception
            log.Error("RTS.DisplayNewShipToUSPhoneFormat", ex)
        End Try
    End Sub

#End Region

End Class
