<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersTimeExpense" %>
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
  <div id="divTimeExpensesFilterUsers" runat="server"></div>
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
  <asp:Label ID="lblTimeExpense" runat="server" />
  <div id="timeExpDetailsUser" runat="server"></div>
  <asp:Label ID="lblRequiredHours" runat="server" />
  <asp:Label ID="lblDSESalary" runat="server" />
  <asp:Label ID="lblDPESalary" runat="server" />
  <asp:Label ID="lblChargeRate" runat="server" />
  <asp:Label ID="lblCostRate" runat="server" />
  <asp:ImageButton ID="cmdDSE" runat="server" AlternateText="cmdDSE" />
  <asp:ImageButton ID="cmdDPE" runat="server" AlternateText="cmdDPE" />
  <asp:TextBox ID="txtSunHours" runat="server" />
  <asp:TextBox ID="txtMonHours" runat="server" />
  <asp:TextBox ID="txtTueHours" runat="server" />
  <asp:TextBox ID="txtWedHours" runat="server" />
  <asp:TextBox ID="txtThuHours" runat="server" />
  <asp:TextBox ID="txtFriHours" runat="server" />
  <asp:TextBox ID="txtSatHours" runat="server" />
  <asp:TextBox ID="txtTotalHours" runat="server" />
  <asp:Label ID="lblRequiredHours0" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtDSESalary" runat="server" />
  <asp:TextBox ID="txtDPESalary" runat="server" />
  <asp:TextBox ID="txtChargeRate" runat="server" />
  <asp:TextBox ID="txtCostRate" runat="server" />
  <asp:CheckBox ID="chkHourly" runat="server" Text="chkHourly" />
  <asp:CheckBox ID="chkOverhead" runat="server" Text="chkOverhead" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="lblTimeExpense9" runat="server" />
  <asp:RadioButton ID="rdName" runat="server" GroupName="ProjectFormat" Text="rdName" />
  <asp:RadioButton ID="rdNumber" runat="server" GroupName="ProjectFormat" Text="rdNumber" />
  <asp:RadioButton ID="rdNumberName" runat="server" GroupName="ProjectFormat" Text="rdNumberName" />
  <asp:RadioButton ID="rdNameNumber" runat="server" GroupName="ProjectFormat" Text="rdNameNumber" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="lblUserName" runat="server" />
  <asp:CheckBox ID="chkprefilledte" runat="server" Text="chkprefilledte" />
  <asp:Panel ID="pnlTEDetailOptions" runat="server" />
  <asp:DropDownList ID="ddDate" runat="server">
    <asp:ListItem Value="Current Date" Text="Current Date" />
    <asp:ListItem Value="Previous Record" Text="Previous Record" />
    <asp:ListItem Value="Blank" Text="Blank" />
  </asp:DropDownList>
  <asp:Label ID="lblDefaultDate" runat="server" />
  <asp:Label ID="lblDefaultProject" runat="server" />
  <asp:Label ID="lbldefaultEmployee" runat="server" />
  <asp:Label ID="lblDefaultType" runat="server" />
  <asp:DropDownList ID="ddProject" runat="server">
    <asp:ListItem Value="Blank" Text="Blank" />
    <asp:ListItem Value="Previous Record" Text="Previous Record" />
  </asp:DropDownList>
  <asp:DropDownList ID="ddEmployee" runat="server">
    <asp:ListItem Value="Current User" Text="Current User" />
    <asp:ListItem Value="Previous Record" Text="Previous Record" />
    <asp:ListItem Value="Blank" Text="Blank" />
  </asp:DropDownList>
  <asp:DropDownList ID="ddType" runat="server">
    <asp:ListItem Value="Time" Text="Time" />
    <asp:ListItem Value="Expense" Text="Expense" />
  </asp:DropDownList>
  <asp:Label ID="Label18" runat="server" />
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
