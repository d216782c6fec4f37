<%@ Page Language="VB" Inherits="RentaRa.Config" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>EMS WebView - Configuration</title>
    <link href="Styles/RentaRa.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/RentaRa.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Panel ID="pnlConfigHeader" runat="server" CssClass="header">
            <span class="title">EMS WebView Configuration</span>
            <asp:Label ID="lblVersion" runat="server" CssClass="version" />
            <asp:Button ID="btnLogout" runat="server" Text="Logout" CssClass="linkButton" />
        </asp:Panel>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
            <asp:Panel ID="Panel4" runat="server" CssClass="configButtons">
                <asp:HyperLink ID="hplBackToRTS" runat="server" NavigateUrl="Default.aspx" CssClass="link" Text="Back to Request To Ship" />
                <asp:Button ID="btnSaveConfigHdr" runat="server" Text="Save" CssClass="button" /> <asp:Button ID="btnCancelConfigHdr" runat="server" Text="Cancel" CssClass="button" /> <asp:Button ID="btnRestoreConfigHdr" runat="server" Text="Restore Defaults" CssClass="button" /><br />
                <asp:Label ID="lblMessageHdr" runat="server" CssClass="message" />
            </asp:Panel>
            <asp:Panel ID="Panel1" runat="server" CssClass="configSection" GroupingText="General">
              <table>
                <tr><td class="configLabel"><asp:Label ID="Label74" runat="server" Text="Default Shipper:" /></td><td><asp:DropDownList ID="ddlShippers" runat="server" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label14" runat="server" Text="Default Domestic Class:" /></td><td><asp:DropDownList ID="ddlDomClasses" runat="server" /> <asp:Label ID="lblClassHelp" runat="server" Text="?" CssClass="helpLabel" /><ajaxToolkit:HoverMenuExtender ID="HoverMenuExtender2" runat="server" TargetControlID="lblClassHelp" PopupControlID="pnlClassHelp" PopupPosition="Right" /><asp:Panel ID="pnlClassHelp" runat="server" CssClass="helpPanel">The class of service selected on the Request To Ship page when it opens.</asp:Panel></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label46" runat="server" Text="Default International Class:" /></td><td><asp:DropDownList ID="ddlIntlClasses" runat="server" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label13" runat="server" Text="Display Rates:" /></td><td><asp:RadioButtonList ID="rblDisplayRates" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList> <asp:Label ID="lblRatesHelp" runat="server" Text="?" CssClass="helpLabel" /><ajaxToolkit:HoverMenuExtender ID="HoverMenuExtender1" runat="server" TargetControlID="lblRatesHelp" PopupControlID="pnlRateHelp" PopupPosition="Right" /><asp:Panel ID="pnlRateHelp" runat="server" CssClass="helpPanel">Show the rate of the selected carrier and class on the Request To Ship page.</asp:Panel></td></tr>
              </table>
              <div id="divUspsCertForms" runat="server">
              <table>
                <tr><td class="configLabel"><asp:Label ID="Label63" runat="server" Text="Enable USPS Certified Forms:" /></td><td><asp:RadioButtonList ID="rblEnableCertForms" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label68" runat="server" Text="Certified Forms URL:" /></td><td><asp:TextBox ID="txtUSPSCertUrl" runat="server" CssClass="configText" /> <asp:Button ID="btnTestUSPSUrl" runat="server" Text="Test URL" CssClass="button" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label64" runat="server" Text="Login ID:" /></td><td><asp:TextBox ID="txtUSPSLoginId" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label65" runat="server" Text="Sender ID:" /></td><td><asp:TextBox ID="txtUSPSSenderId" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label66" runat="server" Text="E-mail:" /></td><td><asp:TextBox ID="txtUSPSEmail" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label67" runat="server" Text="DUNS Number:" /></td><td><asp:TextBox ID="txtUSPSDuns" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label62" runat="server" Text="Optional Label:" /></td><td><asp:RadioButtonList ID="rblOptionalLabel" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Label 1" Value="0" /><asp:ListItem Text="Label 2" Value="1" /><asp:ListItem Text="Label 3" Value="2" /><asp:ListItem Text="None" Value="3" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label71" runat="server" Text="Enable LCD 811 Form:" /></td><td><asp:RadioButtonList ID="rblEnableLCD811" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label70" runat="server" Text="LCD 811 Version:" /></td><td><asp:RadioButtonList ID="rblLCDVersion" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Version 1" Value="0" /><asp:ListItem Text="Version 2" Value="1" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label69" runat="server" Text="Enable CEL 43 Form:" /></td><td><asp:RadioButtonList ID="rblEnableCEL43" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList> <asp:Button ID="btnFormTest" runat="server" Text="Test Form" CssClass="button" /></td></tr>
              </table>
              </div>
              <table>
                <tr><td class="configLabel"><asp:Label ID="Label72" runat="server" Text="E-mail Notification" /> <asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="#" Text="" /></td><td><asp:Label ID="lblEmailHelp" runat="server" Text="?" CssClass="helpLabel" /><ajaxToolkit:HoverMenuExtender ID="HoverMenuExtender3" runat="server" TargetControlID="lblEmailHelp" PopupControlID="pnlEmailHelp" PopupPosition="Right" /><asp:Panel ID="pnlEmailHelp" runat="server" CssClass="helpPanel">An e-mail is sent to the addresses below each time a request is submitted.</asp:Panel></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label1" runat="server" Text="Send E-mail:" /></td><td><asp:RadioButtonList ID="rblEnableEmail" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label53" runat="server" Text="E-mail On Demand:" /></td><td><asp:RadioButtonList ID="rblEmailOnDemand" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label2" runat="server" Text="From Address:" /></td><td><asp:TextBox ID="txtFromAddress" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label47" runat="server" Text="To Address:" /></td><td><asp:TextBox ID="txtToAddress" runat="server" CssClass="configText" /> <asp:Label ID="Label3" runat="server" Text="(separate with ;)" CssClass="hint" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label49" runat="server" Text="CC Address:" /></td><td><asp:TextBox ID="txtCCAddress" runat="server" CssClass="configText" /> <asp:Label ID="Label48" runat="server" Text="(separate with ;)" CssClass="hint" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label35" runat="server" Text="Priority:" /></td><td><asp:DropDownList ID="ddlEmailPriority" runat="server"><asp:ListItem Text="High" Value="HIGH" /><asp:ListItem Text="Normal" Value="NORMAL" /><asp:ListItem Text="Low" Value="LOW" /></asp:DropDownList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label36" runat="server" Text="Subject:" /></td><td><asp:TextBox ID="txtEmailSubject" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label37" runat="server" Text="SMTP Host:" /></td><td><asp:TextBox ID="txtSMTPHost" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label38" runat="server" Text="SMTP Port:" /></td><td><asp:TextBox ID="txtSMTPPort" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label39" runat="server" Text="Use SSL:" /></td><td><asp:RadioButtonList ID="rblSSL" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label40" runat="server" Text="Authentication:" /></td><td><asp:RadioButtonList ID="rblAuthentication" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label41" runat="server" Text="Domain:" /></td><td><asp:TextBox ID="txtAuthDomain" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label42" runat="server" Text="User Name:" /></td><td><asp:TextBox ID="txtAuthUserName" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label43" runat="server" Text="Password:" /></td><td><asp:TextBox ID="txtAuthPassword" runat="server" CssClass="configText" /></td></tr>
              </table>
            </asp:Panel>
            <asp:Panel ID="Panel2" runat="server" CssClass="configSection" GroupingText="Request To Ship">
              <table>
                <tr><td class="configLabel"><asp:Label ID="Label33" runat="server" Text="Default Shipment Type:" /></td><td><asp:DropDownList ID="ddlShipmentType" runat="server"><asp:ListItem Text="Package" Value="PACKAGE" /><asp:ListItem Text="Carrier Envelope" Value="CARRIERENVELOPE" /><asp:ListItem Text="Batch Of Mail" Value="BATCHOFMAIL" /></asp:DropDownList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label50" runat="server" Text="Display Package:" /></td><td><asp:RadioButtonList ID="rblDisplayPackage" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label51" runat="server" Text="Display Carrier Envelope:" /></td><td><asp:RadioButtonList ID="rblDisplayCarEnv" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label52" runat="server" Text="Display Batch Of Mail:" /></td><td><asp:RadioButtonList ID="rblDisplayBatchOfMail" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label45" runat="server" Text="Display Weight:" /></td><td><asp:RadioButtonList ID="rblDisplayWeight" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label34" runat="server" Text="Default Weight Lbs:" /></td><td><asp:TextBox ID="txtWtLbs" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label44" runat="server" Text="Default Weight Ozs:" /></td><td><asp:TextBox ID="txtWtOzs" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label27" runat="server" Text="Display Ship To Address:" /></td><td><asp:RadioButtonList ID="rblDisplayAddSection" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label59" runat="server" Text="Ship To Required:" /></td><td><asp:RadioButtonList ID="rblShipToRequired" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label28" runat="server" Text="Carrier Required:" /></td><td><asp:RadioButtonList ID="rblCarrierRequired" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label55" runat="server" Text="Display Carrier Drop Down:" /></td><td><asp:RadioButtonList ID="rblDisplayCarrierDDL" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label56" runat="server" Text="Display Best Way:" /></td><td><asp:RadioButtonList ID="rblDisplayCarrierBestWay" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label29" runat="server" Text="Display Account 1:" /></td><td><asp:RadioButtonList ID="rblDisplayAcct1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label54" runat="server" Text="Account 1 Required:" /></td><td><asp:RadioButtonList ID="rblAcct1Required" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label12" runat="server" Text="Rename Account 1:" /></td><td><asp:TextBox ID="txtAcct1Rename" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label30" runat="server" Text="Display Account 2:" /></td><td><asp:RadioButtonList ID="rblDisplayAcct2" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label57" runat="server" Text="Account 2 Required:" /></td><td><asp:RadioButtonList ID="rblAcct2Required" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label11" runat="server" Text="Rename Account 2:" /></td><td><asp:TextBox ID="txtAcct2Rename" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label31" runat="server" Text="Display Account 3:" /></td><td><asp:RadioButtonList ID="rblDisplayAcct3" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label58" runat="server" Text="Account 3 Required:" /></td><td><asp:RadioButtonList ID="rblAcct3Required" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label10" runat="server" Text="Rename Account 3:" /></td><td><asp:TextBox ID="txtAcct3Rename" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label32" runat="server" Text="Display Shipping Notes:" /></td><td><asp:RadioButtonList ID="rblDisplayNotes" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label9" runat="server" Text="Rename Shipping Notes:" /></td><td><asp:TextBox ID="txtNotesRename" runat="server" CssClass="configText" /></td></tr>
              </table>
            </asp:Panel>
            <asp:Panel ID="Panel6" runat="server" CssClass="configSection" GroupingText="Address Book">
              <table>
                <tr><td class="configLabel"><asp:Label ID="Label60" runat="server" Text="Edit Address Book Records:" /></td><td><asp:RadioButtonList ID="rblEditAddress" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label4" runat="server" Text="Display Attention:" /></td><td><asp:RadioButtonList ID="rblDisplayAttn" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label61" runat="server" Text="Display Additional E-mails:" /></td><td><asp:RadioButtonList ID="rblDisplayGlobalEmail" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
              </table>
            </asp:Panel>
            <asp:Panel ID="Panel3" runat="server" CssClass="configSection" GroupingText="Links">
              <asp:Label ID="lblLinksHelp" runat="server" Text="?" CssClass="helpLabel" /><ajaxToolkit:HoverMenuExtender ID="HoverMenuExtender4" runat="server" TargetControlID="lblLinksHelp" PopupControlID="pnlLinksHelp" PopupPosition="Right" /><asp:Panel ID="pnlLinksHelp" runat="server" CssClass="helpPanel">Up to four links shown on the Request To Ship page.</asp:Panel>
              <table>
                <tr><td class="configLabel"><asp:Label ID="Label5" runat="server" Text="Display Link 1:" /></td><td><asp:RadioButtonList ID="rblDisplayLink1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label6" runat="server" Text="URL:" /></td><td><asp:TextBox ID="txtLink1URL" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label7" runat="server" Text="Text:" /></td><td><asp:TextBox ID="txtLink1Text" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label8" runat="server" Text="Tool Tip:" /></td><td><asp:TextBox ID="txtLink1ToolTip" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label15" runat="server" Text="Display Link 2:" /></td><td><asp:RadioButtonList ID="rblDisplayLink2" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label16" runat="server" Text="URL:" /></td><td><asp:TextBox ID="txtLink2URL" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label17" runat="server" Text="Text:" /></td><td><asp:TextBox ID="txtLink2Text" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label18" runat="server" Text="Tool Tip:" /></td><td><asp:TextBox ID="txtLink2ToolTip" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label19" runat="server" Text="Display Link 3:" /></td><td><asp:RadioButtonList ID="rblDisplayLink3" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label20" runat="server" Text="URL:" /></td><td><asp:TextBox ID="txtLink3URL" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label21" runat="server" Text="Text:" /></td><td><asp:TextBox ID="txtLink3Text" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label22" runat="server" Text="Tool Tip:" /></td><td><asp:TextBox ID="txtLink3ToolTip" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label23" runat="server" Text="Display Link 4:" /></td><td><asp:RadioButtonList ID="rblDisplayLink4" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Text="Yes" Value="1" /><asp:ListItem Text="No" Value="0" /></asp:RadioButtonList></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label24" runat="server" Text="URL:" /></td><td><asp:TextBox ID="txtLink4URL" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label25" runat="server" Text="Text:" /></td><td><asp:TextBox ID="txtLink4Text" runat="server" CssClass="configText" /></td></tr>
                <tr><td class="configLabel"><asp:Label ID="Label26" runat="server" Text="Tool Tip:" /></td><td><asp:TextBox ID="txtLink4ToolTip" runat="server" CssClass="configText" /></td></tr>
              </table>
            </asp:Panel>
            <asp:Panel ID="Panel5" runat="server" CssClass="configButtons">
                <asp:Button ID="btnSaveConfig" runat="server" Text="Save" CssClass="button" /> <asp:Button ID="btnCancelConfig" runat="server" Text="Cancel" CssClass="button" /> <asp:HyperLink ID="hplBackToRTSFooter" runat="server" NavigateUrl="Default.aspx" CssClass="link" Text="Back to Request To Ship" /> <asp:Button ID="btnRestoreConfig" runat="server" Text="Restore Defaults" CssClass="button" /><br />
                <asp:Label ID="lblMessage" runat="server" CssClass="message" />
            </asp:Panel>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
