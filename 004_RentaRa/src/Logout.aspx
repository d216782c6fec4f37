<%@ Page Language="VB" Inherits="RentaRa.Logout" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>EMS WebView - Logged Out</title>
    <link href="Styles/RentaRa.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:Image ID="Image1" runat="server" AlternateText="EMS WebView" />
        <h2>You have been logged out of EMS WebView.</h2>
        <a href="Login.aspx">Log in again</a>
        <div class="footer">
            <asp:Label ID="lblVersion" runat="server" /><asp:Label ID="lblLogoutCopyright" runat="server" />
        </div>
    </form>
</body>
</html>
