<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersDashBoardsDefault" %>
<html>
<head runat="server"><title>Default home screens</title></head>
<body>
<form id="form1" runat="server">
  <asp:DataGrid ID="gridHomeScreens" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="home_id" Visible="false" />
      <asp:BoundColumn DataField="home_name" HeaderText="Home screen" />
      <asp:TemplateColumn HeaderText="Default"><ItemTemplate><asp:CheckBox ID="chkDefault" runat="server" Checked='<%# Convert.ToString(Eval("flag_system")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Button ID="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
