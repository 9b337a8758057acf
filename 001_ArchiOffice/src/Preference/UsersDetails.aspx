<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersDetails" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- the designer's field "ScriptManager" is left unbound: under Mono that ID gives "Ambiguous match found" --%>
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
  <div id="divFilterUsers" runat="server"></div>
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
  <asp:Label ID="lblPrivileges" runat="server" />
  <asp:Label ID="lblUserName" runat="server" />
  <asp:LinkButton ID="lnkAssignContact" runat="server" Text="lnkAssignContact" />
  <asp:LinkButton ID="lnkGotoContact" runat="server" Text="lnkGotoContact" />
  <asp:LinkButton ID="cmdSave" runat="server" Text="cmdSave" />
  <asp:UpdatePanel ID="UpdatePanelUserDetails" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblNameSecondary" runat="server" />
  <asp:TextBox ID="txt_salutation" runat="server" />
  <asp:TextBox ID="txt_firstname" runat="server" />
  <asp:TextBox ID="txt_lastname" runat="server" />
  <asp:TextBox ID="txt_middleintial" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:Label ID="lblAddress1" runat="server" />
  <asp:TextBox ID="txt_address1" runat="server" />
  <asp:Label ID="lblAddress2" runat="server" />
  <asp:TextBox ID="txt_address2" runat="server" />
  <asp:Label ID="lblCity" runat="server" />
  <asp:TextBox ID="txt_city" runat="server" />
  <asp:Label ID="lblState" runat="server" />
  <asp:TextBox ID="txt_state" runat="server" />
  <asp:Label ID="lblZip" runat="server" />
  <asp:TextBox ID="txt_zip" runat="server" />
  <asp:Label ID="lblCountry" runat="server" />
  <asp:TextBox ID="txt_country" runat="server" />
  <asp:CheckBox ID="chkPrincipal" runat="server" Text="chkPrincipal" />
  <div id="divCommunication" runat="server"></div>
  <asp:GridView ID="gridContactCommunication" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundField DataField="communication_type_id" />
      <asp:BoundField DataField="communication_id" />
      <asp:TemplateField>
        <ItemTemplate><asp:DropDownList ID="ddCommunication" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddCommunication_SelectedIndexChanged" /></ItemTemplate>
        <FooterTemplate><asp:DropDownList ID="ddCommunicationFooter" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddCommunicationFooter_SelectedIndexChanged" /></FooterTemplate>
      </asp:TemplateField>
      <asp:TemplateField>
        <ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /></ItemTemplate>
        <FooterTemplate><asp:TextBox ID="txtDescriptionTypeFooter" runat="server" /></FooterTemplate>
      </asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtExtension" runat="server" Text='<%# Eval("extension") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_CommType" runat="server" AlternateText="Type" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:LinkButton runat="server" CommandName="deleterow" Text="Delete" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="description" />
      <asp:BoundField DataField="item_image" />
      <asp:BoundField DataField="system_type_id" />
    </Columns>
  </asp:GridView>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:Label ID="lblCommunications" runat="server" />
  <asp:ImageButton ID="btnNewComm" runat="server" AlternateText="btnNewComm" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Image ID="btnAssignProject" runat="server" />
  <asp:UpdatePanel ID="UpdatePanelProjectGrid" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
  <div id="divProjectsUsers" runat="server"></div>
  <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id" />
      <asp:BoundColumn DataField="project_number" />
      <asp:BoundColumn DataField="project_name" />
      <asp:BoundColumn DataField="project_id" />
      <asp:BoundColumn DataField="member_role" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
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
  <asp:Panel ID="pnlAssignProject" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="radProjectType" runat="server" GroupName="AssignTo" Text="radProjectType" />
  <asp:RadioButton ID="radProject" runat="server" GroupName="AssignTo" Text="radProject" />
  <asp:Label ID="lblCaption" runat="server" />
  <asp:Button ID="btnAPOK" runat="server" Text="btnAPOK" />
  <asp:Button ID="btnAPCancel" runat="server" Text="btnAPCancel" />
  <asp:Panel ID="pnlListProject" runat="server" />
  <asp:DropDownList ID="ddListProject" runat="server" />
  <asp:Panel ID="pnlListProjectTypes" runat="server" />
  <asp:DropDownList ID="ddListProjectTypes" runat="server" />
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
  <asp:HiddenField ID="hdnType" runat="server" />
  <asp:HiddenField ID="hdnProjectSelected" runat="server" />
  <asp:HiddenField ID="hdngridUserUpdated" runat="server" Value="False" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnUserID" runat="server" />
  <asp:HiddenField ID="phone_format" runat="server" />
  <asp:HiddenField ID="phone_format_flag" runat="server" />
  <asp:HiddenField ID="phone_ext" runat="server" />
  <asp:HiddenField ID="hdnSelRowId" runat="server" />
  <asp:HiddenField ID="hdnIsLinked" runat="server" />
  <asp:HiddenField ID="hdnUserDetailsOnline" runat="server" />
  <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
</form>
</body>
</html>
