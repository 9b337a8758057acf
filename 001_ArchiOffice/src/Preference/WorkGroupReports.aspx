<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.WorkGroupReports" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:DataGrid ID="gridGroup" runat="server" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:Label ID="lblPrivileges" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:DataGrid ID="gridReport" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
