<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.UsersDashboards" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label1" runat="server" />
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
  <div id="divDashFilterUsers" runat="server"></div>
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
  <asp:Label ID="lblHomePage" runat="server" />
  <asp:ImageButton ID="cmdDefault" runat="server" AlternateText="cmdDefault" />
  <asp:Label ID="lblDefault" runat="server" />
  <asp:Label ID="lblCalendarView" runat="server" />
  <asp:DropDownList ID="ddHomeDefault" runat="server" />
  <asp:DataGrid ID="gridChartCategory" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="chart_category_id" Visible="false" />
      <asp:BoundColumn DataField="flag_system" Visible="false" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtChartCategory" runat="server" Text='<%# Eval("name") %>' /><asp:ImageButton ID="lnkChartCategoryDelete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterChartCategory" runat="server" /><asp:LinkButton runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Convert.ToBoolean(Eval("flag_active")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Save" />
    </Columns>
  </asp:DataGrid>
  <asp:DataGrid ID="gridHomePortals" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="home_master_item_id" Visible="false" />
      <asp:BoundColumn DataField="description" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Convert.ToBoolean(Eval("flag_active")) %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Save" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblUserName" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:ImageButton ID="cmdSaveHomeDefault1" runat="server" AlternateText="cmdSaveHomeDefault1" />
  <asp:LinkButton ID="cmdSaveHomeDefault" runat="server" Text="cmdSaveHomeDefault" />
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
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
</form>
</body>
</html>
