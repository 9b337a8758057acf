<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectSlips" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <div id="Div_TopToolbar" runat="server"></div>
  <asp:Label ID="lblSlipType" runat="server" />
  <asp:RadioButton ID="radTime" runat="server" />
  <asp:RadioButton ID="radExpense" runat="server" />
  <asp:CheckBox ID="chkSlipRequireApproval" runat="server" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:GridView ID="gridEmployee" runat="server" />
  <asp:GridView ID="gridexpense" runat="server" />
  <asp:LinkButton ID="lnkclearfilterleft" runat="server" Text="lnkclearfilterleft" />
  <asp:Image ID="ImageButton1" runat="server" />
  <asp:Image ID="ImageButton4" runat="server" />
  <asp:Label ID="lblExpenseTotal" runat="server" />
  <asp:GridView ID="gridHours" runat="server" />
  <asp:GridView ID="gridphaseexpense" runat="server" />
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
