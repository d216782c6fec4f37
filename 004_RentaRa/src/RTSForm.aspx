<%@ Page Language="VB" Inherits="RentaRa.RTSForm" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>EMS WebView - Request To Ship</title>
    <link href="Styles/RentaRa.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="form1" runat="server">
        <div class="rtsForm">
            <h2>Request To Ship</h2>
            <input type="button" value="Print" class="button noPrint" onclick="window.print();" />
            <table>
                <tr><td class="formLabel">Ship Date:</td><td><asp:Label ID="lblShipDate" runat="server" /></td></tr>
                <tr><td class="formLabel">Requested By:</td><td><asp:Label ID="lblSender" runat="server" /></td></tr>
                <tr><td colspan="2"><asp:Image ID="imgBarcode" runat="server" AlternateText="RTS barcode" /><br /><asp:Label ID="lblRTSNumber" runat="server" CssClass="rtsNumber" /></td></tr>
            </table>
            <asp:Panel ID="pnlAcct1" runat="server" CssClass="formRow"><span id="lblAcct1Field" runat="server" class="formLabel">Account 1:</span> <asp:Label ID="lblAccount1" runat="server" /></asp:Panel>
            <asp:Panel ID="pnlAcct2" runat="server" CssClass="formRow"><span id="lblAcct2Field" runat="server" class="formLabel">Account 2:</span> <asp:Label ID="lblAccount2" runat="server" /></asp:Panel>
            <asp:Panel ID="pnlAcct3" runat="server" CssClass="formRow"><span id="lblAcct3Field" runat="server" class="formLabel">Account 3:</span> <asp:Label ID="lblAccount3" runat="server" /></asp:Panel>
            <asp:Panel ID="pnlFormShipTo" runat="server" CssClass="formRow">
                <span class="formLabel">Ship To:</span><br />
                <asp:Label ID="lblShipToAttn" runat="server" /><asp:Label ID="lblShipToName" runat="server" /><asp:Label ID="lblShipToAdd1" runat="server" /><asp:Label ID="lblShipToAdd2" runat="server" /><asp:Label ID="lblShipToAdd3" runat="server" />
                <asp:Label ID="lblShipToCity" runat="server" /> <asp:Label ID="lblShipToState" runat="server" /> <asp:Label ID="lblShipToZIP" runat="server" />
            </asp:Panel>
            <asp:Panel ID="pnlCarrier" runat="server" CssClass="formRow"><span class="formLabel">Service Requested:</span> <asp:Label ID="lblClass" runat="server" /></asp:Panel>
            <asp:Panel ID="pnlNotes" runat="server" CssClass="formRow">
                <span id="lblNotesField" runat="server" class="formLabel">Shipping Notes:</span><br />
                <asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" ReadOnly="true" Rows="4" Columns="60" />
            </asp:Panel>
        </div>
    </form>
</body>
</html>
