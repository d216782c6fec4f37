<%@ Page Language="VB" Inherits="RentaRa.Login" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>EMS WebView - Login</title>
    <link href="Styles/RentaRa.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="Scripts/RentaRa.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Panel ID="pnlLogin" runat="server" CssClass="loginPanel">
            <h2>EMS WebView</h2>
            <asp:Label ID="Label1" runat="server" Text="User Name:" AssociatedControlID="txtUserName" /><br />
            <asp:TextBox ID="txtUserName" runat="server" /><br />
            <asp:Label ID="Label2" runat="server" Text="Password:" AssociatedControlID="txtPassword" /><br />
            <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /><br />
            <asp:DropDownList ID="ddlShippers" runat="server" />
            <asp:UpdatePanel ID="upnlLogin" runat="server">
                <ContentTemplate>
                    <asp:Button ID="btnLogin" runat="server" Text="Login" CssClass="button" /><br />
                    <asp:Label ID="lblMessage" runat="server" CssClass="message" />
                </ContentTemplate>
            </asp:UpdatePanel>
        </asp:Panel>
        <ajaxToolkit:RoundedCornersExtender ID="RoundedCornersExtender1" runat="server" TargetControlID="pnlLogin" Radius="8" />
        <div class="footer">
            <asp:Label ID="lblVersion" runat="server" /><br />
            <asp:Label ID="lblLoginCopyright" runat="server" />
        </div>
    </form>
</body>
</html>
