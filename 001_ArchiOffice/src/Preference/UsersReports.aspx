<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersReports" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label1" runat="server" />
  <a id="btnAddOnlineUser" runat="server" visible="false">btnAddOnlineUser</a>
  <asp:ImageButton ID="btnGoToContact" runat="server" AlternateText="btnGoToContact" />
  <asp:Image ID="btnNew" runat="server" />
  <asp:DataGrid ID="gridUser" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="user_id" Visible="false" />
      <asp:BoundColumn DataField="security_group_id" Visible="false" />
      <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkLicensed" runat="server" Checked='<%# !(Eval("is_licensed") is DBNull) && Convert.ToBoolean(Eval("is_licensed")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_user_name" SortExpression="clc_user_name" />
      <asp:BoundColumn DataField="status" SortExpression="status" />
      <asp:TemplateColumn><ItemTemplate><asp:DropDownList ID="ddGroup" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:BoundColumn DataField="contact_id" Visible="false" />
      <asp:BoundColumn DataField="clc_user_name" Visible="false" />
      <asp:BoundColumn DataField="is_licensed" Visible="false" />
      <asp:BoundColumn DataField="OnlineActID" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:CheckBox ID="chkFilter" runat="server" Text="chkFilter" AutoPostBack="true" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtStart" runat="server" />
  <asp:TextBox ID="txtContains" runat="server" />
  <asp:DropDownList ID="ddFGroup" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" Text="chkActive" />
  <asp:CheckBox ID="chkOnLeave" runat="server" Text="chkOnLeave" />
  <asp:CheckBox ID="chkTerminated" runat="server" Text="chkTerminated" />
  <asp:DropDownList ID="ddOrAnd" runat="server">
    <asp:ListItem Value="OR" Text="OR" />
    <asp:ListItem Value="AND" Text="AND" />
  </asp:DropDownList>
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="lblReports" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:DataGrid ID="gridReport" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="users_security_report_id" Visible="false" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkAllowed" runat="server" Checked='<%# ff_IsNull(Eval("is_allowed")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="name" />
      <asp:BoundColumn DataField="is_custom" Visible="false" />
      <asp:BoundColumn DataField="is_allowed" Visible="false" />
      <asp:BoundColumn DataField="group_is_allowed" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblMsg" runat="server" />
  <div id="divUserAdd" runat="server"></div>
  <asp:Panel ID="pnlAddUser" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtInital" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtLoginName" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" OnClientClick="fp_SetUserDetails();" />
  <div id="divEmail" runat="server" visible="false"><%-- the online-user dialog: the code fills it in HOST mode only --%>
    <asp:TextBox ID="txtFirstName" runat="server" />
    <asp:TextBox ID="txtLastName" runat="server" />
    <asp:TextBox ID="txtEmail" runat="server" />
    <asp:RegularExpressionValidator ID="rexpvEmail" runat="server" ControlToValidate="txtEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Invalid e-mail address" />
    <asp:DropDownList ID="ddUserType" runat="server" />
    <asp:Button ID="btnEmailCancel" runat="server" Text="btnEmailCancel" />
    <asp:Button ID="btnEmailSave" runat="server" Text="btnEmailSave" OnClientClick="return fp_MakeOnlineUser();" />
  </div>
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
  <asp:HiddenField ID="hdnSelRowId" runat="server" />
  <asp:HiddenField ID="hdngridUserUpdated" runat="server" Value="False" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnIsLinked" runat="server" />
  <asp:HiddenField ID="hdnUserDetailsOnline" runat="server" />
  <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
</form>
</body>
</html>
