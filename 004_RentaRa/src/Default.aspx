<%@ Page Language="VB" Inherits="RentaRa._Default" AutoEventWireup="false" MaintainScrollPositionOnPostback="true" EnableEventValidation="false" %>
<%-- Event validation off: Mono's RadioButton validates its group even when none of it was posted (rbUseLCD811/rbUseCEL43 unchecked), refusing every postback --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>EMS WebView - Request To Ship</title>
    <link href="Styles/RentaRa.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/RentaRa.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:HiddenField ID="hdnWidth" runat="server" />
        <asp:HiddenField ID="hdnHeight" runat="server" />
        <div class="pageHeader">
            <asp:Label ID="lblWelcome" runat="server" />
            <asp:Button ID="btnLogout" runat="server" Text="Logout" CssClass="linkButton" />
            <asp:Label ID="lblLoginTime" runat="server" />
            <asp:Label ID="lblShipper" runat="server" CssClass="shipper" />
        </div>
        <ajaxToolkit:TabContainer ID="TabContainer1" runat="server">
        <ajaxToolkit:TabPanel ID="tabRTS" runat="server" HeaderText="Request To Ship">
        <ContentTemplate>
            <asp:HiddenField ID="hdnWtSection" runat="server" />
            <asp:HiddenField ID="hdnCarSection" runat="server" />
            <asp:Panel ID="pnlShipmentInfo" runat="server" CssClass="section">
                Ship Date: <asp:TextBox ID="txtShipDate" runat="server" Width="90" />
                <ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="txtShipDate" />
                <asp:Panel ID="pnlShipmentType" runat="server" CssClass="inline">
                    <asp:RadioButtonList ID="rblShipType" runat="server" RepeatDirection="Horizontal" AutoPostBack="True">
                        <asp:ListItem Value="0">Package</asp:ListItem>
                        <asp:ListItem Value="1">Carrier Envelope</asp:ListItem>
                        <asp:ListItem Value="2">Batch of Mail</asp:ListItem>
                    </asp:RadioButtonList>
                </asp:Panel>
                <asp:Panel ID="pnlShipmentWeight" runat="server" CssClass="inline">
                    Weight: <asp:TextBox ID="txtLbs" runat="server" Width="40" AutoPostBack="True" /> lbs
                    <asp:TextBox ID="txtOzs" runat="server" Width="40" AutoPostBack="True" /> ozs
                </asp:Panel>
            </asp:Panel>
            <asp:UpdatePanel ID="upnlAddress" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
            <asp:HiddenField ID="hdnIntl" runat="server" />
            <asp:Panel ID="pnlShipToSection" runat="server" CssClass="section">
                <asp:Panel ID="pnlAddressHeader" runat="server" CssClass="sectionHeader">
                    Ship To <asp:Label ID="lblShipToRequired" runat="server" Text="*" CssClass="required" />
                    <asp:Label ID="lblAddressSearch" runat="server" Text="Search" CssClass="link" />
                    <asp:Image ID="imgAddressSearch" runat="server" AlternateText="" />
                    <asp:Label ID="lblEditShipToDivider" runat="server" Text="|" />
                    <asp:Button ID="btnEditShipTo" runat="server" Text="Edit" CssClass="linkButton" />
                    <span class="link" onclick="AddNewShipTo();">New Ship-To</span>
                    <asp:HiddenField ID="hdnClearAddNew" runat="server" />
                    <input type="hidden" id="hdnAddress" runat="server" />
                </asp:Panel>
                <asp:Panel ID="pnlAddressSearch" runat="server" CssClass="searchPanel">
                    <asp:Label ID="Label4" runat="server" Text="Find:" />
                    <asp:TextBox ID="txtFindAddress" runat="server" />
                    <asp:Button ID="btnAddressSearch" runat="server" Text="Search" CssClass="button" />
                    <asp:DropDownList ID="ddlAddressSearchBy" runat="server"><asp:ListItem Value="0">Number</asp:ListItem><asp:ListItem Value="1">Name</asp:ListItem></asp:DropDownList>
                    <asp:DropDownList ID="ddlAddressMatchBy" runat="server"><asp:ListItem Value="0">Contains</asp:ListItem><asp:ListItem Value="1">Starts With</asp:ListItem><asp:ListItem Value="2">Exact</asp:ListItem></asp:DropDownList>
                    <asp:Label ID="lblAddressSearchMsg" runat="server" CssClass="message" />
                    <asp:Panel ID="pnlAddressSearchResults" runat="server">
                        <asp:HiddenField ID="hdnPnlAddressSearchResultsState" runat="server" />
                        <asp:GridView ID="grdAddressSearchResults" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" CssClass="grid" SelectedRowStyle-CssClass="gridSelected">
                            <Columns>
                                <asp:CommandField ShowSelectButton="True" />
                                <asp:BoundField DataField="Ship_To_Number_VC" HeaderText="Number" SortExpression="Ship_To_Number_VC" />
                                <asp:BoundField DataField="Ship_To_Name_VC" HeaderText="Name" SortExpression="Ship_To_Name_VC" />
                                <asp:BoundField DataField="Ship_To_Address_1_VC" HeaderText="Address 1" />
                                <asp:BoundField DataField="Ship_To_Address_2_VC" HeaderText="Address 2" />
                                <asp:BoundField DataField="Ship_To_Address_3_VC" HeaderText="Address 3" />
                                <asp:BoundField DataField="Ship_To_City_VC" HeaderText="City" />
                                <asp:BoundField DataField="Ship_To_State_VC" HeaderText="State" />
                                <asp:BoundField DataField="Ship_To_Zip_Code_VC" HeaderText="ZIP" />
                                <asp:BoundField DataField="Ship_To_Country_VC" HeaderText="Country" />
                                <asp:CheckBoxField DataField="Ship_To_Residential_Flag_BT" HeaderText="Res" />
                            </Columns>
                        </asp:GridView>
                        <asp:ObjectDataSource ID="odsAddress" runat="server" TypeName="AlvoTor.CData" SelectMethod="SearchAddressBook" SelectCountMethod="GetAddressSearchResultsCount" EnablePaging="True" SortParameterName="sortExpression">
                            <SelectParameters>
                                <asp:ControlParameter Name="searchValue" ControlID="txtFindAddress" PropertyName="Text" Type="String" />
                                <asp:ControlParameter Name="searchBy" ControlID="ddlAddressSearchBy" PropertyName="SelectedValue" Type="Int32" />
                                <asp:ControlParameter Name="matchBy" ControlID="ddlAddressMatchBy" PropertyName="SelectedValue" Type="Int32" />
                                <asp:SessionParameter Name="userName" SessionField="User" Type="String" />
                            </SelectParameters>
                        </asp:ObjectDataSource>
                    </asp:Panel>
                </asp:Panel>
                <ajaxToolkit:CollapsiblePanelExtender ID="CollapsiblePanelExtender4" runat="server" TargetControlID="pnlAddressSearch" CollapseControlID="lblAddressSearch" ExpandControlID="lblAddressSearch" Collapsed="True" />
                <asp:Panel ID="pnlShipTo" runat="server">
                    <asp:HiddenField ID="hdnPnlShipToState" runat="server" />
                    <asp:HiddenField ID="hdnEditAddress" runat="server" />
                    <asp:Label ID="lblPrivateAddress" runat="server" Text="Private" CssClass="private" />
                    <asp:HiddenField ID="hdnAddressAvailUser" runat="server" />
                    Attention: <asp:DropDownList ID="ddlShipToAttention" runat="server" /><br />
                    <asp:TextBox ID="txtShipToNumber" runat="server" CssClass="readonly" />
                    <asp:TextBox ID="txtShipToName" runat="server" CssClass="readonly" /><br />
                    <asp:TextBox ID="txtShipToAdd1" runat="server" CssClass="readonly" />
                    <asp:TextBox ID="txtShipToAdd2" runat="server" CssClass="readonly" />
                    <asp:TextBox ID="txtShipToAdd3" runat="server" CssClass="readonly" /><br />
                    <asp:TextBox ID="txtShipToCity" runat="server" CssClass="readonly" />
                    <asp:TextBox ID="txtShipToState" runat="server" CssClass="readonly" Width="40" />
                    <asp:TextBox ID="txtShipToZipCode" runat="server" CssClass="readonly" Width="90" />
                    <asp:TextBox ID="txtShipToCountry" runat="server" CssClass="readonly" Width="60" />
                    <asp:Label ID="lblShipToResCom" runat="server" />
                </asp:Panel>
                <asp:Panel ID="pnlNewShipTo" runat="server" CssClass="subSection">
                    <asp:Label ID="lblNewShipToAddressMsg" runat="server" CssClass="message" />
                    <asp:HiddenField ID="hdnNewShipToFlag" runat="server" />
                    <asp:CheckBox ID="chkNewShipToPrivate" runat="server" Text="Private" />
                    <asp:DropDownList ID="ddlNewShipToCountries" runat="server" AutoPostBack="True" /><br />
                    Number: <asp:TextBox ID="txtNewShipToNumber" runat="server" />
                    <asp:Label ID="lblNewShipToNumMsg" runat="server" CssClass="message" />
                    <asp:Button ID="btnValidateShipToNum" runat="server" Text="Check" CssClass="button" /><br />
                    Name: <asp:TextBox ID="txtNewShipToName" runat="server" /><br />
                    Address: <asp:TextBox ID="txtNewShipToAdd1" runat="server" />
                    <asp:TextBox ID="txtNewShipToAdd2" runat="server" />
                    <asp:TextBox ID="txtNewShipToAdd3" runat="server" /><br />
                    ZIP: <asp:TextBox ID="txtNewShipToZipCode" runat="server" Width="90" />
                    <asp:Label ID="lblNewShipToZipFormat" runat="server" CssClass="hint" />
                    <asp:Label ID="lblNewShipToInvalidZip" runat="server" Text="Invalid ZIP" CssClass="message" />
                    <asp:Button ID="btnNewShipToCityStateLookup" runat="server" Text="City/State" CssClass="button" />
                    City: <asp:TextBox ID="txtNewShipToCity" runat="server" />
                    State: <asp:TextBox ID="txtNewShipToState" runat="server" Width="40" />
                    <asp:Label ID="lblNewShipToInvalidState" runat="server" Text="Invalid State" CssClass="message" /><br />
                    <asp:Label ID="lblNewShipToPhoneReq" runat="server" Text="*" CssClass="required" />
                    Phone: <asp:TextBox ID="txtNewShipToPhone" runat="server" />
                    <asp:Label ID="lblNewShipToPhoneFormat" runat="server" CssClass="hint" />
                    Ext: <asp:TextBox ID="txtNewShipToPhoneExt" runat="server" Width="40" />
                    Fax: <asp:TextBox ID="txtNewShipToFax" runat="server" />
                    <asp:Label ID="lblNewShipToFaxFormat" runat="server" CssClass="hint" />
                    <asp:CheckBox ID="chkNewShipToRes" runat="server" Text="Residential" AutoPostBack="True" />
                    <asp:Panel ID="pnlNewShipToAV" runat="server">
                        <asp:TextBox ID="txtLblNewShipToAVStatus" runat="server" CssClass="readonly" />
                        <asp:HiddenField ID="hdnNewShipToAddValidation" runat="server" />
                        <asp:HiddenField ID="hdnNewShipToValidationDate" runat="server" />
                        <asp:Button ID="btnNewShipToValidation" runat="server" Text="Validate" CssClass="button" />
                    </asp:Panel>
                    <asp:Panel ID="pnlNewShipToAttn" runat="server">
                        <asp:Label ID="lblNewShipToAttnMsg" runat="server" CssClass="message" />
                        Attention: <asp:TextBox ID="txtNewShipToAttnName" runat="server" />
                        Phone: <asp:TextBox ID="txtNewShipToAttnPhone" runat="server" />
                        <asp:Label ID="lblNewShipToAttnPhoneFormat" runat="server" CssClass="hint" />
                        Ext: <asp:TextBox ID="txtNewShipToAttnPhoneExt" runat="server" Width="40" />
                        Fax: <asp:TextBox ID="txtNewShipToAttnFax" runat="server" />
                        <asp:Label ID="lblNewShipToAttnFaxFormat" runat="server" CssClass="hint" /><br />
                        E-mail: <asp:TextBox ID="txtNewShipToAttnEmail1" runat="server" />
                        <asp:DropDownList ID="ddlNewShipToAttnEmail1Event" runat="server"><asp:ListItem>Ship</asp:ListItem><asp:ListItem>Delivery</asp:ListItem><asp:ListItem>Exception</asp:ListItem></asp:DropDownList>
                    </asp:Panel>
                    <asp:Panel ID="pnlNewShipToGlobalEmail" runat="server">
                        <asp:Label ID="lblNewShipToGlobalEmailMsg" runat="server" CssClass="message" />
                        <asp:Panel ID="Panel1" runat="server">
                            <asp:TextBox ID="txtNewShipToGlobalEmail1Name" runat="server" />
                            <asp:TextBox ID="txtNewShipToGlobalEmail1" runat="server" />
                            <asp:DropDownList ID="ddlNewShipToGlobalEmail1Event" runat="server"><asp:ListItem>Ship</asp:ListItem><asp:ListItem>Delivery</asp:ListItem><asp:ListItem>Exception</asp:ListItem></asp:DropDownList><br />
                            <asp:TextBox ID="txtNewShipToGlobalEmail2Name" runat="server" />
                            <asp:TextBox ID="txtNewShipToGlobalEmail2" runat="server" />
                            <asp:DropDownList ID="ddlNewShipToGlobalEmail2Event" runat="server"><asp:ListItem>Ship</asp:ListItem><asp:ListItem>Delivery</asp:ListItem><asp:ListItem>Exception</asp:ListItem></asp:DropDownList>
                        </asp:Panel>
                    </asp:Panel>
                </asp:Panel>
                <ajaxToolkit:CollapsiblePanelExtender ID="CollapsiblePanelExtender6" runat="server" TargetControlID="pnlNewShipTo" Collapsed="True" />
            </asp:Panel>
            </ContentTemplate>
            </asp:UpdatePanel>
            <asp:Panel ID="pnlCarrierSection" runat="server" CssClass="section">
                <asp:HiddenField ID="hdnPnlCarrierSectionState" runat="server" />
                <div class="sectionHeader">Carrier <asp:Label ID="lblCarrierRequired" runat="server" Text="*" CssClass="required" /></div>
                <asp:UpdatePanel ID="upnlCarrier" runat="server" UpdateMode="Conditional">
                <ContentTemplate>
                    <table id="tblCarrier" runat="server">
                        <tr>
                            <td><asp:Panel ID="pnlCarrierLabels" runat="server">Carrier / Class</asp:Panel><asp:Button ID="btnLoadCarDDLs" runat="server" Text="Reload" CssClass="hidden" /></td>
                            <td><asp:DropDownList ID="ddlCarriers" runat="server" AutoPostBack="True"><asp:ListItem>Select a Carrier...</asp:ListItem></asp:DropDownList></td>
                            <td><asp:DropDownList ID="ddlClasses" runat="server" AutoPostBack="True"><asp:ListItem>Select a Class of Service...</asp:ListItem></asp:DropDownList></td>
                            <td><asp:Button ID="btnBestWay" runat="server" Text="Best Way" CssClass="button" />
                                <asp:Button ID="btnFake" runat="server" CssClass="hidden" /><asp:Button ID="btnFake4" runat="server" CssClass="hidden" />
                                <asp:HiddenField ID="hdnClearCar" runat="server" /></td>
                        </tr>
                    </table>
                    <asp:Label ID="lblCarMsg" runat="server" CssClass="message" />
                    <asp:Panel ID="pnlSs" runat="server" CssClass="subSection">
                        <asp:HiddenField ID="hdnPnlSsState" runat="server" />
                        <asp:Panel ID="pnlSsSelection" runat="server">
                            <asp:HiddenField ID="hdnCertFormNo" runat="server" />
                            <asp:HiddenField ID="hdnCertAvailable" runat="server" />
                            <asp:CheckBox ID="chkCertMail" runat="server" Text="Certified Mail" AutoPostBack="True" />
                            <asp:CheckBox ID="chkReturnReceipt" runat="server" Text="Return Receipt" AutoPostBack="True" />
                            <asp:CheckBox ID="chkEReturnReceipt" runat="server" Text="Electronic Return Receipt" AutoPostBack="True" />
                            <asp:CheckBox ID="chkRestrictedDelivery" runat="server" Text="Restricted Delivery" AutoPostBack="True" /><br />
                            <asp:RadioButton ID="rbUseLCD811" runat="server" GroupName="certForm" /><asp:Label ID="lblUseLCD811" runat="server" Text="Label 3811" />
                            <asp:RadioButton ID="rbUseCEL43" runat="server" GroupName="certForm" /><asp:Label ID="lblUseCEL43" runat="server" Text="Label 3800" />
                            <asp:CheckBox ID="chkUseCEL43B" runat="server" Text="with barcode" />
                            <asp:Button ID="btnPrintCertForm" runat="server" Text="Print Certified Form" CssClass="button" OnClick="btnPrintCertForm_Click" />
                        </asp:Panel>
                    </asp:Panel>
                    <asp:Panel ID="pnlCarDetailsContainer" runat="server">
                        <asp:HiddenField ID="hdnSatDelivery" runat="server" Value="0" />
                        <asp:HiddenField ID="hdnSatPickup" runat="server" Value="0" />
                        <div id="divCarrierRates" runat="server">
                            Base Rate: <asp:TextBox ID="txtBaseRate" runat="server" CssClass="readonly" Width="70" />
                            Special Services: <asp:TextBox ID="txtSpecialServices" runat="server" CssClass="readonly" Width="70" />
                            Fuel Surcharge: <asp:TextBox ID="txtFuelSurcharge" runat="server" CssClass="readonly" Width="70" />
                            Total: <asp:TextBox ID="txtTotalRate" runat="server" CssClass="readonly" Width="70" />
                        </div>
                    </asp:Panel>
                    <asp:Panel ID="pnlCalendar" runat="server" CssClass="popup">
                        <asp:Image ID="imgShipShop" runat="server" AlternateText="Best Way" />
                        <div id="divCalCarrierInfo" runat="server">
                            <asp:Image ID="imgCalCarrierLogo" runat="server" AlternateText="" />
                            <asp:Label ID="lblCalClassName" runat="server" />
                            <asp:Label ID="Label12" runat="server" Text="Delivery By:" /> <asp:Label ID="lblCalEstDelivery" runat="server" />
                            <asp:Label ID="Label14" runat="server" Text="Weight Limit:" /> <asp:Label ID="lblCalWeightLimit" runat="server" />
                        </div>
                        <div id="divCalRate" runat="server">
                            <asp:Label ID="Label16" runat="server" Text="Base:" /> <asp:Label ID="lblCalBaseRate" runat="server" />
                            <asp:Label ID="Label18" runat="server" Text="Fuel:" /> <asp:Label ID="lblCalFuelSurcharge" runat="server" />
                            <asp:Label ID="Label20" runat="server" Text="Total:" /> <asp:Label ID="lblCalTotalCharge" runat="server" />
                        </div>
                        <table id="tblCalendar" runat="server" class="calendar">
                <tr>
                    <td id="td1" runat="server" class="calDay"><asp:Table ID="tblDay1" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow1" runat="server"><asp:TableCell ID="TableCell1" runat="server" /><asp:TableCell ID="TableCell2" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td2" runat="server" class="calDay"><asp:Table ID="tblDay2" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow12" runat="server"><asp:TableCell ID="TableCell23" runat="server" /><asp:TableCell ID="TableCell24" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td3" runat="server" class="calDay"><asp:Table ID="tblDay3" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow13" runat="server"><asp:TableCell ID="TableCell25" runat="server" /><asp:TableCell ID="TableCell26" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td4" runat="server" class="calDay"><asp:Table ID="tblDay4" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow14" runat="server"><asp:TableCell ID="TableCell27" runat="server" /><asp:TableCell ID="TableCell28" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td5" runat="server" class="calDay"><asp:Table ID="tblDay5" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow15" runat="server"><asp:TableCell ID="TableCell29" runat="server" /><asp:TableCell ID="TableCell30" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td6" runat="server" class="calDay"><asp:Table ID="tblDay6" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow16" runat="server"><asp:TableCell ID="TableCell31" runat="server" /><asp:TableCell ID="TableCell32" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td7" runat="server" class="calDay"><asp:Table ID="tblDay7" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow17" runat="server"><asp:TableCell ID="TableCell33" runat="server" /><asp:TableCell ID="TableCell34" runat="server" /></asp:TableRow></asp:Table></td>
                </tr>
                <tr>
                    <td id="td8" runat="server" class="calDay"><asp:Table ID="tblDay8" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow18" runat="server"><asp:TableCell ID="TableCell35" runat="server" /><asp:TableCell ID="TableCell36" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td9" runat="server" class="calDay"><asp:Table ID="tblDay9" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow19" runat="server"><asp:TableCell ID="TableCell37" runat="server" /><asp:TableCell ID="TableCell38" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td10" runat="server" class="calDay"><asp:Table ID="tblDay10" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow20" runat="server"><asp:TableCell ID="TableCell39" runat="server" /><asp:TableCell ID="TableCell40" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td11" runat="server" class="calDay"><asp:Table ID="tblDay11" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow21" runat="server"><asp:TableCell ID="TableCell41" runat="server" /><asp:TableCell ID="TableCell42" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td12" runat="server" class="calDay"><asp:Table ID="tblDay12" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow22" runat="server"><asp:TableCell ID="TableCell43" runat="server" /><asp:TableCell ID="TableCell44" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td13" runat="server" class="calDay"><asp:Table ID="tblDay13" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow23" runat="server"><asp:TableCell ID="TableCell45" runat="server" /><asp:TableCell ID="TableCell46" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td14" runat="server" class="calDay"><asp:Table ID="tblDay14" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow24" runat="server"><asp:TableCell ID="TableCell47" runat="server" /><asp:TableCell ID="TableCell48" runat="server" /></asp:TableRow></asp:Table></td>
                </tr>
                <tr>
                    <td id="td15" runat="server" class="calDay"><asp:Table ID="tblDay15" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow25" runat="server"><asp:TableCell ID="TableCell49" runat="server" /><asp:TableCell ID="TableCell50" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td16" runat="server" class="calDay"><asp:Table ID="tblDay16" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow26" runat="server"><asp:TableCell ID="TableCell51" runat="server" /><asp:TableCell ID="TableCell52" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td17" runat="server" class="calDay"><asp:Table ID="tblDay17" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow27" runat="server"><asp:TableCell ID="TableCell53" runat="server" /><asp:TableCell ID="TableCell54" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td18" runat="server" class="calDay"><asp:Table ID="tblDay18" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow28" runat="server"><asp:TableCell ID="TableCell55" runat="server" /><asp:TableCell ID="TableCell56" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td19" runat="server" class="calDay"><asp:Table ID="tblDay19" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow29" runat="server"><asp:TableCell ID="TableCell57" runat="server" /><asp:TableCell ID="TableCell58" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td20" runat="server" class="calDay"><asp:Table ID="tblDay20" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow30" runat="server"><asp:TableCell ID="TableCell59" runat="server" /><asp:TableCell ID="TableCell60" runat="server" /></asp:TableRow></asp:Table></td>
                    <td id="td21" runat="server" class="calDay"><asp:Table ID="tblDay21" runat="server" CssClass="calDayTable"><asp:TableRow ID="TableRow31" runat="server"><asp:TableCell ID="TableCell61" runat="server" /><asp:TableCell ID="TableCell62" runat="server" /></asp:TableRow></asp:Table></td>
                </tr>
                        </table>
                        <input type="button" id="btnCloseCalendar" value="Close" class="button" />
                    </asp:Panel>
                    <ajaxToolkit:ModalPopupExtender ID="mpeCalendar" runat="server" TargetControlID="btnFake" PopupControlID="pnlCalendar" CancelControlID="btnCloseCalendar" BackgroundCssClass="modalBackground" />
                    <asp:Panel ID="pnlIntlBestWay" runat="server" CssClass="popup">
                        <asp:Table ID="tblIntlBestWay" runat="server" CssClass="intlPopupTable" />
                        <input type="button" id="btnCloseIntl" value="Close" class="button" />
                    </asp:Panel>
                    <ajaxToolkit:ModalPopupExtender ID="mpeIntlBestWay" runat="server" TargetControlID="btnFake4" PopupControlID="pnlIntlBestWay" CancelControlID="btnCloseIntl" BackgroundCssClass="modalBackground" />
                </ContentTemplate>
                </asp:UpdatePanel>
            </asp:Panel>
            <asp:Panel ID="pnlAccountSection" runat="server">
            <asp:Panel ID="pnlAcct1Section" runat="server" CssClass="section">
                <asp:UpdatePanel ID="upnlAccount1" runat="server" UpdateMode="Conditional">
                    <ContentTemplate>
                        <asp:Panel ID="pnlAcct1Header" runat="server" CssClass="sectionHeader">
                            <span id="lblAccount1" runat="server">Account 1</span>
                            <asp:Label ID="lblAcct1Search" runat="server" Text="Search" CssClass="link" />
                            <asp:Image ID="imgAcct1Search" runat="server" AlternateText="" />
                            <asp:Label ID="lblAcct1Required" runat="server" Text="*" CssClass="required" />
                            <span id="lblClearAccount1" runat="server" class="link" onclick="ClearAccount(1);">Clear</span>
                            <input type="hidden" id="hdnAccount1" runat="server" />
                        </asp:Panel>
                        <asp:Panel ID="pnlAcct1Search" runat="server" CssClass="searchPanel">
                            <asp:HiddenField ID="hdnAcct1" runat="server" />
                            <asp:HiddenField ID="hdnSingleAcct" runat="server" />
                            <asp:Label ID="Label1" runat="server" Text="Find:" />
                            <asp:TextBox ID="txtFindAcct1" runat="server" />
                            <asp:Button ID="btnAcct1Search" runat="server" Text="Search" CssClass="button" />
                            <asp:DropDownList ID="ddlAcct1SearchBy" runat="server"><asp:ListItem Value="0">Number</asp:ListItem><asp:ListItem Value="1">Name</asp:ListItem></asp:DropDownList>
                            <asp:DropDownList ID="ddlAcct1MatchBy" runat="server"><asp:ListItem Value="0">Contains</asp:ListItem><asp:ListItem Value="1">Starts With</asp:ListItem><asp:ListItem Value="2">Exact</asp:ListItem></asp:DropDownList>
                            <asp:Label ID="lblAcct1SearchMsg" runat="server" CssClass="message" />
                            <div id="divAcct1SearchResults">
                                <asp:GridView ID="grdAcct1SearchResults" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" CssClass="grid" SelectedRowStyle-CssClass="gridSelected">
                                    <Columns>
                                        <asp:CommandField ShowSelectButton="True" />
                                        <asp:BoundField DataField="Acct_Number_VC" HeaderText="Number" SortExpression="Acct_Number_VC" />
                                        <asp:BoundField DataField="Acct_Name_VC" HeaderText="Name" SortExpression="Acct_Name_VC" />
                                    </Columns>
                                </asp:GridView>
                                <asp:ObjectDataSource ID="odsAccount1" runat="server" TypeName="AlvoTor.CData" SelectMethod="SearchAccounts" SelectCountMethod="GetAccountSearchResultsCount" EnablePaging="True" SortParameterName="sortExpression">
                                    <SelectParameters>
                                        <asp:ControlParameter Name="searchValue" ControlID="txtFindAcct1" PropertyName="Text" Type="String" />
                                        <asp:ControlParameter Name="searchBy" ControlID="ddlAcct1SearchBy" PropertyName="SelectedValue" Type="Int32" />
                                        <asp:ControlParameter Name="matchBy" ControlID="ddlAcct1MatchBy" PropertyName="SelectedValue" Type="Int32" />
                                        <asp:Parameter Name="acctLevel" DefaultValue="1" Type="Int32" />
                                        <asp:SessionParameter Name="acctProfile" SessionField="UserAcctProfile" Type="Boolean" DefaultValue="False" />
                                        <asp:SessionParameter Name="userName" SessionField="User" Type="String" />
                                    </SelectParameters>
                                </asp:ObjectDataSource>
                            </div>
                        </asp:Panel>
                        <ajaxToolkit:CollapsiblePanelExtender ID="CollapsiblePanelExtender1" runat="server" TargetControlID="pnlAcct1Search" CollapseControlID="lblAcct1Search" ExpandControlID="lblAcct1Search" Collapsed="True" />
                        <asp:TextBox ID="txtAcct1Number" runat="server" CssClass="readonly" />
                        <asp:TextBox ID="txtAcct1Name" runat="server" CssClass="readonly" Width="300" />
                    </ContentTemplate>
                </asp:UpdatePanel>
            </asp:Panel>
            <asp:Panel ID="pnlAcct2Section" runat="server" CssClass="section">
                <asp:UpdatePanel ID="upnlAccount2" runat="server" UpdateMode="Conditional">
                    <ContentTemplate>
                        <asp:Panel ID="pnlAcct2Header" runat="server" CssClass="sectionHeader">
                            <span id="lblAccount2" runat="server">Account 2</span>
                            <asp:Label ID="lblAcct2Search" runat="server" Text="Search" CssClass="link" />
                            <asp:Image ID="imgAcct2Search" runat="server" AlternateText="" />
                            <asp:Label ID="lblAcct2Required" runat="server" Text="*" CssClass="required" />
                            <span id="lblClearAccount2" runat="server" class="link" onclick="ClearAccount(2);">Clear</span>
                            <input type="hidden" id="hdnAccount2" runat="server" />
                        </asp:Panel>
                        <asp:Panel ID="pnlAcct2Search" runat="server" CssClass="searchPanel">
                            <asp:HiddenField ID="hdnAcct2" runat="server" />
                            <asp:Label ID="Label3" runat="server" Text="Find:" />
                            <asp:TextBox ID="txtFindAcct2" runat="server" />
                            <asp:Button ID="btnAcct2Search" runat="server" Text="Search" CssClass="button" />
                            <asp:DropDownList ID="ddlAcct2SearchBy" runat="server"><asp:ListItem Value="0">Number</asp:ListItem><asp:ListItem Value="1">Name</asp:ListItem></asp:DropDownList>
                            <asp:DropDownList ID="ddlAcct2MatchBy" runat="server"><asp:ListItem Value="0">Contains</asp:ListItem><asp:ListItem Value="1">Starts With</asp:ListItem><asp:ListItem Value="2">Exact</asp:ListItem></asp:DropDownList>
                            <asp:Label ID="lblAcct2SearchMsg" runat="server" CssClass="message" />
                            <div id="divAcct2SearchResults">
                                <asp:GridView ID="grdAcct2SearchResults" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" CssClass="grid" SelectedRowStyle-CssClass="gridSelected">
                                    <Columns>
                                        <asp:CommandField ShowSelectButton="True" />
                                        <asp:BoundField DataField="Acct_Number_VC" HeaderText="Number" SortExpression="Acct_Number_VC" />
                                        <asp:BoundField DataField="Acct_Name_VC" HeaderText="Name" SortExpression="Acct_Name_VC" />
                                    </Columns>
                                </asp:GridView>
                                <asp:ObjectDataSource ID="odsAccount2" runat="server" TypeName="AlvoTor.CData" SelectMethod="SearchAccounts" SelectCountMethod="GetAccountSearchResultsCount" EnablePaging="True" SortParameterName="sortExpression">
                                    <SelectParameters>
                                        <asp:ControlParameter Name="searchValue" ControlID="txtFindAcct2" PropertyName="Text" Type="String" />
                                        <asp:ControlParameter Name="searchBy" ControlID="ddlAcct2SearchBy" PropertyName="SelectedValue" Type="Int32" />
                                        <asp:ControlParameter Name="matchBy" ControlID="ddlAcct2MatchBy" PropertyName="SelectedValue" Type="Int32" />
                                        <asp:Parameter Name="acctLevel" DefaultValue="2" Type="Int32" />
                                        <asp:SessionParameter Name="acctProfile" SessionField="UserAcctProfile" Type="Boolean" DefaultValue="False" />
                                        <asp:SessionParameter Name="userName" SessionField="User" Type="String" />
                                    </SelectParameters>
                                </asp:ObjectDataSource>
                            </div>
                        </asp:Panel>
                        <ajaxToolkit:CollapsiblePanelExtender ID="CollapsiblePanelExtender2" runat="server" TargetControlID="pnlAcct2Search" CollapseControlID="lblAcct2Search" ExpandControlID="lblAcct2Search" Collapsed="True" />
                        <asp:TextBox ID="txtAcct2Number" runat="server" CssClass="readonly" />
                        <asp:TextBox ID="txtAcct2Name" runat="server" CssClass="readonly" Width="300" />
                    </ContentTemplate>
                </asp:UpdatePanel>
            </asp:Panel>
            <asp:Panel ID="pnlAcct3Section" runat="server" CssClass="section">
                <asp:UpdatePanel ID="upnlAccount3" runat="server" UpdateMode="Conditional">
                    <ContentTemplate>
                        <asp:Panel ID="pnlAcct3Header" runat="server" CssClass="sectionHeader">
                            <span id="lblAccount3" runat="server">Account 3</span>
                            <asp:Label ID="lblAcct3Search" runat="server" Text="Search" CssClass="link" />
                            <asp:Image ID="imgAcct3Search" runat="server" AlternateText="" />
                            <asp:Label ID="lblAcct3Required" runat="server" Text="*" CssClass="required" />
                            <span id="lblClearAccount3" runat="server" class="link" onclick="ClearAccount(3);">Clear</span>
                            <input type="hidden" id="hdnAccount3" runat="server" />
                        </asp:Panel>
                        <asp:Panel ID="pnlAcct3Search" runat="server" CssClass="searchPanel">
                            <asp:HiddenField ID="hdnAcct3" runat="server" />
                            <asp:Label ID="Label2" runat="server" Text="Find:" />
                            <asp:TextBox ID="txtFindAcct3" runat="server" />
                            <asp:Button ID="btnAcct3Search" runat="server" Text="Search" CssClass="button" />
                            <asp:DropDownList ID="ddlAcct3SearchBy" runat="server"><asp:ListItem Value="0">Number</asp:ListItem><asp:ListItem Value="1">Name</asp:ListItem></asp:DropDownList>
                            <asp:DropDownList ID="ddlAcct3MatchBy" runat="server"><asp:ListItem Value="0">Contains</asp:ListItem><asp:ListItem Value="1">Starts With</asp:ListItem><asp:ListItem Value="2">Exact</asp:ListItem></asp:DropDownList>
                            <asp:Label ID="lblAcct3SearchMsg" runat="server" CssClass="message" />
                            <div id="divAcct3SearchResults">
                                <asp:GridView ID="grdAcct3SearchResults" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" CssClass="grid" SelectedRowStyle-CssClass="gridSelected">
                                    <Columns>
                                        <asp:CommandField ShowSelectButton="True" />
                                        <asp:BoundField DataField="Acct_Number_VC" HeaderText="Number" SortExpression="Acct_Number_VC" />
                                        <asp:BoundField DataField="Acct_Name_VC" HeaderText="Name" SortExpression="Acct_Name_VC" />
                                    </Columns>
                                </asp:GridView>
                                <asp:ObjectDataSource ID="odsAccount3" runat="server" TypeName="AlvoTor.CData" SelectMethod="SearchAccounts" SelectCountMethod="GetAccountSearchResultsCount" EnablePaging="True" SortParameterName="sortExpression">
                                    <SelectParameters>
                                        <asp:ControlParameter Name="searchValue" ControlID="txtFindAcct3" PropertyName="Text" Type="String" />
                                        <asp:ControlParameter Name="searchBy" ControlID="ddlAcct3SearchBy" PropertyName="SelectedValue" Type="Int32" />
                                        <asp:ControlParameter Name="matchBy" ControlID="ddlAcct3MatchBy" PropertyName="SelectedValue" Type="Int32" />
                                        <asp:Parameter Name="acctLevel" DefaultValue="3" Type="Int32" />
                                        <asp:SessionParameter Name="acctProfile" SessionField="UserAcctProfile" Type="Boolean" DefaultValue="False" />
                                        <asp:SessionParameter Name="userName" SessionField="User" Type="String" />
                                    </SelectParameters>
                                </asp:ObjectDataSource>
                            </div>
                        </asp:Panel>
                        <ajaxToolkit:CollapsiblePanelExtender ID="CollapsiblePanelExtender3" runat="server" TargetControlID="pnlAcct3Search" CollapseControlID="lblAcct3Search" ExpandControlID="lblAcct3Search" Collapsed="True" />
                        <asp:TextBox ID="txtAcct3Number" runat="server" CssClass="readonly" />
                        <asp:TextBox ID="txtAcct3Name" runat="server" CssClass="readonly" Width="300" />
                    </ContentTemplate>
                </asp:UpdatePanel>
            </asp:Panel>
            </asp:Panel>
            <asp:Panel ID="pnlShippingNotesSection" runat="server" CssClass="section">
                <span id="lblNotes" runat="server">Notes</span>
                <span id="lblClearNotes" runat="server" class="link" onclick="ClearNotes();">Clear Notes</span><br />
                <asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="3" Columns="80" />
                <asp:Panel ID="pnlEmailOnDemand" runat="server">
                    <asp:CheckBox ID="chkEmailOnDemand" runat="server" Text="E-mail me this request" />
                </asp:Panel>
            </asp:Panel>
            <asp:UpdatePanel ID="upnlSubmit" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
                <div class="section">
                    <asp:Label ID="lblLastTrans" runat="server" Text="Last Request:" />
                    <asp:Label ID="lblIDLabel" runat="server" Text="ID" /> <asp:Label ID="lblID" runat="server" />
                    <asp:Label ID="lblRecordTimeLabel" runat="server" Text="Time" /> <asp:Label ID="lblRecordTime" runat="server" />
                    <asp:Panel ID="pnlReprint" runat="server" CssClass="inline">
                        <asp:Button ID="btnReprint" runat="server" Text="Reprint" CssClass="linkButton" />
                    </asp:Panel><br />
                    <asp:Label ID="lblSubmitMessage" runat="server" CssClass="message" /><br />
                    <asp:CheckBox ID="chkResetForm" runat="server" Text="Reset form after submit" Checked="True" />
                    <asp:Button ID="btnSubmit" runat="server" Text="Submit" CssClass="button" />
                    <asp:HiddenField ID="hdnSubmit" runat="server" />
                </div>
            </ContentTemplate>
            </asp:UpdatePanel>
        </ContentTemplate>
        </ajaxToolkit:TabPanel>
        <ajaxToolkit:TabPanel ID="tabAddressBook" runat="server" HeaderText="Address Book">
        <ContentTemplate>
            <asp:UpdatePanel ID="upnlAddBookSearch" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
                <asp:Panel ID="pnlAddBookHeader" runat="server" CssClass="sectionHeader">
                    Address Book <asp:Label ID="lblAddBookSearch" runat="server" Text="Search" CssClass="link" />
                    <asp:Image ID="imgAddBookSearch" runat="server" AlternateText="" />
                </asp:Panel>
                <asp:Panel ID="pnlAddBookSearch" runat="server" CssClass="searchPanel">
                    <asp:Label ID="Label6" runat="server" Text="Find:" />
                    <asp:TextBox ID="txtFindAddBook" runat="server" />
                    <asp:Button ID="btnAddBookSearch" runat="server" Text="Search" CssClass="button" />
                    <asp:DropDownList ID="ddlAddBookSearchBy" runat="server"><asp:ListItem Value="0">Number</asp:ListItem><asp:ListItem Value="1">Name</asp:ListItem></asp:DropDownList>
                    <asp:DropDownList ID="ddlAddBookMatchBy" runat="server"><asp:ListItem Value="0">Contains</asp:ListItem><asp:ListItem Value="1">Starts With</asp:ListItem><asp:ListItem Value="2">Exact</asp:ListItem></asp:DropDownList>
                    <asp:Label ID="lblAddBookSearchMsg" runat="server" CssClass="message" />
                    <div id="divAddBookSearchResults">
                        <asp:GridView ID="grdAddBookSearchResults" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" CssClass="grid" SelectedRowStyle-CssClass="gridSelected">
                            <Columns>
                                <asp:CommandField ShowSelectButton="True" />
                                <asp:BoundField DataField="Ship_To_Number_VC" HeaderText="Number" SortExpression="Ship_To_Number_VC" />
                                <asp:BoundField DataField="Ship_To_Name_VC" HeaderText="Name" SortExpression="Ship_To_Name_VC" />
                                <asp:BoundField DataField="Ship_To_Address_1_VC" HeaderText="Address" />
                                <asp:BoundField DataField="Ship_To_City_VC" HeaderText="City" />
                                <asp:BoundField DataField="Ship_To_State_VC" HeaderText="State" />
                                <asp:BoundField DataField="Ship_To_Zip_Code_VC" HeaderText="ZIP" />
                            </Columns>
                        </asp:GridView>
                        <asp:ObjectDataSource ID="odsAddBook" runat="server" TypeName="AlvoTor.CData" SelectMethod="SearchAddressBook" SelectCountMethod="GetAddressSearchResultsCount" EnablePaging="True" SortParameterName="sortExpression">
                            <SelectParameters>
                                <asp:ControlParameter Name="searchValue" ControlID="txtFindAddBook" PropertyName="Text" Type="String" />
                                <asp:ControlParameter Name="searchBy" ControlID="ddlAddBookSearchBy" PropertyName="SelectedValue" Type="Int32" />
                                <asp:ControlParameter Name="matchBy" ControlID="ddlAddBookMatchBy" PropertyName="SelectedValue" Type="Int32" />
                                <asp:SessionParameter Name="userName" SessionField="User" Type="String" />
                            </SelectParameters>
                        </asp:ObjectDataSource>
                    </div>
                </asp:Panel>
                <ajaxToolkit:CollapsiblePanelExtender ID="CollapsiblePanelExtender5" runat="server" TargetControlID="pnlAddBookSearch" CollapseControlID="lblAddBookSearch" ExpandControlID="lblAddBookSearch" />
            </ContentTemplate>
            </asp:UpdatePanel>
            <asp:UpdatePanel ID="upnlAddBook" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
                <div class="section">
                    <asp:Button ID="btnAddNewAddBook" runat="server" Text="*New" CssClass="linkButton" />
                    <asp:Label ID="lblDeleteDivider" runat="server" Text="|" />
                    <asp:Button ID="btnDelete" runat="server" Text="Delete" CssClass="linkButton" OnClientClick="return confirm('Delete this address?');" />
                    <asp:Button ID="btnClear" runat="server" Text="Clear" CssClass="linkButton" />
                    <asp:Label ID="lblAddBookAddressMsg" runat="server" CssClass="message" />
                    <asp:HiddenField ID="hdnAddBookShipToID" runat="server" /><br />
                    <asp:Label ID="lblPrivateAddBook" runat="server" Text="Private" CssClass="private" />
                    <asp:CheckBox ID="chkAddBookPubPriv" runat="server" Text="Private" />
                    <asp:DropDownList ID="ddlAddBookCountries" runat="server" AutoPostBack="True" /><br />
                    Number: <asp:TextBox ID="txtAddBookNumber" runat="server" />
                    <asp:Label ID="lblAddBookNumMsg" runat="server" CssClass="message" />
                    <asp:HiddenField ID="hdnAddBookNumber" runat="server" />
                    <asp:Button ID="btnValidateAddBookNum" runat="server" Text="Check" CssClass="button" /><br />
                    Name: <asp:TextBox ID="txtAddBookName" runat="server" /><br />
                    Address: <asp:TextBox ID="txtAddBookAdd1" runat="server" />
                    <asp:TextBox ID="txtAddBookAdd2" runat="server" />
                    <asp:TextBox ID="txtAddBookAdd3" runat="server" /><br />
                    ZIP: <asp:TextBox ID="txtAddBookZipCode" runat="server" Width="90" />
                    <asp:Label ID="lblAddBookZIPFormat" runat="server" CssClass="hint" />
                    <asp:Label ID="lblAddBookInvalidZip" runat="server" Text="Invalid ZIP" CssClass="message" />
                    <asp:Button ID="btnAddBookCityStateLookup" runat="server" Text="City/State" CssClass="button" />
                    City: <asp:TextBox ID="txtAddBookCity" runat="server" />
                    State: <asp:TextBox ID="txtAddBookState" runat="server" Width="40" />
                    <asp:Label ID="lblAddBookInvalidState" runat="server" Text="Invalid State" CssClass="message" /><br />
                    <asp:Label ID="lblAddBookPhoneReq" runat="server" Text="*" CssClass="required" />
                    Phone: <asp:TextBox ID="txtAddBookPhone" runat="server" />
                    <asp:Label ID="lblAddBookPhoneFormat" runat="server" CssClass="hint" />
                    Ext: <asp:TextBox ID="txtAddBookPhoneExt" runat="server" Width="40" />
                    Fax: <asp:TextBox ID="txtAddBookFax" runat="server" />
                    <asp:Label ID="lblAddBookFaxFormat" runat="server" CssClass="hint" />
                    <asp:CheckBox ID="chkAddBookRes" runat="server" Text="Residential" />
                    <asp:Panel ID="pnlAV" runat="server">
                        <asp:Label ID="lblAVStatus" runat="server" />
                        <asp:HiddenField ID="hdnAddValidation" runat="server" />
                        <asp:HiddenField ID="hdnValidationDate" runat="server" />
                        <asp:Button ID="btnValidate" runat="server" Text="Validate Address" CssClass="button" />
                    </asp:Panel>
                </div>
                <asp:Panel ID="pnlAddBookAttn" runat="server" CssClass="section">
                    <asp:Label ID="lblAddBookAttnMsg" runat="server" CssClass="message" />
                    Attention: <asp:DropDownList ID="ddlAddBookAttn" runat="server" AutoPostBack="True" />
                    <asp:Button ID="btnAddAttn" runat="server" Text="Add" CssClass="linkButton" />
                    <asp:Label ID="Label5" runat="server" Text="|" />
                    <asp:Button ID="btnDelAttn" runat="server" Text="Delete" CssClass="linkButton" />
                    <asp:Button ID="btnFake2" runat="server" CssClass="hidden" />
                    <asp:HiddenField ID="hdnAttnIndex" runat="server" /><br />
                    Phone: <asp:TextBox ID="txtAddBookAttnPhone" runat="server" />
                    <asp:Label ID="lblAddBookAttnPhoneFormat" runat="server" CssClass="hint" />
                    Ext: <asp:TextBox ID="txtAddBookAttnPhoneExt" runat="server" Width="40" />
                    Fax: <asp:TextBox ID="txtAddBookAttnFax" runat="server" />
                    <asp:Label ID="lblAddBookAttnFaxFormat" runat="server" CssClass="hint" />
                    <asp:Panel ID="pnlAddBookNewAttn" runat="server" CssClass="popup">
                        Name: <asp:TextBox ID="txtNewAttnName" runat="server" /><br />
                        Phone: <asp:TextBox ID="txtNewAttnPhone" runat="server" />
                        <asp:Label ID="lblNewAttnPhoneFormat" runat="server" CssClass="hint" />
                        Ext: <asp:TextBox ID="txtNewAttnPhoneExt" runat="server" Width="40" /><br />
                        Fax: <asp:TextBox ID="txtNewAttnFax" runat="server" />
                        <asp:Label ID="lblNewAttnFaxFormat" runat="server" CssClass="hint" /><br />
                        <input type="submit" id="btnSaveNewAttn" runat="server" value="Save" class="button" />
                        <input type="submit" id="btnCancelNewAttn" runat="server" value="Cancel" class="button" />
                    </asp:Panel>
                    <ajaxToolkit:ModalPopupExtender ID="mpeAddBookNewAttn" runat="server" TargetControlID="btnFake2" PopupControlID="pnlAddBookNewAttn" BackgroundCssClass="modalBackground" />
                    <asp:CheckBox ID="chkEnableAttnEmail" runat="server" Text="E-mail this attention" onclick="EnableEmail(this, 'pnlAddBookAttnEmail');" />
                    <asp:Panel ID="pnlAddBookAttnEmail" runat="server">
                        E-mail: <asp:TextBox ID="txtAddBookAttnEmail1" runat="server" />
                        <asp:DropDownList ID="ddlAddBookAttnEmail1Event" runat="server"><asp:ListItem>Ship</asp:ListItem><asp:ListItem>Delivery</asp:ListItem><asp:ListItem>Exception</asp:ListItem></asp:DropDownList>
                    </asp:Panel>
                </asp:Panel>
                <asp:Panel ID="pnlAddBookAdditionalEmails" runat="server" CssClass="section">
                    <asp:Label ID="lblAddBookGlobalEmailMsg" runat="server" CssClass="message" />
                    <asp:CheckBox ID="chkEnableGlobalEmail" runat="server" Text="Additional e-mails" onclick="EnableEmail(this, 'pnlAddBookGlobalEmail');" />
                    <asp:Panel ID="pnlAddBookGlobalEmail" runat="server">
                        <asp:TextBox ID="txtGlobalEmail1Name" runat="server" />
                        <asp:TextBox ID="txtGlobalEmail1" runat="server" />
                        <asp:DropDownList ID="ddlGlobalEmail1Event" runat="server"><asp:ListItem>Ship</asp:ListItem><asp:ListItem>Delivery</asp:ListItem><asp:ListItem>Exception</asp:ListItem></asp:DropDownList><br />
                        <asp:TextBox ID="txtGlobalEmail2Name" runat="server" />
                        <asp:TextBox ID="txtGlobalEmail2" runat="server" />
                        <asp:DropDownList ID="ddlGlobalEmail2Event" runat="server"><asp:ListItem>Ship</asp:ListItem><asp:ListItem>Delivery</asp:ListItem><asp:ListItem>Exception</asp:ListItem></asp:DropDownList>
                    </asp:Panel>
                </asp:Panel>
                <asp:Label ID="lblAddBookMsg" runat="server" CssClass="message" /><br />
                <asp:Button ID="btnSaveAddBook" runat="server" Text="Save" CssClass="button" />
                <asp:Button ID="btnCancelAddBook" runat="server" Text="Cancel" CssClass="button" />
            </ContentTemplate>
            </asp:UpdatePanel>
        </ContentTemplate>
        </ajaxToolkit:TabPanel>
        <ajaxToolkit:TabPanel ID="tabInquiry" runat="server" HeaderText="Inquiry">
        <ContentTemplate>
            <asp:UpdatePanel ID="upnlInquiry" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
                <asp:Panel ID="pnlInquirySearch" runat="server" CssClass="section">
                    <asp:Label ID="lblFromDate" runat="server" Text="From:" />
                    <asp:TextBox ID="txtInquiryFromDate" runat="server" Width="90" />
                    <ajaxToolkit:CalendarExtender ID="CalendarExtender2" runat="server" TargetControlID="txtInquiryFromDate" />
                    <asp:DropDownList ID="ddlInquirySearchType" runat="server" AutoPostBack="True"><asp:ListItem Value="0">Pending Requests</asp:ListItem><asp:ListItem Value="1">Shipped</asp:ListItem></asp:DropDownList>
                    <asp:Button ID="btnInquiryReset" runat="server" Text="Reset" CssClass="button" /><br />
                    <asp:Label ID="lblToDate" runat="server" Text="To:" />
                    <asp:TextBox ID="txtInquiryToDate" runat="server" Width="90" />
                    <ajaxToolkit:CalendarExtender ID="CalendarExtender3" runat="server" TargetControlID="txtInquiryToDate" />
                    <asp:CheckBox ID="chkInquiryAdminAllTrans" runat="server" Text="All users" AutoPostBack="True" />
                    <asp:Button ID="btnInquirySearch" runat="server" Text="Search" CssClass="button" />
                    <asp:Label ID="lblInquirySearchMsg" runat="server" CssClass="message" />
                    <asp:GridView ID="grdInquiry" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" CssClass="grid" SelectedRowStyle-CssClass="gridSelected">
                        <Columns>
                            <asp:CommandField ShowSelectButton="True" />
                            <asp:BoundField DataField="Trans_ID" HeaderText="ID" SortExpression="Trans_ID" />
                            <asp:BoundField DataField="System_Date_Time_DT" HeaderText="Date" />
                            <asp:BoundField DataField="Carrier_Name_VC" HeaderText="Carrier" />
                            <asp:BoundField DataField="Class_VC" HeaderText="Class" />
                            <asp:BoundField DataField="Ship_To_Name_VC" HeaderText="Ship To" SortExpression="Ship_To_Name_VC" />
                            <asp:BoundField DataField="Tracking_Number_VC" HeaderText="Tracking" />
                        </Columns>
                    </asp:GridView>
                    <asp:ObjectDataSource ID="odsInquiry" runat="server" TypeName="AlvoTor.CData" SelectMethod="SearchTransactions" SelectCountMethod="GetTransactionsSearchResultsCount" EnablePaging="True" SortParameterName="sortExpression">
                        <SelectParameters>
                            <asp:ControlParameter Name="searchType" ControlID="ddlInquirySearchType" PropertyName="SelectedValue" Type="Int32" />
                            <asp:SessionParameter Name="userName" SessionField="User" Type="String" />
                            <asp:ControlParameter Name="adminAllTrans" ControlID="chkInquiryAdminAllTrans" PropertyName="Checked" Type="Boolean" />
                            <asp:ControlParameter Name="fromDate" ControlID="txtInquiryFromDate" PropertyName="Text" Type="DateTime" />
                            <asp:ControlParameter Name="toDate" ControlID="txtInquiryToDate" PropertyName="Text" Type="DateTime" />
                        </SelectParameters>
                    </asp:ObjectDataSource>
                    <asp:Button ID="btnInquiryReprint" runat="server" Text="Reprint" CssClass="button" />
                    <asp:Button ID="btnInquiryGetSignature" runat="server" Text="Get Signature" CssClass="button" />
                    <asp:Button ID="btnInquiryDemoGetSignature" runat="server" Text="Demo Signature" CssClass="button" />
                    <asp:Button ID="btnInquiryTrackIt" runat="server" Text="Track It" CssClass="button" />
                </asp:Panel>
                <div class="section">
                    <asp:Label ID="lblTransDetail" runat="server" Text="Transaction Detail" CssClass="sectionHeader" />
                    <asp:HiddenField ID="hdnInqCarrierNum" runat="server" /><br />
                    RTS ID: <asp:TextBox ID="txtInqRTSId" runat="server" CssClass="readonly" />
                    Tracking: <asp:TextBox ID="txtInqTracking" runat="server" CssClass="readonly" />
                    Pieces: <asp:TextBox ID="txtInqTotalPieces" runat="server" CssClass="readonly" Width="40" /><br />
                    Created: <asp:TextBox ID="txtInqDateCreated" runat="server" CssClass="readonly" />
                    Service: <asp:TextBox ID="txtInqService" runat="server" CssClass="readonly" />
                    Weight: <asp:TextBox ID="txtInqTotWt" runat="server" CssClass="readonly" Width="60" /><br />
                    Processed: <asp:TextBox ID="txtInqDateProcessed" runat="server" CssClass="readonly" />
                    Ship To: <asp:TextBox ID="txtInqShipTo" runat="server" CssClass="readonly" />
                    Charges: <asp:TextBox ID="txtInqTotCharges" runat="server" CssClass="readonly" Width="60" />
                </div>
            </ContentTemplate>
            </asp:UpdatePanel>
        </ContentTemplate>
        </ajaxToolkit:TabPanel>
        </ajaxToolkit:TabContainer>
        <asp:Panel ID="pnlAddValidation" runat="server" CssClass="popup">
            <asp:UpdatePanel ID="upnlAddValidation" runat="server" UpdateMode="Conditional">
            <ContentTemplate>
                <asp:Label ID="Label7" runat="server" Text="Address Validation" CssClass="sectionHeader" /><br />
                <asp:Label ID="Label8" runat="server" Text="Validated address:" />
                <asp:Literal ID="ltlCleanAddress" runat="server" /><br />
                <asp:Label ID="Label9" runat="server" Text="Address as entered:" />
                <asp:Literal ID="ltlDirtyAddress" runat="server" /><br />
                <asp:Label ID="Label10" runat="server" Text="Accept:" />
                <asp:Button ID="btnAcceptClean" runat="server" Text="Accept Validated" CssClass="button" />
                <asp:Panel ID="pnlAVError" runat="server">
                    <asp:Label ID="Label11" runat="server" Text="or" />
                    <asp:Button ID="btnAcceptDirty" runat="server" Text="Keep As Entered" CssClass="button" />
                </asp:Panel>
                <asp:Literal ID="ltlResults" runat="server" />
                <asp:Panel ID="pnlAccumailExpiration" runat="server">
                    <asp:Label ID="lblAccumailExpiration" runat="server" CssClass="message" />
                </asp:Panel>
                <asp:HiddenField ID="hdnAVResFlag" runat="server" />
                <asp:HiddenField ID="hdnRDIResponse" runat="server" />
                <asp:Button ID="btnRDIResponse" runat="server" CssClass="hidden" />
                <asp:Button ID="btnFake3" runat="server" CssClass="hidden" />
                <ajaxToolkit:ModalPopupExtender ID="mpeAddValidation" runat="server" TargetControlID="btnFake3" PopupControlID="pnlAddValidation" BackgroundCssClass="modalBackground" />
            </ContentTemplate>
            </asp:UpdatePanel>
        </asp:Panel>
        <asp:Panel ID="pnlRTSFooter" runat="server" CssClass="footer">
            <asp:Label ID="Label13" runat="server" Text="EMS WebView" />
            <asp:Label ID="lblVersion" runat="server" />
            <asp:HyperLink ID="hplRTSConfig" runat="server" NavigateUrl="~/Config.aspx" Text="Configure" />
            <asp:Label ID="lblRTSCopyright" runat="server" /><br />
            <asp:Label ID="lblLinks" runat="server" />
            <asp:HyperLink ID="hplLink1" runat="server" Target="_blank" />
            <asp:HyperLink ID="hplLink2" runat="server" Target="_blank" />
            <asp:HyperLink ID="hplLink3" runat="server" Target="_blank" />
            <asp:HyperLink ID="hplLink4" runat="server" Target="_blank" />
        </asp:Panel>
    </form>
</body>
</html>
