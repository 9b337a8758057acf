<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectSlipsFilters" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
  <asp:Label ID="lbldisplayEmpName" runat="server" />
  <asp:Label ID="lbldisplayPhaseName" runat="server" />
  <div id="spanView" runat="server"></div>
  <asp:RadioButton ID="radBasic" runat="server" GroupName="view" AutoPostBack="true" />
  <asp:RadioButton ID="radAdditional" runat="server" GroupName="view" AutoPostBack="true" />
  <asp:RadioButton ID="radBoth" runat="server" GroupName="view" AutoPostBack="true" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <uc:DateTimeRangeSelector ID="drsslip_date" runat="server" />
  <asp:DropDownList ID="ddInvStatus" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlStatus" runat="server" AutoPostBack="true" />
  <asp:DataGrid ID="gridDetails" runat="server" AutoGenerateColumns="false" OnItemDataBound="SlipTimeFooterTotals">
    <Columns>
      <asp:BoundColumn DataField="time_expense_id" />
      <asp:BoundColumn DataField="slip_date" DataFormatString="{0:d}" />
      <asp:BoundColumn DataField="clc_user_name" />
      <asp:BoundColumn DataField="clc_display_phasename" />
      <asp:BoundColumn DataField="clc_display_jobcodename" />
      <asp:BoundColumn DataField="description" />
      <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblHrs" runat="server" Text='<%# Eval("hours") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="total" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_EditTime" runat="server" AlternateText="Edit" /><asp:Label ID="lblUser_ID" runat="server" Text='<%# Eval("user_id") %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:DataGrid ID="gridExpense" runat="server" AutoGenerateColumns="false" OnItemDataBound="SlipExpenseFooterTotals">
    <Columns>
      <asp:BoundColumn DataField="time_expense_id" />
      <asp:BoundColumn DataField="slip_date" DataFormatString="{0:d}" />
      <asp:BoundColumn DataField="name" />
      <asp:BoundColumn DataField="clc_display_phasename" />
      <asp:BoundColumn DataField="clc_display_jobcodename" />
      <asp:BoundColumn DataField="description" />
      <asp:BoundColumn DataField="hours" />
      <asp:BoundColumn DataField="total" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_EditExpense" runat="server" AlternateText="Edit" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblTEHrs" runat="server" />
  <asp:Label ID="lblTETotal" runat="server" />
  <asp:Label ID="lblTESlips" runat="server" />
  <asp:HiddenField ID="hdnviewslipvalue" runat="server" />
  <asp:HiddenField ID="hdnTaskReq" runat="server" />
</form>
</body>
</html>
