<%@ Page Language="VB" Inherits="RentaRa.Timeout" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>EMS WebView - Session Timed Out</title>
    <link href="Styles/RentaRa.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="form1" runat="server">
        <h2>Your EMS WebView session has timed out.</h2>
        <a href="Login.aspx">Log in again</a>
        <div class="footer"><asp:Label ID="lblVersion" runat="server" /></div>
    </form>
</body>
</html>
