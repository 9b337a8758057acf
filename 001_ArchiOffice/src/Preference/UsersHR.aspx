<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersHR" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:HiddenField ID="hdnCurrentDate" runat="server" />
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
  <div id="divHRUsers" runat="server"></div>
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
  <asp:Image ID="imgPicture" runat="server" />
  <asp:Label ID="lblHRDetails" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkAge" runat="server" Text="lnkAge" />
  <asp:Label ID="lblUserName" runat="server" />
  <asp:TextBox ID="txtNumber" runat="server" />
  <asp:Label ID="lblNumber" runat="server" />
  <asp:TextBox ID="txtSDate" runat="server" />
  <asp:TextBox ID="txtEDate" runat="server" />
  <asp:TextBox ID="txtSSN" runat="server" />
  <asp:DropDownList ID="ddStatus" runat="server">
    <asp:ListItem Value="Active" Text="Active" />
    <asp:ListItem Value="On Leave" Text="On Leave" />
    <asp:ListItem Value="Terminated" Text="Terminated" />
  </asp:DropDownList>
  <asp:TextBox ID="txtBDate" runat="server" />
  <asp:TextBox ID="txtAge" runat="server" />
  <asp:Label ID="lblSDate" runat="server" />
  <asp:Label ID="lblEDate" runat="server" />
  <asp:Label ID="lblSSN" runat="server" />
  <asp:Label ID="lblStatus" runat="server" />
  <asp:Label ID="lblBirthDate" runat="server" />
  <asp:Label ID="lblPhoto" runat="server" />
  <asp:TextBox ID="txtBio" runat="server" />
  <asp:TextBox ID="txtComments" runat="server" />
  <asp:Label ID="lblBio" runat="server" />
  <asp:Label ID="lblComments" runat="server" />
  <asp:ImageButton ID="cmdAddPhoto" runat="server" AlternateText="cmdAddPhoto" />
  <asp:ImageButton ID="cmdDeletePhoto" runat="server" AlternateText="cmdDeletePhoto" />
  <asp:Image ID="cmdShowLogonPanel" runat="server" />
  <asp:Label ID="lbLogon" runat="server" />
  <asp:HiddenField ID="txtUserHRID" runat="server" />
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
  <div id="divPnlLogon" runat="server"></div>
  <asp:TextBox ID="txtUserNamePnl" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtLogonPnl" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtPasswordPnl" runat="server" TextMode="Password" />
  <asp:Label ID="Label16" runat="server" />
  <asp:TextBox ID="txtInitialsPnl" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ddSecurityGroupPnl" runat="server" />
  <asp:Button ID="btnOKPnl" runat="server" Text="btnOKPnl" />
  <asp:Button ID="btnCancelPnl" runat="server" Text="btnCancelPnl" />
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
  <asp:HiddenField ID="hdnSelRowId" runat="server" />
  <asp:HiddenField ID="hdngridUserUpdated" runat="server" Value="False" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnIsLinked" runat="server" />
  <asp:HiddenField ID="hdnUserDetailsOnline" runat="server" />
  <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
  <asp:HiddenField ID="hdnPasswordStrengthResultPnl" runat="server" />
  <asp:Panel ID="pnlAddPicture" runat="server" />
  <asp:FileUpload ID="fuPicture" runat="server" />
  <asp:Button ID="cmdAddPicture" runat="server" Text="cmdAddPicture" />
  <asp:Button ID="cmdCancelPicture" runat="server" Text="cmdCancelPicture" />
</form>
</body>
</html>
