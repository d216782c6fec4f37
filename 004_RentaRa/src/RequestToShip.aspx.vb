' Handles the certified-mail special services of a ship request. It decides whether certified
' forms apply to the selected class and builds a query string for an external certified-forms
' generator, which opens in a popup. It later reads the tracking number back from a text export on
' the same host, and it keeps the fee text boxes in step as service checkboxes toggle. The
' generated file name travels between postbacks in hdnCertFormNo: btnPrintCertForm_Click sets it,
' GetCertFormString escapes it, and GetUspsTrackingNum uses it to find the export. Each service
' fee is written into its checkbox's "value" attribute by ShowSpecialServices and then added to or
' subtracted from txtSpecialServices, with UpdateTotalRate summing base and services.
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net
Imports System.Web.Services
Imports System.Web.Security.AntiXss
Imports System.Web.UI
Imports G2WebControls

Imports AlvoTor
Imports EllaNex

Imports RentaRa.G2Classes

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Forms Option In Ship Class
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsCertifiedFormsAvailable() As Boolean
        ' A class index of 0 counts as no selection; hdnCertAvailable mirrors the result for the
        ' client as "True" or empty.
        Try
            'Properties to determine when to use USPS Certified Forms
            If ddlClasses.SelectedIndex > 0 Then
                ' SelectedValue must be numeric; a conversion or lookup failure falls to the catch
                ' below and is treated as unavailable.
                If CCarrier.IsCertifiedFormsAvailableForClass(Convert.ToInt32(ddlClasses.SelectedValue)) Then
                    hdnCertAvailable.Value = "True"
                    Return True
                Else
                    hdnCertAvailable.Value = String.Empty
                    Return False
                End If
            Else
                hdnCertAvailable.Value = String.Empty
                Return False
            End If
        Catch ex As Exception
            log.Error("RTS.ShowCertifiedFormsOption", ex)
            ' Clearing here as well means the client never keeps a "True" from an earlier request
            ' after a failure.
            hdnCertAvailable.Value = String.Empty
            Return False
        End Try
    End Function

    ''' <summary>
    ''' On the fly printing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnPrintCertForm_Click(sender As Object, e As EventArgs)
        ' Does nothing unless the session config enables certified forms; any failure while
        ' building the URL is logged and no popup is registered.
        Try
            'has On the fly certified forms setting
            If (Not Session("Config").USPSCertifiedForms) Then
                'no on the fly certified forms setting is selected
                Exit Sub
            End If

            ' The name is LoginId_DUNS_User_Ticks, so each click yields a new name, e.g.
            ' "abc_123_u1_638000000000000000"; GetUspsTrackingNum later requests the export file
            ' of this same name.
            hdnCertFormNo.Value = Session("Config").USPSCertifiedFormsLoginId.Trim() + "_" + Session("Config").USPSCertifiedFormsDUNS.Trim() + "_" + Session("User") + "_" + DateTime.Now.Ticks.ToString()
            Dim clientscript As String = String.Format("window.open('{0}');", GetCertFormString())
            ' With addScriptTags True the call wraps the script in script tags; the fixed
            ' "PopupScript" key allows one such block per request.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(Page), "PopupScript", clientscript, True)
        Catch ex As Exception
            log.Error("RTS.btnPrintCertForm_Click", ex)
        End Try
        
    End Sub
    ''' <summary>
    ''' Builds the GET URL for the generator from session config, page controls and the UFD company
    ''' fields; exceptions are not caught here and surface in the calling handler.
    ''' </summary>
    Private Function GetCertFormString() As String
        Dim ret As New StringBuilder
        Dim sCertifiedFormsURL As String = Session("Config").USPSCertifiedFormsURL

        If (Not sCertifiedFormsURL.StartsWith("http://", StringComparison.CurrentCultureIgnoreCase)) AndAlso (Not sCertifiedFormsURL.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase)) Then
            sCertifiedFormsURL = "http://" & sCertifiedFormsURL
        End If

        ret.Append(sCertifiedFormsURL & "/generateCertified_NP.aspx?")

        ret.Append(String.Format("UserID={0}", Session("Config").USPSCertifiedFormsLoginId))

        '//G2W-1882, In order to manage formtype based on config and user entry
        '//Also supporting configs which will have both license and config setting true
        If Session("Config").USPSCertifiedFormsLCD811Form And Session("Config").USPSCertifiedFormsCEL43Form Then
            If rbUseCEL43.Checked Then
                If chkUseCEL43B.Checked Then
                    ret.Append(String.Format("&FormType={0}", "4"))
                Else
                    ret.Append(String.Format("&FormType={0}", "3"))
                End If
            Else
                ret.Append(String.Format("&FormType={0}", Session("Config").USPSCertifiedFormsLCD811Version))
            End If
        ElseIf Session("Config").USPSCertifiedFormsLCD811Form Then
            ret.Append(String.Format("&FormType={0}", Session("Config").USPSCertifiedFormsLCD811Version))
        ElseIf chkUseCEL43B.Checked Then
            'chkUseCEL43B and CEL43Form flags set from License File.
            ' If CEL43 radio button is selected from options user form it should be CEL43B only if user selects new check box for CEL43A or CEL43B section.            
            ret.Append(String.Format("&FormType={0}", "4"))
        Else
            ret.Append(String.Format("&FormType={0}", "3"))
        End If

        ' The hidden field is overwritten with its escaped form so the later export lookup uses
        ' the same name the generator received; a second call on the same name would escape the
        ' already escaped text again.
        ret.Append(String.Format("&Filename={0}", FormatSubstrateString(hdnCertFormNo.Value)))
        hdnCertFormNo.Value = FormatSubstrateString(hdnCertFormNo.Value)

        ' When CheckForNewAddressOnTheFly returns True, the addressee comes from the new-ship-to
        ' text boxes, otherwise from the existing ship-to fields.
        If CheckForNewAddressOnTheFly() Then
            ret.Append(String.Format("&AddresseeContact={0}", FormatSubstrateString(txtNewShipToAttnName.Text.Trim)))
            ret.Append(String.Format("&AddresseeCompany={0}", FormatSubstrateString(txtNewShipToName.Text.Trim)))
            ret.Append(String.Format("&AddresseeAddress={0}", FormatSubstrateString(txtNewShipToAdd1.Text.Trim)))
            ret.Append(String.Format("&AddresseeAddress2={0}", FormatSubstrateString(txtNewShipToAdd2.Text.Trim)))
            ret.Append(String.Format("&AddresseeCity={0}", FormatSubstrateString(txtNewShipToCity.Text.Trim)))
            ret.Append(String.Format("&AddresseeState={0}", FormatSubstrateString(txtNewShipToState.Text.Trim)))
            ret.Append(String.Format("&AddresseeZip={0}", FormatSubstrateString(txtNewShipToZipCode.Text.Trim)))
        Else
            If ddlShipToAttention.SelectedIndex > 0 Then
                ret.Append(String.Format("&AddresseeContact={0}", FormatSubstrateString(ddlShipToAttention.SelectedValue.Trim)))
            Else
                ' Index 0 of the attention list sends an empty contact, so the parameter is always
                ' present.
                ret.Append(String.Format("&AddresseeContact={0}", ""))
            End If
            ret.Append(String.Format("&AddresseeCompany={0}", FormatSubstrateString(txtShipToName.Text.Trim)))
            ret.Append(String.Format("&AddresseeAddress={0}", FormatSubstrateString(txtShipToAdd1.Text.Trim)))
            ret.Append(String.Format("&AddresseeAddress2={0}", FormatSubstrateString(txtShipToAdd2.Text.Trim)))
            ret.Append(String.Format("&AddresseeCity={0}", FormatSubstrateString(txtShipToCity.Text.Trim)))
            ret.Append(String.Format("&AddresseeState={0}", FormatSubstrateString(txtShipToState.Text.Trim)))
            ret.Append(String.Format("&AddresseeZip={0}", FormatSubstrateString(txtShipToZipCode.Text.Trim)))
        End If

        ' Calling Trim on a Nothing field raises an exception, which ends the URL build.
        ret.Append(String.Format("&SenderContact={0}", FormatSubstrateString(Session("UFD").CompanyContact.Trim)))
        ret.Append(String.Format("&SenderCompany={0}", FormatSubstrateString(Session("UFD").CompanyName.Trim)))
        ret.Append(String.Format("&SenderAddress={0}", FormatSubstrateString(Session("UFD").CompanyAddress1.Trim)))
        ret.Append(String.Format("&SenderAddress2={0}", FormatSubstrateString(Session("UFD").CompanyAddress2.Trim)))
        ret.Append(String.Format("&SenderCity={0}", FormatSubstrateString(Session("UFD").CompanyCity.Trim)))
        ret.Append(String.Format("&SenderState={0}", FormatSubstrateString(Session("UFD").CompanyState.Trim)))
        ret.Append(String.Format("&SenderZip={0}", FormatSubstrateString(Session("UFD").CompanyZIPCode.Trim)))
        ' SenderID, Optlbl and DUNSNumber are appended without passing through
        ' FormatSubstrateString.
        ret.Append(String.Format("&SenderID={0}", Session("Config").USPSCertifiedFormsSenderId))

        ' Weight is always sent as 0.
        ret.Append("&Weight=0")

        ' A checked box sends the literal "checkbox" and an unchecked one sends an empty value, so
        ' both parameters always appear.
        If chkReturnReceipt.Checked Then
            ret.Append(String.Format("&ReturnReceipt={0}", "checkbox"))
        Else
            ret.Append(String.Format("&ReturnReceipt={0}", ""))
        End If

        If chkEReturnReceipt.Checked Then
            ret.Append(String.Format("&ERR={0}", "checkbox"))
        Else
            ret.Append(String.Format("&ERR={0}", ""))
        End If

        ret.Append(String.Format("&Optlbl={0}", Session("Config").USPSCertifiedFormsOptionalLabel.Trim))
        ret.Append(String.Format("&DUNSNumber={0}", Session("Config").USPSCertifiedFormsDUNS.Trim))

        ' Item 0 of rblShipType maps to Parcel, and any other selection sends Letter.
        If rblShipType.Items(0).Selected = True Then
            ret.Append(String.Format("&PackageType={0}", "Parcel"))
        Else
            ret.Append(String.Format("&PackageType={0}", "Letter"))
        End If

        ' These delivery and payment values are constant, sent whether or not electronic return
        ' receipt is checked.
        ret.Append("&ERRDeliveryMethod=FTP Download")
        ret.Append("&ERRPaymentMethod=Meter/PC Postage")
    
        Return ret.ToString
    End Function
    ''' <summary>
    ''' Replaces # with * and &amp; with $ before percent-encoding, so neither character reaches the
    ''' generator; e.g. "A&amp;B #5" becomes "A$B *5" before escaping, with the spaces encoded as
    ''' %20. A Nothing input throws on Replace.
    ''' </summary>
    Private Function FormatSubstrateString(ByVal raw As String) As String
        Dim ret As String = String.Empty
        Dim s As String = raw

        ret = s.Replace("#", "*")
        s = ret
        ret = s.Replace("&", "$")
        s = ret
        ret = Uri.EscapeDataString(s)

        Return ret
    End Function
    ''' <summary>
    ''' Clears trackNum first and fills it only for USPS with certified mail checked and a form name
    ''' already stored; returns True only when a non-empty number was read.
    ''' </summary>
    Private Function GetUspsTrackingNum(ByRef trackNum As String) As Boolean
        Dim req As HttpWebRequest = Nothing
        Dim resp As HttpWebResponse
        Dim sr As StreamReader
        Dim sData As String
        Dim uriString As String
        Dim encode As Encoding
        Dim stream As Stream
        Dim idx As Integer
        Try
            trackNum = String.Empty
            ' Both And operands are evaluated each time, and the carrier comparison is made
            ' against the dropdown's string value.
            If ddlCarriers.SelectedValue = CCarrier.Carrier.USPS And chkCertMail.Checked And hdnCertFormNo.Value.Length > 0 Then
                uriString = Session("Config").USPSCertifiedFormsURL()
                'So we don't break any previous fully qualified url settings
                If (Not uriString.StartsWith("http://", StringComparison.CurrentCultureIgnoreCase)) AndAlso (Not uriString.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase)) Then
                    uriString = "http://" & uriString
                End If
                If (Not uriString.EndsWith("/")) Then
                    uriString = uriString & "/"
                End If
                uriString = String.Format("{0}exports/{1}.txt", uriString, hdnCertFormNo.Value.Trim)

                req = WebRequest.Create(uriString)
                If Not req Is Nothing Then
                    ' GetResponse throws for a non-success status such as a missing export file;
                    ' the catch then logs it and returns False with an empty number.
                    resp = req.GetResponse()
                    If Not resp Is Nothing Then
                        If Not resp.GetResponseStream Is Nothing Then
                            stream = resp.GetResponseStream()
                            encode = System.Text.Encoding.GetEncoding("utf-8")
                            sr = New StreamReader(stream, encode)
                            sData = sr.ReadToEnd()

                            ' Only the first line of the export is taken: "9400111\r\nmore" gives
                            ' "9400111". With no CRLF, or a CRLF at position 0, the whole body
                            ' trimmed is used.
                            idx = sData.IndexOf(vbCrLf)
                            If idx > 0 Then
                                trackNum = sData.Substring(0, idx)
                            Else
                                trackNum = sData.Trim
                            End If
                            resp.Close()
                        End If
                    End If
                End If
            End If
            If Not trackNum = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            log.Error("RTS.GetUspsTrackingNum", ex)
            trackNum = String.Empty
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Showing writes each fee into its checkbox's "value" attribute for the CheckedChanged
    ''' handlers, then resets certified mail to unchecked and clears and disables the dependent
    ''' options. Hiding only unchecks certified mail and collapses the panel; hdnPnlSsState mirrors
    ''' the panel's display value.
    ''' </summary>
    Private Sub ShowSpecialServices(ByVal how As Boolean)
        Try
            If how Then
                log.Debug("Show Special Services Section")
                chkCertMail.Attributes.Add("value", GetCertifiedFee().ToString)
                chkReturnReceipt.Attributes.Add("value", GetReturnReceiptFee(False).ToString)
                chkRestrictedDelivery.Attributes.Add("value", GetRestrictedDeliveryFee().ToString)
                ' The electronic return receipt box appears when either the certified-forms config
                ' flag or the G2ERRConfig session value is true.
                If Session("Config").USPSCertifiedForms Or Session("G2ERRConfig") Then
                    chkEReturnReceipt.Attributes.Add("value", GetReturnReceiptFee(True).ToString)
                    chkEReturnReceipt.Visible = True
                Else
                    chkEReturnReceipt.Visible = False
                End If
                hdnPnlSsState.Value = "block"
                pnlSs.Style.Add("display", "block")
                chkCertMail.Checked = False
                EnableReturnReceiptOptions(False)
                ShowCertifiedMailOptions(False)
            Else
                log.Debug("Hide Special ServicesSection")
                chkCertMail.Checked = False
                hdnPnlSsState.Value = "none"
                pnlSs.Style.Add("display", "none")
            End If
        Catch ex As Exception
            log.Error("RTS.ShowSpecialServices", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds or subtracts the restricted delivery fee stored in the attribute, e.g. 3.50 plus 5.00
    ''' gives "8.50", rounded by FormatNumber to two places. Then it refreshes the total and redraws
    ''' the certified options with the current certified-mail state.
    ''' </summary>
    Protected Sub chkRestrictedDelivery_CheckedChanged(sender As Object, e As EventArgs) Handles chkRestrictedDelivery.CheckedChanged
        Try
            ' sender is late-bound, so Checked is resolved at run time on the checkbox.
            If sender.Checked Then
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) + Convert.ToDecimal(chkRestrictedDelivery.Attributes.Item("value")), 2)
            Else
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkRestrictedDelivery.Attributes.Item("value")), 2)
            End If
            UpdateTotalRate()
            ShowCertifiedMailOptions(chkCertMail.Checked)
        Catch ex As Exception
            log.Error("RTS.chkRestrictedDelivery_CheckedChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking clears the dependent return receipt and restricted delivery options first,
    ''' subtracting their fees, before the certified fee itself is subtracted.
    ''' </summary>
    Protected Sub chkCertMail_CheckedChanged(sender As Object, e As EventArgs) Handles chkCertMail.CheckedChanged
        Try
            If sender.Checked Then
                EnableReturnReceiptOptions(True)
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) + Convert.ToDecimal(chkCertMail.Attributes.Item("value")), 2)
            Else
                EnableReturnReceiptOptions(False)
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkCertMail.Attributes.Item("value")), 2)
            End If
            UpdateTotalRate()
            ShowCertifiedMailOptions(sender.Checked)
        Catch ex As Exception
            log.Error("RTS.chkCertMail_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub chkReturnReceipt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkReturnReceipt.CheckedChanged
        Try
            ' Return receipt and electronic return receipt exclude each other: each handler first
            ' removes the other box and its fee before applying its own change.
            RemoveElectronicReturnReceipt()
            If sender.Checked Then
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) + Convert.ToDecimal(chkReturnReceipt.Attributes.Item("value")), 2)
            Else
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkReturnReceipt.Attributes.Item("value")), 2)
            End If
            UpdateTotalRate()
            ShowCertifiedMailOptions(chkCertMail.Checked)
        Catch ex As Exception
            log.Error("RTS.chkReturnReceipt_CheckedChanged", ex)
        End Try
    End Sub

    Private Sub chkEReturnReceipt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEReturnReceipt.CheckedChanged
        Try
            RemoveReturnReceipt()
            If sender.Checked Then
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) + Convert.ToDecimal(chkEReturnReceipt.Attributes.Item("value")), 2)
            Else
                txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkEReturnReceipt.Attributes.Item("value")), 2)
            End If
            UpdateTotalRate()
            ShowCertifiedMailOptions(chkCertMail.Checked)
        Catch ex As Exception
            log.Error("RTS.chkEReturnReceipt_CheckedChanged", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Dependent boxes are cleared before being disabled so their fees are subtracted while they
    ''' are still checked; the electronic box is enabled only when visible.
    ''' </summary>
    Private Sub EnableReturnReceiptOptions(ByVal how As Boolean)
        If Not how Then
            RemoveReturnReceipt()
            RemoveElectronicReturnReceipt()
            RemoveRestrictedDelivery()
        End If
        chkReturnReceipt.Enabled = how
        chkRestrictedDelivery.Enabled = how
        If chkEReturnReceipt.Visible Then chkEReturnReceipt.Enabled = how
    End Sub

    ''' <summary>
    ''' Subtracts the fee only while the services total is above 0, but always unchecks the box; for
    ''' example, a total of 8.50 with a 5.00 fee leaves 3.50. Conversion failures are caught and
    ''' ignored.
    ''' </summary>
    Private Sub RemoveRestrictedDelivery()
        Try
            If chkRestrictedDelivery.Checked Then
                If Convert.ToDecimal(txtSpecialServices.Text) > 0 Then txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkRestrictedDelivery.Attributes.Item("value")), 2)
                UpdateTotalRate()
                chkRestrictedDelivery.Checked = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same subtract-then-uncheck pattern as RemoveRestrictedDelivery, but logs
    ''' failures.
    ''' </summary>
    Private Sub RemoveReturnReceipt()
        Try
            If chkReturnReceipt.Checked Then
                If Convert.ToDecimal(txtSpecialServices.Text) > 0 Then txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkReturnReceipt.Attributes.Item("value")), 2)
                UpdateTotalRate()
                chkReturnReceipt.Checked = False
            End If
        Catch ex As Exception
            log.Error("RTS.RemoveReturnReceipt", ex)
        End Try
    End Sub

    Private Sub RemoveElectronicReturnReceipt()
        Try
            ' A hidden electronic box is left untouched, so its fee is only removed while it is
            ' visible.
            If chkEReturnReceipt.Visible Then
                If chkEReturnReceipt.Checked Then
                    If Convert.ToDecimal(txtSpecialServices.Text) > 0 Then txtSpecialServices.Text = FormatNumber(Convert.ToDecimal(txtSpecialServices.Text) - Convert.ToDecimal(chkEReturnReceipt.Attributes.Item("value")), 2)
                    UpdateTotalRate()
                    chkEReturnReceipt.Checked = False
                End If
            End If
        Catch ex As Exception
            log.Error("RTS.RemoveElectronicReturnReceipt", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sums base rate and special services, e.g. 7.25 + 5.50 gives "12.75"; a non-numeric text box
    ''' leaves the previous total and logs the error.
    ''' </summary>
    Private Sub UpdateTotalRate()
        Try
            txtTotalRate.Text = FormatNumber(Convert.ToDecimal(txtBaseRate.Text) + Convert.ToDecimal(txtSpecialServices.Text), 2)
        Catch ex As Exception
            log.Error("UpdateTotalRate", ex)
        End Try
    End Sub

End Class
