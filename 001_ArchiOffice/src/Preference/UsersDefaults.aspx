<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersDefaults" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="formUserDefaults" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:CheckBox ID="chkAutoAssignWorkgroup" runat="server" Text="chkAutoAssignWorkgroup" />
  <asp:CheckBox ID="chkUseSkype" runat="server" Text="chkUseSkype" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtChargeRate" runat="server" />
  <asp:TextBox ID="txtCostRate" runat="server" />
  <asp:TextBox ID="txtDPESalary" runat="server" />
  <asp:TextBox ID="txtDSESalary" runat="server" />
  <asp:Panel ID="pnlUpdatePatchNotification" runat="server" />
  <asp:Label ID="lblPatchUpdate" runat="server" />
  <asp:TextBox ID="txtRemindersFor" runat="server" />
  <asp:ImageButton ID="Image1" runat="server" AlternateText="Image1" />
  <asp:Panel ID="PanEmp" runat="server" />
  <asp:DataGrid ID="gridUsersForNotification" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" Checked='<%# Convert.ToBoolean(Eval("cSEL")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="user_logon" />
      <asp:BoundColumn DataField="user_id" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtEventNotify" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkEventNotify" runat="server" Text="chkEventNotify" />
  <asp:HiddenField ID="hdnDecimalSeparator" runat="server" />
  <asp:HiddenField ID="CountHiddenField" runat="server" Value="0" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
