<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.SystemFormats" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="ddPhoneNumberFormat" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Button ID="btnUpdate" runat="server" Text="btnUpdate" />
  <asp:CheckBox ID="chkUnformatted" runat="server" Text="chkUnformatted" />
  <asp:CheckBox ID="chkSplitExtension" runat="server" Text="chkSplitExtension" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:DropDownList ID="ddDateFormat" runat="server">
    <asp:ListItem Value="MM/dd/yyyy" Text="MM/dd/yyyy" />
    <asp:ListItem Value="dd/MM/yyyy" Text="dd/MM/yyyy" />
  </asp:DropDownList>
  <asp:Label ID="Label3" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:DropDownList ID="ddCurrencyFormat" runat="server" />
  <asp:DropDownList ID="ddCurrencySample" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="lblSampleCurrencyFormat" runat="server" />
  <asp:Panel ID="Panel6" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Button ID="btnrestoreDefault" runat="server" Text="btnrestoreDefault" />
  <asp:Panel ID="Panel7" runat="server" />
  <asp:CheckBox ID="chkShowdecimaltoRight" runat="server" Text="chkShowdecimaltoRight" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:DropDownList ID="ddTimeFormat" runat="server">
    <asp:ListItem Value="hh:mm tt" Text="hh:mm tt" />
    <asp:ListItem Value="HH:mm" Text="HH:mm" />
  </asp:DropDownList>
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
