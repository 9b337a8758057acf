<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.NotesList" %>
<html>
<head runat="server"><title>Notes</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="notesListFindLink" runat="server" href="../Search/NotesSearch.aspx">Find</a>
  <a id="notesListReFindLink" runat="server" href="../Search/NotesSearch.aspx?Refined=true">Refind</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintNotelist" runat="server" Text="lnkPrintNotelist" />
  <asp:GridView ID="GrdNotesList" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="btnEditNote" runat="server" AlternateText="Open" /><asp:HiddenField ID="hdnnoteid" runat="server" Value='<%# Eval("note_id") %>' /><asp:HiddenField ID="hdnProjectID" runat="server" Value='<%# Eval("project_id") %>' /><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="create_date" HeaderText="Date" SortExpression="create_date" />
      <asp:BoundField DataField="description" HeaderText="Type" SortExpression="description" />
      <asp:BoundField DataField="project_number" HeaderText="Project" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project name" SortExpression="project_name" />
      <asp:BoundField DataField="note_comment" HeaderText="Note" />
      <asp:BoundField DataField="clc_user_Name" HeaderText="By" SortExpression="clc_user_Name" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
