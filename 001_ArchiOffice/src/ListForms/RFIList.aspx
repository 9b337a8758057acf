<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.RFIList" %>
<html>
<head runat="server"><title>RFIs</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="rfiListFindLink" runat="server" href="../Search/RFISearch.aspx">Find</a>
  <a id="rfiListReFindLink" runat="server" href="../Search/RFISearch.aspx?Refined=true">Refind</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintRFIlist" runat="server" Text="lnkPrintRFIlist" />
  <asp:GridView ID="grid_RFIList" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="project_id" />
      <asp:TemplateField><ItemTemplate><asp:Image ID="selectedrfi" runat="server" AlternateText="Open" /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("rfi_id") %>' /><asp:HiddenField ID="hdnRFIuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="rfi_number" HeaderText="RFI" SortExpression="rfi_number" />
      <asp:BoundField DataField="project_number" HeaderText="Project" SortExpression="project_number" />
      <asp:BoundField DataField="description" HeaderText="Description" />
      <asp:BoundField DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:BoundField DataField="date_received" HeaderText="Received" SortExpression="date_received" />
      <asp:TemplateField HeaderText="Days overdue"><ItemTemplate><asp:Label ID="lblDaysOverdue" runat="server" Text='<%# Eval("Days_Overdue") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
