<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectSlips" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <div id="Div_TopToolbar" runat="server"></div>
  <asp:Label ID="lblSlipType" runat="server" />
  <asp:RadioButton ID="radTime" runat="server" GroupName="slipType" />
  <asp:RadioButton ID="radExpense" runat="server" GroupName="slipType" />
  <asp:CheckBox ID="chkSlipRequireApproval" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:GridView ID="gridEmployee" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:LinkButton ID="userName" runat="server" CommandName="Select" Text='<%# Eval("clc_user_name") %>' /><asp:Label ID="lblUser_ID" runat="server" Text='<%# Eval("user_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="user_id" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblHours" runat="server" Text='<%# Eval("hours") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblEmployeeTimeAmount" runat="server" Text='<%# Eval("total") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="gridexpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:ButtonField CommandName="Select" DataTextField="clc_slip_code" />
      <asp:BoundField DataField="account_code_id" />
      <asp:BoundField DataField="hours" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblEmployeeExpenseAmount" runat="server" Text='<%# Eval("total") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="lnkclearfilterleft" runat="server" Text="lnkclearfilterleft" />
  <asp:Image ID="ImageButton1" runat="server" />
  <asp:Image ID="ImageButton4" runat="server" />
  <asp:Label ID="lblExpenseTotal" runat="server" />
  <asp:GridView ID="gridHours" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="phase_name" /><asp:BoundField DataField="clc_budget_hours" /><asp:BoundField DataField="clc_actual_hours" /><asp:BoundField DataField="clc_variance_hours" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblHoursTimeBudget" runat="server" Text='<%# Eval("clc_budget_fees_total") %>' /> <asp:Label ID="lblHoursTimeActual" runat="server" Text='<%# Eval("clc_actual_fees_total") %>' /> <asp:Label ID="lblHoursTimeRem" runat="server" Text='<%# Eval("clc_variance_fees_total") %>' /><asp:GridView ID="gridHours1" runat="server" AutoGenerateColumns="false" OnRowDataBound="gridHoursN_RowBound">
    <Columns>
      <asp:BoundField DataField="phase_name" /><asp:BoundField DataField="clc_budget_hours" /><asp:BoundField DataField="clc_actual_hours" /><asp:BoundField DataField="clc_variance_hours" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblHoursTimeBudget" runat="server" Text='<%# Eval("clc_budget_fees_total") %>' /> <asp:Label ID="lblHoursTimeActual" runat="server" Text='<%# Eval("clc_actual_fees_total") %>' /> <asp:Label ID="lblHoursTimeRem" runat="server" Text='<%# Eval("clc_variance_fees_total") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="gridphaseexpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:ButtonField CommandName="Select" DataTextField="phase_name" />
      <asp:BoundField DataField="project_phase_id" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblTETotal" runat="server" Text='<%# Eval("clc_expenses") %>' /><asp:GridView ID="gridphaseexpense1" runat="server" AutoGenerateColumns="false" OnRowDataBound="gridphaseexpenseN_RowBound">
    <Columns>
      <asp:BoundField DataField="phase_name" /><asp:BoundField DataField="clc_expenses" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblHoursTimeBudget" runat="server" Text='<%# Eval("clc_budget_fees_total") %>' /> <asp:Label ID="lblHoursTimeActual" runat="server" Text='<%# Eval("clc_actual_fees_total") %>' /> <asp:Label ID="lblHoursTimeRem" runat="server" Text='<%# Eval("clc_variance_fees_total") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="lnkclearfilterright" runat="server" Text="lnkclearfilterright" />
  <asp:HiddenField ID="hdnuserid" runat="server" />
  <asp:HiddenField ID="hdnphaseid" runat="server" />
  <asp:HiddenField ID="hdnSliptype" runat="server" />
  <asp:HiddenField ID="hdnParentID" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="hdnviewslipvalue" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
</form>
</body>
</html>
