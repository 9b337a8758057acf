<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectList" %>
<html>
<head runat="server"><title>Projects</title></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="grdProjects" runat="server" AutoGenerateColumns="false" AllowPaging="true">
    <Columns>
      <asp:HyperLinkField DataTextField="project_number" DataNavigateUrlFields="project_id" DataNavigateUrlFormatString="ProjectDetailView.aspx?pid={0}" HeaderText="Project" />
      <asp:BoundField DataField="project_name" HeaderText="Name" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
