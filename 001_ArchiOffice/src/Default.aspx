<%@ Page AutoEventWireup="false" Inherits="ArchiOffice._Default" %>
<html>
<head><title>Login</title>
<script type="text/javascript" src="Scripts/ArchiOffice.js"></script>
</head>
<body>
<form runat="server"><%-- the designer's field "form" is left unbound: under Mono its ID would clash with Page.Form --%>
  <div id="info" runat="server"><asp:Label ID="lblPatchUpdateMessage" runat="server" /></div>
  <div id="divSessionExpired" runat="server" visible="false">Your session has expired. Please log in again.</div>
  <asp:Label ID="lblCompanyName" runat="server" />
  <asp:Label ID="lblCurrentVersion" runat="server" />
  <p>User name <asp:TextBox ID="txtUserName" runat="server" /></p>
  <p>Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
  <asp:HiddenField ID="HiddenUserName" runat="server" />
  <asp:ImageButton ID="ibOk" runat="server" AlternateText="OK" />
  <asp:ImageButton ID="ibCancel" runat="server" AlternateText="Cancel" />
  <asp:Label ID="lblStatus" runat="server" />
  <asp:Panel ID="pnlEvalAlert" runat="server">
    <asp:Label ID="lblEvalMsg" runat="server" />
    <asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to buy" />
    <asp:LinkButton ID="lnkLicense" runat="server" Text="License" />
  </asp:Panel>
  <asp:LinkButton ID="lnkStartUpOptions" runat="server" Text="Startup options" />
</form>
</body>
</html>
