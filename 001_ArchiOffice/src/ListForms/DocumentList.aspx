<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.DocumentList" %>
<html>
<head runat="server"><title>Documents</title></head>
<body>
<form id="form1" runat="server">
  <a href="../Search/DocumentsSearch.aspx">Search</a>
  <asp:GridView ID="grdDocuments" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:HyperLinkField DataTextField="title" DataNavigateUrlFields="document_id" DataNavigateUrlFormatString="../Project/ProjectDocumentInfoView.aspx?docId={0}" HeaderText="Title" />
      <asp:BoundField DataField="file_name" HeaderText="File" />
      <asp:BoundField DataField="document_date" HeaderText="Date" />
      <asp:BoundField DataField="project_number" HeaderText="Project" />
      <asp:BoundField DataField="clc_user_name" HeaderText="By" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
