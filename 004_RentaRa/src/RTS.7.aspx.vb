Imports Microsoft.VisualBasic
Imports System
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports AlvoTor
Imports System.Text
Imports System.Collections.Generic
Imports System.Reflection.FieldInfo
Imports System.Web.Script.Serialization
Imports EllaNex

Partial Public Class _Default
    Inherits System.Web.UI.Page

#Region "Inquiry Form Related Functions, Subroutines, Events"

    ''' <summary>
    ''' Fills the inquiry detail fields for transId. Returns False when the transaction is not found
    ''' or any step throws.
    ''' </summary>
    Private Function FindInquiryTransaction(ByVal transId As Integer) As Boolean

        Dim tran As CTransaction = Nothing

        Try

            tran = New CTransaction(_connectionFilePath)

            ' The search type decides which stored fields feed the RTS Id and dates, and whether a
            ' reprint is offered.
            Dim rts As Boolean = RTSInquirySearch()

            If tran.FindTransaction(transId, rts) Then

                With tran

                    ' RTS ID
                    If rts Then
                        ' search criteria is RTS...use "RTS" + Main_ID
                        txtInqRTSId.Text = "RTS" & .Main_ID.ToString
                    Else
                        ' search criteria is Tracking...user value stored in Strings_RTSId
                        If .Strings_RTSId.Trim <> String.Empty Then
                            ' A tracking search shows the RTS Id stored with the shipment. A blank
                            ' value shows "n/a".
                            txtInqRTSId.Text = .Strings_RTSId
                        Else ' have no RTS ID
                            txtInqRTSId.Text = "n/a"
                        End If
                    End If

                    ' Date Created
                    If rts Then
                        ' search criteria is RTS...use Main_SystemDateTime
                        txtInqDateCreated.Text = .Main_SystemDateTime
                    Else
                        ' search criteria is Tracking...use Strings_RTSCreateDate
                        If .Strings_RTSCreateDate.Trim <> String.Empty Then
                            ' A blank stored create date shows "n/a" instead of an empty box.
                            txtInqDateCreated.Text = .Strings_RTSCreateDate
                        Else ' have no RTS Create Date
                            txtInqDateCreated.Text = "n/a"
                        End If
                    End If

                    ' Date Processed
                    If rts Then
                        ' search criteria is RTS...not processed yet
                        txtInqDateProcessed.Text = "not processed"
                    Else
                        ' search criteria is Tracking...use Main_SystemDateTime
                        txtInqDateProcessed.Text = .Main_SystemDateTime
                    End If

                    ' Tracking
                    txtInqTracking.Text = .Strings_TrackingNumber

                    ' enable or disable the Get Signature button and Track It button
                    If txtInqTracking.Text.Trim = String.Empty Then
                        ' no tracking so disable buttons
                        EnableInquiryGetSigButton(False)
                        EnableInquiryTrackItButton(False)
                        ' Track It runs on a later postback and reads the carrier number from this
                        ' hidden field. It must be cleared whenever there is no tracking number.
                        hdnInqCarrierNum.Value = String.Empty
                    Else
                        ' turn carrier id into carrier number and then do a switch statement
                        hdnInqCarrierNum.Value = CCarrier.GetCarrierNumber(.Main_CarrierID)

                        ' Only USPS offers a signature. UPS, FedEx and DHL turn the signature
                        ' button off.
                        Select Case Convert.ToInt32(hdnInqCarrierNum.Value)
                            Case CCarrier.Carrier.USPS
                                EnableInquiryGetSigButton(True)
                            Case CCarrier.Carrier.UPS
                                EnableInquiryGetSigButton(False)
                            Case CCarrier.Carrier.FedEx
                                EnableInquiryGetSigButton(False)
                            Case CCarrier.Carrier.DHL
                                EnableInquiryGetSigButton(False)
                        End Select

                        ' Track It is enabled whenever a tracking number exists, whatever the
                        ' carrier number.
                        EnableInquiryTrackItButton(True)
                    End If

                    ' Service Requested
                    If .Comment10.Trim <> String.Empty Then
                        ' A Comment10 containing "Default Car/Class" means no service was chosen,
                        ' so "Not Selected" is shown. LoadInquiryReprintSessionVars applies the
                        ' same rule, and the two must stay in step.
                        If .Comment10.Trim.Contains("Default Car/Class") Then
                            txtInqService.Text = "Not Selected"
                        Else
                            txtInqService.Text = .ClassName
                        End If
                    Else
                        txtInqService.Text = .ClassName
                    End If

                    ' Ship To
                    Dim shipTo As New StringBuilder
                    ' Name, Address1 and Country are always written, even when empty. Attention
                    ' and Address2/3 are skipped when blank after trimming.
                    shipTo.AppendLine(.ShipTo_Name)
                    ' only show attention is it's populated
                    If .ShipTo_AttentionName.Trim <> String.Empty Then
                        ' add attention if populated
                        shipTo.AppendLine(.ShipTo_AttentionName)
                    End If
                    shipTo.AppendLine(.ShipTo_Address1)
                    ' only show address 2 if populated
                    If .ShipTo_Address2.Trim <> String.Empty Then
                        shipTo.AppendLine(.ShipTo_Address2)
                    End If
                    ' only show address 3 if populated
                    If .ShipTo_Address3.Trim <> String.Empty Then
                        shipTo.AppendLine(.ShipTo_Address3)
                    End If
                    ' format city/state
                    If .ShipTo_City.Trim <> String.Empty And .ShipTo_State.Trim <> String.Empty Then
                        shipTo.Append(.ShipTo_City)
                        shipTo.Append(", ")
                        shipTo.AppendLine(.ShipTo_State)
                    ' With a city but no state, no line break is added here, so the country text
                    ' follows directly on the same line.
                    ElseIf .ShipTo_City.Trim <> String.Empty And .ShipTo_State.Trim = String.Empty Then
                        ' probably international
                        shipTo.Append(.ShipTo_City)
                    ' State alone takes its own line with no leading comma.
                    ElseIf .ShipTo_State.Trim <> String.Empty Then
                        shipTo.AppendLine(.ShipTo_State)
                    End If
                    shipTo.AppendLine(.ShipTo_Country)
                    ' set the text box
                    txtInqShipTo.Text = shipTo.ToString

                    ' Total Pieces
                    txtInqTotalPieces.Text = .Main_NumberOfPieces

                    ' Total Weight
                    Dim uom As String = "ozs"
                    ' Only exactly 1 ounce uses the singular: 1 gives "1 oz", 16 gives "16 ozs", 0
                    ' gives "0 ozs".
                    If .Main_Ounces = 1 Then
                        uom = "oz"
                    End If
                    txtInqTotWt.Text = String.Format("{0} {1}", .Main_Ounces, uom)

                    ' Total Charges
                    txtInqTotCharges.Text = FormatNumber(.Main_TotalCharge, 2)

                End With

                ' only enable if Rts Id search method
                If rts Then
                    ' Reprint values are stored in session only for an RTS Id search, before the
                    ' reprint button is enabled.
                    LoadInquiryReprintSessionVars(tran)
                    EnableInquiryReprintFormButton(True)
                End If

                Return True

            Else
                ' tran does not exist
                Return False
            End If


        Catch ex As Exception
            ' Any exception, including a failed carrier number conversion, ends up here. Fields
            ' already set before the failure keep their values.
            log.Error("RTS.FindInquiryTransaction", ex)
            Return False
        End Try


    End Function

    Private Function RTSInquirySearch() As Boolean

        ' Index 0 is the RTS Id search. Every other index is treated as a tracking search.
        If ddlInquirySearchType.SelectedIndex = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub btnInquiryGetSignature_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInquiryGetSignature.Click

        ' this Get Signature code derived from RentaRa

        If txtInqTracking.Text.Trim <> String.Empty And Session("Config").USPSCertifiedForms Then

            ' The PDF path is built from the configured DUNS value and the trimmed tracking
            ' number, in that order.
            Dim USPSurl As String = String.Format("http://203.0.113.40/USPS_Signatures/{0}/{1}.pdf", Session("Config").USPSCertifiedFormsDUNS, txtInqTracking.Text.Trim)
            Dim openwin As String = String.Format("window.open('{0}');", HttpUtility.JavaScriptStringEncode(USPSurl))
            ' Goes through ScriptManager so the popup also opens when the click arrives as an
            ' asynchronous UpdatePanel postback.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "PopupScript", openwin, True)

        End If
    End Sub

    Private Sub btnInquiryDemoGetSignature_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInquiryDemoGetSignature.Click

        ' Fixed sample path, used regardless of the transaction shown.
        Dim USPSurl As String = "http://203.0.113.40/USPS_signatures/987654321/71066574679000000026.pdf"

        Dim openwin As String = String.Format("window.open('{0}');", USPSurl)
        ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "PopupScript2", openwin, True)

    End Sub

    Private Sub btnInquiryTrackIt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInquiryTrackIt.Click

        Dim TrackingUrl As String = String.Empty

        ' The carrier number comes from hdnInqCarrierNum, which FindInquiryTransaction fills only
        ' when a tracking number was found.
        Select Case Convert.ToInt32(hdnInqCarrierNum.Value)
            Case CCarrier.Carrier.USPS
                TrackingUrl = System.Configuration.ConfigurationManager.AppSettings("USPSTrackingUrl").ToString()
            Case CCarrier.Carrier.UPS
                TrackingUrl = System.Configuration.ConfigurationManager.AppSettings("UPSTrackingUrl").ToString()
            Case CCarrier.Carrier.FedEx
                TrackingUrl = System.Configuration.ConfigurationManager.AppSettings("FedExTrackingUrl").ToString()
            Case CCarrier.Carrier.DHL
                TrackingUrl = System.Configuration.ConfigurationManager.AppSettings("DHLTrackingUrl").ToString()
        End Select


        ' The configured URL takes the trimmed tracking number at its {0} placeholder. A URL
        ' without a placeholder is used unchanged.
        TrackingUrl = String.Format(TrackingUrl, txtInqTracking.Text.Trim)
        ' JavaScriptStringEncode keeps quotes or backslashes in the URL from breaking out of the
        ' single-quoted JavaScript literal.
        Dim openwin As String = String.Format("window.open('{0}');", HttpUtility.JavaScriptStringEncode(TrackingUrl))
        ' Script blocks with the same type and key are emitted only once per request. This key is
        ' shared with the demo signature button.
        ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "PopupScript2", openwin, True)

    End Sub

    ''' <summary>
    ''' Clears the detail fields and the carrier hidden field but leaves the button states alone.
    ''' ResetInquiryPage handles those.
    ''' </summary>
    Private Sub ClearInquiryTransDetail()

        hdnInqCarrierNum.Value = String.Empty
        txtInqRTSId.Text = String.Empty
        txtInqDateCreated.Text = String.Empty
        txtInqDateProcessed.Text = String.Empty
        txtInqTracking.Text = String.Empty
        txtInqService.Text = String.Empty
        txtInqShipTo.Text = String.Empty
        txtInqTotalPieces.Text = String.Empty
        txtInqTotWt.Text = String.Empty
        txtInqTotCharges.Text = String.Empty

    End Sub

    Private Sub ResetInquiryToFromDate()

        ' "d" is the current culture's short date pattern, so both dates show today in the user's
        ' format.
        txtInquiryFromDate.Text = DateTime.Now.ToString("d")
        txtInquiryToDate.Text = DateTime.Now.ToString("d")

    End Sub

    Private Sub btnInquiryReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInquiryReset.Click

        ResetInquiryPage()

    End Sub

    Private Sub ResetInquiryPage()

        ClearInquiryTransDetail()
        ResetInquiryToFromDate()

        ' 2.) Search Criteria starts with "Rts Id" selected
        ddlInquirySearchType.SelectedIndex = 0

        ' 7.) Search Results ( Gridview ) needs to be cleared
        grdInquiry.DataSourceID = String.Empty
        ' With the data source id cleared, DataBind renders the grid with no rows.
        grdInquiry.DataBind()

        ' do not do 6 or 9 because user may be doing a reprint
        EnableInquiryGetSigButton(False)
        EnableInquiryTrackItButton(False)
        EnableInquiryReprintFormButton(False)

        ' 13.) message above gridview needs to be cleared
        lblInquirySearchMsg.Text = String.Empty

        ' 11.) All Trans Checkbox should be unchecked
        '           harcoding to false because ajax toolkit hides a div that contains the chkInquiryAdminAllTrans control
        '               and we need to reset it to its default value of false
        If chkInquiryAdminAllTrans.Visible Then chkInquiryAdminAllTrans.Checked = False

    End Sub

    ''' <summary>
    ''' Enabled and CssClass are always set together, so a disabled button also looks disabled. The
    ''' same pattern holds for Track It and Reprint.
    ''' </summary>
    Private Sub EnableInquiryGetSigButton(ByVal how As Boolean)

        btnInquiryGetSignature.Enabled = how
        If how Then
            btnInquiryGetSignature.CssClass = "InqButton"
        Else
            btnInquiryGetSignature.CssClass = "InqButtonDisabled"
        End If

    End Sub

    Private Sub EnableInquiryTrackItButton(ByVal how As Boolean)

        btnInquiryTrackIt.Enabled = how
        If how Then
            btnInquiryTrackIt.CssClass = "InqButton"
        Else
            btnInquiryTrackIt.CssClass = "InqButtonDisabled"
        End If

    End Sub

    Private Sub EnableInquiryReprintFormButton(ByVal how As Boolean)

        btnInquiryReprint.Enabled = how
        If how Then
            btnInquiryReprint.CssClass = "InqButton"
        Else
            btnInquiryReprint.CssClass = "InqButtonDisabled"
        End If

    End Sub

    Protected Sub ddlInquirySearchType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlInquirySearchType.SelectedIndexChanged

        ' Changing the search type reruns the search with the new criteria.
        ProcessInquirySearch()

    End Sub

    Protected Sub chkInquiryAdminAllTrans_CheckedChanged(sender As Object, e As EventArgs) Handles chkInquiryAdminAllTrans.CheckedChanged

        ' Toggling the all-transactions checkbox reruns the search.
        ProcessInquirySearch()

    End Sub

    Private Sub ShowInquiryAdminAllUsers()

        ' A missing session user compares as an empty string, so the checkbox stays hidden.
        If Session("User") = "ADMIN" Then
            chkInquiryAdminAllTrans.Visible = True
        Else
            chkInquiryAdminAllTrans.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the transaction into session keys prefixed "Inq" for the form reprint. An exception
    ''' is only logged, and keys set before it keep their new values.
    ''' </summary>
    Private Sub LoadInquiryReprintSessionVars(ByVal trans As CTransaction)

        Try

            log.Debug("Loading Session vars on Inquiry page")

            With trans

                Session("InqShipDate") = .Main_ManifestDateTime
                ' The barcode text is "RTS" plus Main_ID, the same value shown in txtInqRTSId for
                ' an RTS search. It is URL-encoded for the query string.
                Session("InqBarcodeURL") = "ImageGenerator.aspx?imgtext=" + Server.UrlEncode("RTS" & .Main_ID)
                Session("InqRTSID") = "RTS" & .Main_ID
                Session("InqAcct1Number") = .Account_Number1
                Session("InqAcct1Name") = .Account_Name1
                Session("InqAcct2Number") = .Account_Number2
                Session("InqAcct2Name") = .Account_Name2
                Session("InqAcct3Number") = .Account_Number3
                Session("InqAcct3Name") = .Account_Name3
                Session("InqShipToAttn") = .ShipTo_AttentionName
                Session("InqShipToName") = .ShipTo_Name
                Session("InqShipToAdd1") = .ShipTo_Address1
                Session("InqShipToAdd2") = .ShipTo_Address2
                Session("InqShipToAdd3") = .ShipTo_Address3
                Session("InqShipToCity") = .ShipTo_City
                Session("InqShipToState") = .ShipTo_State
                Session("InqShipToZIP") = .ShipTo_ZipCode
                If .Comment10.Trim <> String.Empty Then
                    ' Same "Default Car/Class" rule as the Service Requested field on the inquiry
                    ' form.
                    If .Comment10.Trim.Contains("Default Car/Class") Then
                        Session("InqCarrier") = "Not Selected"
                    Else
                        Session("InqCarrier") = .ClassName
                    End If
                Else
                    Session("InqCarrier") = .ClassName
                End If
                Session("InqNotes") = .TransactionNotes
                Session("InqUser") = .Strings_MachineOperator
                Session("InqShipFromName") = .ShipFromCompanyName
                Session("InqShipFromState") = .ShipFromState
                Session("InqShipFromZip") = .ShipFromZIPCode

            End With

        Catch ex As Exception
            log.Error("RTS.LoadInquiryReprintSessionVars", ex)
        End Try

    End Sub

    Private Sub btnInquiryReprint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInquiryReprint.Click

        log.Debug("RTS Page - btnInquiryReprint.Click")

        DisplayRTSForm(True)

    End Sub

#End Region

#Region "Javascript Related Functions"

    ''' <summary>
    ''' Publishes the client and server ids of these controls to page script as two parallel arrays.
    ''' </summary>
    Private Sub RegisterCtrlsForJavascript()

        Try

            ' The order of this list sets the index of each control in both client arrays.
            ' Reordering, adding or removing entries shifts every index after that point.
            Dim scriptControls As Control() = New Control() {CollapsiblePanelExtender1, _
                                                     CollapsiblePanelExtender2, _
                                                     CollapsiblePanelExtender3, _
                                                     CollapsiblePanelExtender4, _
                                                     CollapsiblePanelExtender5, _
                                                     CollapsiblePanelExtender6, _
                                                     hdnWtSection, _
                                                     hdnCarSection, _
                                                     txtShipDate, _
                                                     pnlShipmentType, _
                                                     rblShipType, _
                                                     pnlShipmentWeight, _
                                                     txtLbs, _
                                                     txtOzs, _
                                                     upnlAddress, _
                                                     hdnIntl, _
                                                     lblEditShipToDivider, _
                                                     btnEditShipTo, _
                                                     lblAddressSearch, _
                                                     txtFindAddress, _
                                                     btnAddressSearch, _
                                                     ddlAddressSearchBy, _
                                                     ddlAddressMatchBy, _
                                                     lblAddressSearchMsg, _
                                                     pnlAddressSearchResults, _
                                                     hdnPnlAddressSearchResultsState, _
                                                     grdAddressSearchResults, _
                                                     hdnAddress, _
                                                     pnlShipTo, _
                                                     hdnPnlShipToState, _
                                                     hdnEditAddress, _
                                                     ddlShipToAttention, _
                                                     txtShipToCountry, _
                                                     lblPrivateAddress, _
                                                     hdnAddressAvailUser, _
                                                     lblShipToResCom, _
                                                     txtShipToNumber, _
                                                     txtShipToName, _
                                                     txtShipToAdd1, _
                                                     txtShipToAdd2, _
                                                     txtShipToAdd3, _
                                                     txtShipToCity, _
                                                     txtShipToState, _
                                                     txtShipToZipCode, _
                                                     hdnClearAddNew, _
                                                     hdnNewShipToFlag, _
                                                     chkNewShipToPrivate, _
                                                     ddlNewShipToCountries, _
                                                     btnValidateShipToNum, _
                                                     txtNewShipToNumber, _
                                                     txtNewShipToName, _
                                                     txtNewShipToAdd1, _
                                                     txtNewShipToAdd2, _
                                                     txtNewShipToAdd3, _
                                                     txtNewShipToZipCode, _
                                                     btnNewShipToCityStateLookup, _
                                                     txtNewShipToCity, _
                                                     txtNewShipToState, _
                                                     btnNewShipToValidation, _
                                                     txtNewShipToPhone, _
                                                     txtNewShipToPhoneExt, _
                                                     txtNewShipToFax, _
                                                     chkNewShipToRes, _
                                                     txtLblNewShipToAVStatus, _
                                                     hdnNewShipToAddValidation, _
                                                     hdnNewShipToValidationDate, _
                                                     txtNewShipToAttnName, _
                                                     txtNewShipToAttnPhone, _
                                                     txtNewShipToAttnPhoneExt, _
                                                     txtNewShipToAttnFax, _
                                                     txtNewShipToAttnEmail1, _
                                                     ddlNewShipToAttnEmail1Event, _
                                                     txtNewShipToGlobalEmail1Name, _
                                                     txtNewShipToGlobalEmail1, _
                                                     ddlNewShipToGlobalEmail1Event, _
                                                     txtNewShipToGlobalEmail2Name, _
                                                     txtNewShipToGlobalEmail2, _
                                                     ddlNewShipToGlobalEmail2Event, _
                                                     lblNewShipToAddressMsg, _
                                                     lblNewShipToAttnMsg, _
                                                     lblNewShipToGlobalEmailMsg, _
                                                     lblNewShipToNumMsg, _
                                                     lblNewShipToInvalidZip, _
                                                     lblNewShipToInvalidState, _
                                                     pnlCarrierSection, _
                                                     hdnPnlCarrierSectionState, _
                                                     btnLoadCarDDLs, _
                                                     ddlCarriers, _
                                                     ddlClasses, _
                                                     btnBestWay, _
                                                     lblCarMsg, _
                                                     hdnClearCar, _
                                                     imgCalCarrierLogo, _
                                                     lblCalClassName, _
                                                     lblCalEstDelivery, _
                                                     lblCalWeightLimit, _
                                                     lblCalBaseRate, _
                                                     lblCalFuelSurcharge, _
                                                     lblCalTotalCharge, _
                                                     pnlSs, _
                                                     hdnPnlSsState, _
                                                     hdnCertAvailable, _
                                                     txtBaseRate, _
                                                     txtSpecialServices, _
                                                     txtFuelSurcharge, _
                                                     txtTotalRate, _
                                                     hdnSatDelivery, _
                                                     hdnSatPickup, _
                                                     lblAcct1Search, _
                                                     txtFindAcct1, _
                                                     btnAcct1Search, _
                                                     ddlAcct1SearchBy, _
                                                     ddlAcct1MatchBy, _
                                                     lblAcct1SearchMsg, _
                                                     grdAcct1SearchResults, _
                                                     hdnAccount1, _
                                                     txtAcct1Number, _
                                                     txtAcct1Name, _
                                                     hdnSingleAcct, _
                                                     lblAcct2Search, _
                                                     txtFindAcct2, _
                                                     btnAcct2Search, _
                                                     ddlAcct2SearchBy, _
                                                     ddlAcct2MatchBy, _
                                                     lblAcct2SearchMsg, _
                                                     grdAcct2SearchResults, _
                                                     hdnAccount2, _
                                                     txtAcct2Number, _
                                                     txtAcct2Name, _
                                                     lblAcct3Search, _
                                                     txtFindAcct3, _
                                                     btnAcct3Search, _
                                                     ddlAcct3SearchBy, _
                                                     ddlAcct3MatchBy, _
                                                     lblAcct3SearchMsg, _
                                                     grdAcct3SearchResults, _
                                                     hdnAccount3, _
                                                     txtAcct3Number, _
                                                     txtAcct3Name, _
                                                     txtNotes, _
                                                     chkEmailOnDemand, _
                                                     chkResetForm, _
                                                     btnSubmit, _
                                                     hdnSubmit, _
                                                     lblSubmitMessage, _
                                                     lblAddBookSearch, _
                                                     txtFindAddBook, _
                                                     btnAddBookSearch, _
                                                     ddlAddBookSearchBy, _
                                                     ddlAddBookMatchBy, _
                                                     lblAddBookSearchMsg, _
                                                     grdAddBookSearchResults, _
                                                     lblAddBookAttnMsg, _
                                                     btnAddNewAddBook, _
                                                     btnDelete, _
                                                     btnClear, _
                                                     btnValidateAddBookNum, _
                                                     hdnAddBookShipToID, _
                                                     chkAddBookRes, _
                                                     ddlAddBookCountries, _
                                                     txtAddBookNumber, _
                                                     txtAddBookName, _
                                                     txtAddBookAdd1, _
                                                     txtAddBookAdd2, _
                                                     txtAddBookAdd3, _
                                                     txtAddBookCity, _
                                                     txtAddBookState, _
                                                     txtAddBookZipCode, _
                                                     btnAddBookCityStateLookup, _
                                                     ddlAddBookAttn, _
                                                     txtAddBookAttnPhone, _
                                                     txtAddBookAttnPhoneExt, _
                                                     txtAddBookAttnFax, _
                                                     btnValidate, _
                                                     btnAddAttn, _
                                                     txtNewAttnName, _
                                                     txtNewAttnPhone, _
                                                     txtNewAttnPhone, _
                                                     txtNewAttnFax, _
                                                     chkEnableAttnEmail, _
                                                     txtAddBookAttnEmail1, _
                                                     ddlAddBookAttnEmail1Event, _
                                                     chkEnableGlobalEmail, _
                                                     txtGlobalEmail1Name, _
                                                     txtGlobalEmail1, _
                                                     ddlGlobalEmail1Event, _
                                                     txtGlobalEmail2Name, _
                                                     txtGlobalEmail2, _
                                                     ddlGlobalEmail2Event, _
                                                     lblAddBookMsg, _
                                                     btnSaveAddBook, _
                                                     btnCancelAddBook, _
                                                     hdnAVResFlag, _
                                                     hdnRDIResponse, _
                                                     btnAcceptClean, _
                                                     btnAcceptDirty, _
                                                     btnRDIResponse}

            ' Any failure here is only logged, so the page still renders without the client
            ' arrays.
            RenderJSArrayWithCliendIds(scriptControls)


        Catch ex As Exception
            log.Error("RTS.RegisterCtrlsForJavascript", ex)
        End Try

    End Sub

    Private Sub RenderJSArrayWithCliendIds(ByVal ctrl As Control())

        Try

            ' The empty case is skipped because removing the trailing comma from an empty string
            ' would call Remove(-1, 1) and throw.
            If ctrl.Length > 0 Then

                Dim myClientIds As New StringBuilder
                Dim myServerIds As New StringBuilder

                For i As Integer = 0 To ctrl.Length - 1
                    ' ClientID is the rendered id, which may carry naming-container prefixes,
                    ' while ID is the server-side name. Client script can map one to the other by
                    ' index.
                    myClientIds.Append("'" & ctrl(i).ClientID & "',")
                    myServerIds.Append("'" & ctrl(i).ID & "',")
                Next

                ' Remove drops the trailing comma, for example "'a','b'," becomes "'a','b'". The
                ' two arrays are filled in the same loop, so MyClientID(i) and MyServerID(i)
                ' always describe the same control.
                Page.ClientScript.RegisterArrayDeclaration("MyClientID", myClientIds.ToString.Remove(myClientIds.ToString.Length - 1, 1))
                Page.ClientScript.RegisterArrayDeclaration("MyServerID", myServerIds.ToString.Remove(myServerIds.ToString.Length - 1, 1))

                log.Debug("Registered Array Declaration with RTS page controls")

            End If

        Catch ex As Exception
            log.Error("RTS.RenderJSArrayWithCliendIds", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only builds the script. The caller must register it, and HideCtrl must already exist on the
    ''' client.
    ''' </summary>
    Private Function HideDivsScript() As String

        Dim tDivs As New StringBuilder

        tDivs.AppendLine("HideCtrl('divAddBookSearchResults');")
        tDivs.AppendLine("HideCtrl('divAcct1SearchResults');")
        tDivs.AppendLine("HideCtrl('divAcct2SearchResults');")
        tDivs.AppendLine("HideCtrl('divAcct3SearchResults');")

        log.Debug("Created startup Javascript for hiding divs")

        Return tDivs.ToString

    End Function

    ''' <summary>
    ''' Uses the HTML readonly attribute rather than TextBox.ReadOnly. ASP.NET discards the posted
    ''' text of a ReadOnly TextBox, but with the attribute, values that client script writes into
    ''' these boxes still come back on postback.
    ''' </summary>
    Private Sub SetTextBoxReadOnlyAttributes()

        Try

            log.Debug("Applying 'readonly' attributes to RTS controls")

            ' Shipment Section
            txtShipDate.Attributes.Add("readonly", "readonly")

            ' Ship To Section
            txtShipToCountry.Attributes.Add("readonly", "readonly")
            txtShipToNumber.Attributes.Add("readonly", "readonly")
            txtShipToName.Attributes.Add("readonly", "readonly")
            txtShipToAdd1.Attributes.Add("readonly", "readonly")
            txtShipToAdd2.Attributes.Add("readonly", "readonly")
            txtShipToAdd3.Attributes.Add("readonly", "readonly")
            txtShipToCity.Attributes.Add("readonly", "readonly")
            txtShipToState.Attributes.Add("readonly", "readonly")
            txtShipToZipCode.Attributes.Add("readonly", "readonly")

            ' Carrier Section
            txtBaseRate.Attributes.Add("readonly", "readonly")
            txtFuelSurcharge.Attributes.Add("readonly", "readonly")
            txtTotalRate.Attributes.Add("readonly", "readonly")

            ' Account Sections
            txtAcct1Number.Attributes.Add("readonly", "readonly")
            txtAcct1Name.Attributes.Add("readonly", "readonly")
            txtAcct2Number.Attributes.Add("readonly", "readonly")
            txtAcct2Name.Attributes.Add("readonly", "readonly")
            txtAcct3Number.Attributes.Add("readonly", "readonly")
            txtAcct3Name.Attributes.Add("readonly", "readonly")

        Catch ex As Exception
            log.Error("RTS.SetTextBoxReadOnlyAttributes", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Registers a client timer that redirects to Timeout.aspx just before the server session
    ''' expires.
    ''' </summary>
    Private Sub CheckSessionTimeoutScript()

        ' - the way to check for timeout is to add a javascript timer to your RTS.aspx page.
        '   we place a timer on the rts page (the "add new rts" page) 
        '   we could place it on each page, but, the "add new rts" page is the most likely page 
        '       that will be involved in the lengthy process of editing one of more addresses and
        '       adding multiple servcie requests to the rts
        '   i still think the best solution will be to have each user select the correct company when the
        '       start of each program. even though we may have 7 applications launched, they may only use maybe
        '       two or three of the apps. allowing each user to select their company from the login page 
        '       will limit the amount of session data we will need to consider...just my op
        '   a constantly firing javascript timer would defeat the purpose of the timer...you would always be
        '       resetting the timer before it has a chance to fire and then direct to the timeout page
        '   a javascript timer should only be set on one page...the page that will house it should be the 
        '       page that will be the most likely to be started and never finished
        '   the javascript timer idea comes from the idea of not needing the usual hidden field button postback 
        '       we all dislike to successfully reset the timer. the javascript timer will automatically fire
        '       when the timer expires...so no need for the user to click some kind of refresh button to
        '       reset the timer
        '   also, to actually reset the session timer, the first server hit will be the most important
        '       server hit you will ever set out to do in your application. if you reset the timer on that
        '       first server hit and correctly load the session with the data you need (user name, companyID data, etc.)
        '       you will be well on your way to securing your app.
        '   just for reference...Session.Timeout is set in the web.config (in minutes)
        '       and we convert that here to int64 and set a variable for Javascript's (setTimeout) use
        '       so that "Session.Timeout" has to exist to set the javascript timer variable
        '       furthermore, when Session.Timeout expires, the session will be abondoned by .net server so that the 
        '       javascript timer will never fire
        '       javascript will fire just before ".net" actually abandons the session
        '   now, when the javascript timer fires, we can redirect to our "timeout" page which should ask the
        '       user is they still want to continue. that "timeout" page can be a simple aspx page or a modal popup
        '       asking them if they want to continue or if they want to go to the main login screen for the app
        '   notice that we have taken 5 milliseconds off the Session.Timeout that was loaded at the client.
        '   this is done so that the javascript timer will fire on this page just before the .net
        '       server automatically abandons it. remember that the javascript runs on the client and not the web server.
        '   so, with this method, we do not need to touch the Global.asax file...we let .net handle that
        '       we don't want the javascript timer running after ".net" abandons the session because a forced redirect
        '       to the timeout page (in the javascript) would never allow your logged in user to continue
        '   eventually we will allow the user to reset the timer, but, i still think it might be wise to ask them
        '       via modal popup first if they want to take any further action which would require restarting the timer

        Dim sessionTimeout As Int64 = (Convert.ToInt64(Session.Timeout) * 60000) - 5
        Dim Sb As New StringBuilder

        Sb.AppendLine("var myTimeOut;")
        ' Re-declaring myTimeOut with var keeps any earlier value, so this clears a timer set by
        ' an earlier run of the block before starting a new one. Each run restarts the full
        ' countdown.
        Sb.AppendLine("clearTimeout(myTimeOut);")
        ' sessionTimeout is Session.Timeout minutes times 60000, less 5 ms. For example, a
        ' 20-minute timeout gives 1199995 ms, so the redirect fires just before the server session
        ' ends.
        Sb.AppendLine("var sessionTimeout = " & sessionTimeout.ToString & ";")
        ' The relative URL resolves against the current page's folder, so Timeout.aspx must sit
        ' beside this page.
        Sb.AppendLine("function doRedirect(){ window.location.href='Timeout.aspx'; }")
        ' setTimeout with a string evaluates 'doRedirect()' in global scope, so doRedirect must
        ' stay a global function.
        Sb.AppendLine("myTimeOut=setTimeout('doRedirect()', sessionTimeout);")

        ' Registering through ScriptManager rather than Page.ClientScript lets the block also run
        ' after asynchronous UpdatePanel postbacks, so the timer restarts on those requests too.
        ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "CheckSessionOut", Sb.ToString, True)

        Sb = Nothing

    End Sub

#End Region

End Class
