<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Dashboard" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head><title>Home</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <div id="info" runat="server" visible="false"><asp:Label ID="lblMainMessage" runat="server" /></div>
  <a href="ReportCenter.aspx?LoadApp=ReportCenter" target="_blank">Report Center</a>
  <asp:Panel ID="pnlBottom" runat="server">
    <span id="Label5" runat="server">Show</span>
    <asp:CheckBox ID="chkTE" runat="server" Text="Time and Expense" Checked="true" />
    <asp:CheckBox ID="chkAandM" runat="server" Text="Appointments and Milestones" Checked="true" />
    <asp:CheckBox ID="chkToDo" runat="server" Text="To Do" Checked="true" />
    <asp:CheckBox ID="chkNews" runat="server" Text="News" Checked="true" />
    <asp:CheckBox ID="chkContacts" runat="server" Text="Contacts" Checked="true" />
    <asp:CheckBox ID="chkProjects" runat="server" Text="Projects" Checked="true" />
    <asp:CheckBox ID="chkProjectsPerformance" runat="server" Text="Project Performance" />
    <asp:CheckBox ID="chkConnectedUsers" runat="server" Text="Connected Users" />
    <asp:CheckBox ID="chkInvoicing" runat="server" Text="Invoicing" />
    <asp:CheckBox ID="chkProfitability" runat="server" Text="Profitability" />
    <asp:CheckBox ID="chkAR" runat="server" Text="Accounts Receivable" />
    <asp:CheckBox ID="chkRealization" runat="server" Text="Realization" />
    <asp:CheckBox ID="chkTEChart" runat="server" Text="Time and Expense Chart" />
    <asp:CheckBox ID="chkHours" runat="server" Text="Hours" />
    <asp:CheckBox ID="chkPayments" runat="server" Text="Payments" />
  </asp:Panel>

  <h3>News</h3>
  <asp:DataList ID="DL_NewsAndUpdates" runat="server">
    <ItemTemplate><%# Eval("pw") %></ItemTemplate>
  </asp:DataList>

  <h3 id="Label7" runat="server">Contacts</h3>
  <asp:LinkButton ID="LinkButton1" runat="server" Text="New" />
  <asp:LinkButton ID="LinkButton3" runat="server" Text="List" />
  <asp:LinkButton ID="LinkButton2" runat="server" Text="Find" />
  <asp:GridView ID="grid_Contacts" runat="server" AllowSorting="true" />
  <div id="divInfoContacts" runat="server">No contacts</div>

  <h3 id="Label2" runat="server">Appointments and Milestones</h3>
  <asp:TextBox ID="txt_AandM" runat="server" AutoPostBack="true" />
  <asp:CheckBox ID="chkbxActiveProjectsOnly" runat="server" Text="Active projects only" />
  <div id="Div12" runat="server"></div>
  <asp:LinkButton ID="lnk_NewAppointment" runat="server" Text="New" />
  <asp:LinkButton ID="lnk_ListAppointment" runat="server" Text="List" />
  <asp:LinkButton ID="lnk_FindAppointment" runat="server" Text="Find" />
  <asp:GridView ID="grid_Appointments_Dashboard" runat="server" AllowSorting="true" />
  <div id="divInfoAppointments" runat="server">No appointments or milestones</div>
  <asp:Label ID="lblTotalEvents" runat="server" Text="Total:" />
  <asp:Label ID="lblTotalEventsDisplay" runat="server" />

  <h3 id="lblcurrentform" runat="server">Time and Expense</h3>
  <asp:TextBox ID="txt_TEDate" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnk_NewTE" runat="server" Text="New" />
  <asp:LinkButton ID="lnk_ListTE" runat="server" Text="List" />
  <asp:LinkButton ID="lnk_FindTE" runat="server" Text="Find" />
  <asp:GridView ID="grid_TimeAndExpense_Dashboard" runat="server" AllowSorting="true" />
  <div id="divInfoTE" runat="server">No slips</div>
  <asp:Label ID="lblTotalsTE" runat="server" Text="Totals:" />
  <asp:Label ID="lblTotalHrs" runat="server" />
  <asp:Label ID="lblTotalExp" runat="server" />

  <h3 id="Label8" runat="server">Projects</h3>
  <asp:LinkButton ID="LinkButton4" runat="server" Text="New" />
  <asp:LinkButton ID="LinkButton6" runat="server" Text="List" />
  <asp:LinkButton ID="LinkButton5" runat="server" Text="Find" />
  <asp:GridView ID="grid_Projects" runat="server" AllowSorting="true" />
  <div id="divInfoProjects" runat="server">No projects</div>

  <h3 id="Label1" runat="server">To Do</h3>
  <asp:TextBox ID="txt_TodoDate" runat="server" AutoPostBack="true" />
  <asp:CheckBox ID="chkbxActiveProjectsOnly_ToDoList" runat="server" Text="Active projects only" />
  <div id="Div8" runat="server"></div>
  <asp:LinkButton ID="lnk_NewToDo" runat="server" Text="New" />
  <asp:LinkButton ID="lnk_ListToDo" runat="server" Text="List" />
  <asp:LinkButton ID="lnk_FindToDo" runat="server" Text="Find" />
  <asp:GridView ID="grid_ToDo_Dashboard" runat="server" AllowSorting="true" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="event_id" HeaderText="ID" SortExpression="E.event_id" />
      <asp:BoundField DataField="project_number" HeaderText="Project Number" SortExpression="p.project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="p.project_name" />
      <asp:BoundField DataField="name" HeaderText="To Do" SortExpression="E.name" />
      <asp:BoundField DataField="project_id" HeaderText="Project ID" />
      <asp:TemplateField HeaderText="Done"><ItemTemplate><asp:CheckBox ID="chk_Status" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <div id="divInfoToDo" runat="server">No to-dos</div>
  <asp:Label ID="lblTotalsToDo" runat="server" Text="Total:" />
  <asp:Label ID="lblTotalsToDoDisplay" runat="server" />

  <h3 id="Label10" runat="server" onclick="fp_ChartFilters('00000000-0000-0000-0000-000000000000', 'ProjPerformance')">Project Performance</h3>
  <asp:RadioButton ID="chkbxProjectPerformaceCash" runat="server" GroupName="ProjectPerformance" Text="Cash" Checked="true" />
  <asp:RadioButton ID="chkbxProjectPerformaceAccured" runat="server" GroupName="ProjectPerformance" Text="Accrued" />
  <div id="div5" runat="server">
    <asp:GridView ID="grid_project_performance" runat="server" AllowSorting="true" />
    <asp:Label ID="Label17" runat="server" Text="Totals:" />
    <asp:Label ID="lblCost" runat="server" />
    <asp:Label ID="lblPayment" runat="server" />
    <asp:Label ID="lblProfit" runat="server" />
    <asp:Label ID="lblProfitPercnt" runat="server" />
  </div>
  <div id="div7" runat="server">
    <asp:GridView ID="gridProjectPerformanceAccured" runat="server" AllowSorting="true" />
    <asp:Label ID="lblCostAccured" runat="server" />
    <asp:Label ID="lblPaymentAccured" runat="server" />
    <asp:Label ID="lblProfitAccured" runat="server" />
    <asp:Label ID="lblProfitPercntAccured" runat="server" />
  </div>

  <h3>Connected Users</h3>
  <asp:GridView ID="grdConnectedUsers" runat="server" AllowSorting="true" />

  <h3 id="Label3" runat="server" onclick="fp_ChartFilters('DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D', 'Invoicing')">Invoicing</h3>
  <iframe id="frameInv" runat="server" src="Invoicing.aspx"></iframe>
  <h3 id="Label6" runat="server" onclick="fp_ChartFilters('3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', 'AR')">Accounts Receivable</h3>
  <iframe id="frameAR" runat="server" src="AccountsReceivable.aspx"></iframe>
  <h3 id="Label11" runat="server" onclick="fp_ChartFilters('8F517A2F-664D-493F-8126-39B14DEEB9BE', 'Hrs')">Hours</h3>
  <iframe id="frameHR" runat="server" src="HumanResources.aspx"></iframe>
  <h3 id="Label12" runat="server" onclick="fp_ChartFilters('281CD783-2A42-4F31-ADAB-7F29CC6C61CA', 'TE')">Time and Expense Chart</h3>
  <iframe id="frameTE" runat="server" src="TimeExpense.aspx"></iframe>
  <h3 id="Label4" runat="server" onclick="fp_ChartFilters('969EA518-5D3C-4FC1-AAF7-629D435A1206', 'Profitability')">Profitability</h3>
  <iframe id="frameProfitability" runat="server" src="Profitability.aspx"></iframe>
  <h3 id="Label9" runat="server" onclick="fp_ChartFilters('1987C174-A270-481B-851C-950A984BC779', 'Realization')">Realization</h3>
  <iframe id="frameRealization" runat="server" src="Realisation.aspx"></iframe>
  <h3 id="Label15" runat="server" onclick="fp_ChartFilters('C369D719-AC6D-4004-96A3-5DE1B76E67B6', 'Payments')">Payments</h3>
  <iframe id="frmPayments" runat="server" src="Payments.aspx"></iframe>

  <div id="Div13" runat="server">Time zone</div>
  <asp:DropDownList ID="ddTimeZone" runat="server" />
  <asp:HiddenField ID="hdnTimezone" runat="server" />

  <asp:Panel ID="crInfocontainer" runat="server">
    <asp:Label ID="lblDateRange" runat="server" Text="Date range" />
    <uc:DateTimeRangeSelector ID="ChartsDateRange" runat="server" />
    <asp:CheckBox ID="chkExcludeCM" runat="server" Text="Exclude current month" />
    <asp:Label ID="lblPrincipal" runat="server" Text="Principal" />
    <asp:TextBox ID="txtPrincipal" runat="server" />
    <asp:CheckBoxList ID="chkPrincipal" runat="server" />
    <asp:CheckBoxList ID="chkPrincipalPP" runat="server" />
    <asp:Label ID="lblDepartment" runat="server" Text="Department" />
    <asp:TextBox ID="txtDepartment" runat="server" />
    <asp:CheckBoxList ID="chkDepartment" runat="server" />
    <asp:CheckBox ID="chkActiveProjects" runat="server" Text="Active projects only" />
    <asp:Label ID="lblLeader" runat="server" Text="Project leader" />
    <asp:TextBox ID="txtLeader" runat="server" />
    <asp:CheckBoxList ID="chkLeader" runat="server" />
    <asp:Label ID="Label13" runat="server" Text="Charge" />
    <asp:RadioButtonList ID="rdlCharge" runat="server">
      <asp:ListItem Value="0" Selected="True">All</asp:ListItem>
      <asp:ListItem Value="1">Charge</asp:ListItem>
      <asp:ListItem Value="2">No Charge</asp:ListItem>
    </asp:RadioButtonList>
    <asp:Label ID="Label14" runat="server" Text="Reimbursable" />
    <asp:RadioButtonList ID="rdlReimbursable" runat="server">
      <asp:ListItem Value="0" Selected="True">All</asp:ListItem>
      <asp:ListItem Value="1">Reimbursable</asp:ListItem>
      <asp:ListItem Value="2">Non-Reimbursable</asp:ListItem>
    </asp:RadioButtonList>
    <asp:HiddenField ID="hdn_charId" runat="server" />
    <asp:Button ID="btnSaveFilters" runat="server" Text="Save Filters" />
  </asp:Panel>

  <asp:HiddenField ID="hdnDashboardState" runat="server" />
  <asp:HiddenField ID="hdnFilters_Invoicing" runat="server" />
  <asp:HiddenField ID="hdnFilters_Profitability" runat="server" />
  <asp:HiddenField ID="hdnFilters_AR" runat="server" />
  <asp:HiddenField ID="hdnFilters_TE" runat="server" />
  <asp:HiddenField ID="hdnFilters_Hrs" runat="server" />
  <asp:HiddenField ID="hdnFilters_Realization" runat="server" />
  <asp:HiddenField ID="hdnFilters_Payments" runat="server" />
  <asp:HiddenField ID="hndGrdSortExp" runat="server" />
  <asp:HiddenField ID="hdnFilters_ProjPerformance" runat="server" />
  <asp:HiddenField ID="hdnWaitTime" runat="server" />
</form>
</body>
</html>
