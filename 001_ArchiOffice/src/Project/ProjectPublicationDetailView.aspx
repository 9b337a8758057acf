<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectPublicationDetailView" %>
<html>
<head><title>Publication</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <p>Publication <asp:TextBox ID="txtPublicationName" runat="server" /></p>
  <p>Title <asp:TextBox ID="txtTitle" runat="server" /></p>
  <p>Author <asp:TextBox ID="txtAuthor" runat="server" /></p>
  <p>Page <asp:TextBox ID="txtPageNumber" runat="server" /></p>
  <p>Year <asp:TextBox ID="txtPublicationYear" runat="server" /></p>
  <p>Address <asp:TextBox ID="txtUrl" runat="server" /></p>
  <p>Description <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" /></p>
  <p><asp:CheckBox ID="chkFlagUse" runat="server" Text="Use" /></p>
  <asp:Button ID="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
