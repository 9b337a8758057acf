<%@ Page AutoEventWireup="false" Inherits="ArchiOfficeAdmin.folderlist" %>
<html>
<head runat="server"><title>Folders</title></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblFolder" runat="server" /><br />
  <asp:ListBox ID="lstFolders" runat="server" AutoPostBack="true" /><br />
  <asp:Button ID="btnSelect" runat="server" Text="Select" />
</form>
</body>
</html>
