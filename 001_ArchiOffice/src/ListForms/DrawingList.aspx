<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.DrawingList" %>
<html>
<head runat="server"><title>Drawings</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="drawingListFindLink" runat="server" href="../Search/DrawingSearch.aspx">Find</a>
  <a id="drawingListReFindLink" runat="server" href="../Search/DrawingSearch.aspx?Refined=true">Refind</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintDrawinglist" runat="server" Text="lnkPrintDrawinglist" />
  <asp:GridView ID="grddring" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="project_id" />
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /><asp:HiddenField ID="hdndrwid" runat="server" Value='<%# Eval("drawing_id") %>' /><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="drawing_nr" HeaderText="Drawing" SortExpression="drawing_nr" />
      <asp:BoundField DataField="title" HeaderText="Title" SortExpression="title" />
      <asp:BoundField DataField="project_number" HeaderText="Project" SortExpression="project_number" />
      <asp:BoundField DataField="date_issued" HeaderText="Issued" SortExpression="date_issued" />
      <asp:BoundField DataField="clc_user_Name" HeaderText="By" SortExpression="clc_user_Name" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
