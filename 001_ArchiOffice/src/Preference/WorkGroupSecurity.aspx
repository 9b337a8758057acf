<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.WorkGroupSecurity" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:DataGrid ID="gridGroup" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="security_group_id" Visible="false" />
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:TemplateColumn SortExpression="name"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("name") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkDefault" runat="server" Checked='<%# ff_IsNull(Eval("is_default")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="is_default" Visible="false" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="USG_ID" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:Label ID="lblPrivileges" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:DataGrid ID="gridPrivilege" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="security_group_privilege_id" Visible="false" />
      <asp:BoundColumn DataField="name" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkAllowed" runat="server" Checked='<%# ff_IsNull(Eval("is_allowed")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="is_allowed" Visible="false" />
      <asp:BoundColumn DataField="security_privilege_id" Visible="false" />
      <asp:BoundColumn DataField="security_group_id" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
