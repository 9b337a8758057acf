<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectTasks" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label1" runat="server" />
  <asp:TreeView ID="tvPhase" runat="server" />
  <asp:LinkButton ID="cmdAddRoot" runat="server" Text="cmdAddRoot" />
  <asp:LinkButton ID="cmdAddChild" runat="server" Text="cmdAddChild" />
  <asp:LinkButton ID="cmdDeleteTaskType" runat="server" Text="cmdDeleteTaskType" />
  <asp:TreeView ID="tvTask" runat="server" />
  <asp:DropDownList ID="ddTaskType" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="cmdLoadDefaults" runat="server" Text="cmdLoadDefaults" />
  <asp:Panel ID="pnlTaskSub" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Panel ID="pnlSub" runat="server" />
  <asp:TextBox ID="txtTask" runat="server" />
  <asp:Label ID="lblTask" runat="server" />
  <asp:Label ID="lblTaskDetails" runat="server" />
  <asp:TextBox ID="txtTaskDetails" runat="server" />
  <asp:Panel ID="pnlSubSub" runat="server" />
  <asp:Label ID="lblBillRate2" runat="server" />
  <asp:Label ID="lblHours" runat="server" />
  <asp:TextBox ID="txtHours" runat="server" />
  <asp:DataGrid ID="gridUser" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_task_user_id" Visible="false" />
      <asp:BoundColumn DataField="user_id" Visible="false" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkassigned_flag" runat="server" Checked='<%# ff_IsNull(Eval("assigned_flag")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_user_name" />
    </Columns>
  </asp:DataGrid>
  <asp:CheckBox ID="chkUse" runat="server" Text="chkUse" />
  <asp:ImageButton ID="cmdSaveAs" runat="server" AlternateText="cmdSaveAs" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="cmdDeleteTask" runat="server" AlternateText="cmdDeleteTask" />
  <asp:LinkButton ID="lnkDeleteTask" runat="server" Text="lnkDeleteTask" />
  <asp:Panel ID="pnlAddTaskType" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtTaskTypeDesc" runat="server" />
  <asp:Button ID="btnOK" runat="server" Text="btnOK" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
