<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.SystemDefaults" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="l1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="DropDownList1" runat="server" AutoPostBack="true">
    <asp:ListItem Value="11" Text="Countries" />
    <asp:ListItem Value="18" Text="States" />
    <asp:ListItem Value="21" Text="Phone Number Formats" />
  </asp:DropDownList>
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Label ID="lblheader" runat="server" />
  <asp:DataGrid ID="gridDefault" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id" Visible="false" />
      <asp:TemplateColumn SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblReportCenter" runat="server" />
  <asp:TextBox ID="txtReportCenterURL" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:DropDownList ID="ddStartOfWeek" runat="server">
    <asp:ListItem Value="1" Text="Sunday" />
    <asp:ListItem Value="2" Text="Monday" />
    <asp:ListItem Value="3" Text="Tuesday" />
    <asp:ListItem Value="4" Text="Wednesday" />
    <asp:ListItem Value="5" Text="Thursday" />
    <asp:ListItem Value="6" Text="Friday" />
    <asp:ListItem Value="7" Text="Saturday" />
  </asp:DropDownList>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
