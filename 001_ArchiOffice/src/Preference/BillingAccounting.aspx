<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.BillingAccounting" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label12" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:DataGrid ID="gridExpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="account_code_id" Visible="false" />
      <asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("name") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Price"><ItemTemplate><asp:TextBox ID="txtPrice" runat="server" Text='<%# Eval("default_amount") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Cost Rate"><ItemTemplate><asp:TextBox ID="txtCostRate" runat="server" Text='<%# Eval("cost_rate") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Emp. Reimb."><ItemTemplate><asp:CheckBox ID="chkEmpReimb" runat="server" Checked='<%# Convert.ToBoolean(Eval("emp_reimbursable")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Quantity"><ItemTemplate><asp:TextBox ID="txtQuantity" runat="server" Text='<%# Eval("default_quantity") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Markup"><ItemTemplate><asp:CheckBox ID="chkMarkup" runat="server" Checked='<%# Convert.ToBoolean(Eval("mark_up")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Delete"><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="code" HeaderText="Code" Visible="false" />
      <asp:BoundColumn DataField="mark_up" Visible="false" />
      <asp:BoundColumn DataField="IsUsed" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnDecimalSeparator" runat="server" />
  <asp:HiddenField ID="hdnTemp" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
</form>
</body>
</html>
