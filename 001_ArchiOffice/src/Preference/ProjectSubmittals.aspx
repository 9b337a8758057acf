<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectSubmittals" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="ddList" runat="server" AutoPostBack="true">
    <asp:ListItem Value="13" Text="CSI Codes" />
    <asp:ListItem Value="17" Text="Submittal Status" />
    <asp:ListItem Value="12" Text="Submittal Types" />
    <asp:ListItem Value="23" Text="Submitted By" />
  </asp:DropDownList>
  <asp:LinkButton ID="btnDefaults" runat="server" Text="btnDefaults" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Panel ID="pnlCSI" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="opt1995" runat="server" Text="opt1995" GroupName="CSIFormat" AutoPostBack="true" />
  <asp:RadioButton ID="opt2004" runat="server" Text="opt2004" GroupName="CSIFormat" AutoPostBack="true" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:DataGrid ID="gridSubmittals" runat="server" AutoGenerateColumns="false" AllowSorting="true" PageSize="100">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id" Visible="false" />
      <asp:TemplateColumn HeaderText="Code" SortExpression="code"><ItemTemplate><asp:TextBox ID="txtCode" runat="server" Text='<%# Eval("code") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Description" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
