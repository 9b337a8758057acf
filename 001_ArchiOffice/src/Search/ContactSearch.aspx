<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ContactSearch" %>
<html>
<head runat="server"><title>Contact search</title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlmain" runat="server">
<asp:Panel ID="panelContactSearch" runat="server">
  Contact name <asp:TextBox ID="txtcontact_name" runat="server" />
  Company <asp:TextBox ID="txtcompany_name" runat="server" />
  Job title <asp:TextBox ID="txtjob_title" runat="server" />
  Contact type <asp:TextBox ID="txtcontact_type" runat="server" />
  <asp:Button ID="btnsearch" runat="server" Text="Search" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
