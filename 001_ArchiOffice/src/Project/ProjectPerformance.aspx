<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectPerformance" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlQuickview" runat="server"></asp:Panel>
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:TextBox ID="txtProjNo" runat="server" />
  <asp:Label ID="lblProjName" runat="server" />
  <asp:TextBox ID="txtProjName" runat="server" />
  <asp:LinkButton ID="lnkBillingClient" runat="server" Text="lnkBillingClient" />
  <asp:TextBox ID="txtBillingClient" runat="server" />
  <asp:Label ID="lblTotalCostToDate" runat="server" />
  <asp:TextBox ID="txtTotalCostToDate" runat="server" />
  <asp:Label ID="lblNetBillPlusMarkup" runat="server" />
  <asp:TextBox ID="txtNetBillPlusMarkup" runat="server" />
  <asp:Label ID="viewType" runat="server" />
  <asp:RadioButton ID="radioAccured" runat="server" GroupName="viewType" AutoPostBack="true" />
  <asp:RadioButton ID="radioCash" runat="server" GroupName="viewType" AutoPostBack="true" />
  <asp:Label ID="lblTotalAccuredProfit" runat="server" />
  <asp:TextBox ID="txtTotalAccuredProfit" runat="server" />
  <asp:Label ID="lblProfitability" runat="server" />
  <asp:TextBox ID="txtProfitability" runat="server" />
  <asp:Button ID="btnRefresh" runat="server" Text="btnRefresh" />
  <asp:GridView ID="gridBasicServices" runat="server">
    <Columns><asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices1" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView>
  <asp:GridView ID="gridAdditionalServices" runat="server">
    <Columns><asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices1" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView>
  <asp:Label ID="lblBCostToDate" runat="server" />
  <asp:Label ID="lblBBilledToDate" runat="server" />
  <asp:Label ID="lblBTotalBilled" runat="server" />
  <asp:Label ID="lblATotTotalHours" runat="server" />
  <asp:Label ID="lblATotBudHours" runat="server" />
  <asp:Label ID="lblATotOverBudHours" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
