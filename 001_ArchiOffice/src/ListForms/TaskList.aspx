<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TaskList" %>
<html>
<head runat="server"><title>Tasks</title></head>
<body>
<form id="form1" runat="server">
  <a href="../Search/ChecklistTask_Search.aspx">Search</a>
  <asp:GridView ID="grdTasks" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:HyperLinkField DataTextField="task" DataNavigateUrlFields="project_task_id" DataNavigateUrlFormatString="../Project/ProjectCheckListTaskView.aspx?Task_Id={0}" HeaderText="Task" />
      <asp:BoundField DataField="status" HeaderText="Status" />
      <asp:BoundField DataField="budget_start_date" HeaderText="Start" />
      <asp:BoundField DataField="budget_complete_date" HeaderText="Complete" />
      <asp:BoundField DataField="project_number" HeaderText="Project" />
      <asp:BoundField DataField="project_name" HeaderText="Project name" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
