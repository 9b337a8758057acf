<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectSubmittals" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="ddList" runat="server" />
  <asp:LinkButton ID="btnDefaults" runat="server" Text="btnDefaults" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Panel ID="pnlCSI" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="opt1995" runat="server" Text="opt1995" />
  <asp:RadioButton ID="opt2004" runat="server" Text="opt2004" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:DataGrid ID="gridSubmittals" runat="server" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
