<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectCheckListsFilters" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblPhase" runat="server" />
  <asp:DropDownList ID="cmbType" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="cmbResp" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="cmbStatus" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkMain" runat="server" Text="lnkMain" />
  <asp:LinkButton ID="lnkSub" runat="server" Text="lnkSub" />
  <asp:LinkButton ID="lnkMoveUp" runat="server" Text="lnkMoveUp" />
  <asp:LinkButton ID="lnkMoveDown" runat="server" Text="lnkMoveDown" />
  <a id="taskLst" runat="server"></a>
  <asp:GridView ID="gridCheckListBottom" runat="server" AutoGenerateColumns="false" AllowSorting="true" onclick="fp_SelectTask(event)">
  <Columns>
  <asp:BoundField DataField="task" HeaderText="Task" SortExpression="task" />
  <asp:TemplateField HeaderText="Start"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnStatus" runat="server" /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' data-sort='<%# Eval("sort_order") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField HeaderText="End"><ItemTemplate><asp:TextBox ID="txtEndDate" runat="server" Text='<%# Eval("budget_end_date") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField HeaderText="Budget hours"><ItemTemplate><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /></ItemTemplate></asp:TemplateField>
  <asp:BoundField DataField="clc_actual_hours" HeaderText="Actual hours" />
  <asp:TemplateField HeaderText="Status" SortExpression="status"><ItemTemplate><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' /><asp:GridView ID="gridCheckListBottom1" runat="server" AutoGenerateColumns="false" OnRowDataBound="gridCheckListBottomN_RowBound"><Columns>
  <asp:BoundField DataField="task" HeaderText="Task" SortExpression="task" />
  <asp:TemplateField HeaderText="Start"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnStatus" runat="server" /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' data-sort='<%# Eval("sort_order") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField HeaderText="End"><ItemTemplate><asp:TextBox ID="txtEndDate" runat="server" Text='<%# Eval("budget_end_date") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField HeaderText="Budget hours"><ItemTemplate><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /></ItemTemplate></asp:TemplateField>
  <asp:BoundField DataField="clc_actual_hours" HeaderText="Actual hours" />
  <asp:TemplateField HeaderText="Status" SortExpression="status"><ItemTemplate><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' /><asp:GridView ID="gridCheckListBottom2" runat="server" AutoGenerateColumns="false" OnRowDataBound="gridCheckListBottomN_RowBound"><Columns>
  <asp:BoundField DataField="task" HeaderText="Task" SortExpression="task" />
  <asp:TemplateField HeaderText="Start"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnStatus" runat="server" /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' data-sort='<%# Eval("sort_order") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField HeaderText="End"><ItemTemplate><asp:TextBox ID="txtEndDate" runat="server" Text='<%# Eval("budget_end_date") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField HeaderText="Budget hours"><ItemTemplate><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /></ItemTemplate></asp:TemplateField>
  <asp:BoundField DataField="clc_actual_hours" HeaderText="Actual hours" />
  <asp:TemplateField HeaderText="Status" SortExpression="status"><ItemTemplate><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /></ItemTemplate></asp:TemplateField>
  <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' /></ItemTemplate></asp:TemplateField>
  </Columns></asp:GridView></ItemTemplate></asp:TemplateField>
  </Columns></asp:GridView></ItemTemplate></asp:TemplateField>
  </Columns>
  </asp:GridView>
  <asp:Label ID="lblTotBudHrs" runat="server" />
  <asp:Label ID="lblTotActHrs" runat="server" />
  <asp:Label ID="lnkPhaseName" runat="server" />
  <asp:GridView ID="grdTaskType" runat="server" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" />
  <asp:HiddenField ID="hdnSelectedTaskId" runat="server" />
  <asp:HiddenField ID="hdnParentId" runat="server" />
  <asp:HiddenField ID="hdnPhaseId" runat="server" />
  <asp:HiddenField ID="hdnSortOrder" runat="server" />
  <asp:HiddenField ID="hdnNewTaskID" runat="server" />
  <asp:HiddenField ID="hdnPhaseHasChild" runat="server" />
  <asp:HiddenField ID="hdnSubLimit" runat="server" />
  <asp:HiddenField ID="hdnUsedinTE" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
</form>
</body>
</html>
