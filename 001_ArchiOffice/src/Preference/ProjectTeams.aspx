<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectTeams" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <div id="pnlAll" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <div id="pnlTeamPanel" runat="server"></div>
  <asp:DataGrid ID="gridTeams" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="pref_project_team_id" Visible="false" />
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:TemplateColumn HeaderText="Team" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkis_active" runat="server" Checked='<%# ff_IsNull(Eval("is_active")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Add to project"><ItemTemplate><asp:CheckBox ID="chkAdd" runat="server" Checked='<%# ff_IsNull(Eval("add_to_project")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
  <asp:Button ID="btnAssignProject" runat="server" Text="btnAssignProject" />
  <asp:ImageButton ID="btnAddRecordTeam" runat="server" AlternateText="btnAddRecordTeam" />
  <asp:Label ID="lblPrivileges" runat="server" />
  <div id="pnlMemberPanel" runat="server"></div>
  <asp:DataGrid ID="gridMembers" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="pref_project_team_member_id" Visible="false" />
      <asp:TemplateColumn HeaderText="Member" SortExpression="clc_user_name"><ItemTemplate><asp:TextBox ID="txtMember" runat="server" Text='<%# Eval("clc_user_name") %>' /><asp:HiddenField ID="HiddenMember" runat="server" Value='<%# Eval("user_id") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterMember" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Role" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtRole" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="HiddenRole" runat="server" Value='<%# Eval("role_id") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterRole" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Bill rate"><ItemTemplate><asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("billing_rate") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Approve slips"><ItemTemplate><asp:CheckBox ID="chkApprove" runat="server" Checked='<%# ff_IsNull(Eval("flag_approve_slips")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# ff_IsNull(Eval("flag_active")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
  <asp:Button ID="btnUpdateRates" runat="server" Text="btnUpdateRates" />
  <asp:Label ID="txtTeam" runat="server" />
  <asp:ImageButton ID="btnNew2" runat="server" AlternateText="btnNew2" />
  <asp:ImageButton ID="btnAddRecordMember" runat="server" AlternateText="btnAddRecordMember" />
  <asp:LinkButton ID="lnkbtnAdd" runat="server" Text="lnkbtnAdd" />
  <asp:LinkButton ID="lnkbtnAddALLActive" runat="server" Text="lnkbtnAddALLActive" />
  <asp:LinkButton ID="lnkbtnRemoveInactive" runat="server" Text="lnkbtnRemoveInactive" />
  <asp:LinkButton ID="lnkbtnRemoveTerminated" runat="server" Text="lnkbtnRemoveTerminated" />
  <asp:LinkButton ID="lnkbtnUpdateRates" runat="server" Text="lnkbtnUpdateRates" />
  <asp:Panel ID="pnlAssignProject" runat="server" />
  <asp:Label ID="lblTN" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="radProjectType" runat="server" GroupName="AssignTo" Text="radProjectType" />
  <asp:RadioButton ID="radProject" runat="server" GroupName="AssignTo" Text="radProject" />
  <asp:Label ID="lblCaption" runat="server" />
  <asp:DropDownList ID="ddListProject" runat="server" />
  <asp:DropDownList ID="ddListProjectTypes" runat="server" />
  <asp:Button ID="btnAPOK" runat="server" Text="btnAPOK" />
  <asp:Button ID="btnAPCancel" runat="server" Text="btnAPCancel" />
  <asp:HiddenField ID="HiddenDialog" runat="server" />
  <asp:HiddenField ID="hdnprojectLst" runat="server" />
  <asp:HiddenField ID="hdnType" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
</form>
</body>
</html>
