<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectSearch" %>
<html>
<head runat="server"><title>Project search</title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlmain" runat="server">
<asp:Panel ID="panelProjectSearch" runat="server">
  Project number <asp:TextBox ID="txtproject_number" runat="server" />
  Project name <asp:TextBox ID="txtproject_name" runat="server" />
  Status <asp:TextBox ID="txtstatus" runat="server" />
  <asp:Button ID="btnsearch" runat="server" Text="Search" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
