<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectAwardDetailView" %>
<html>
<head><title>Award</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <p>Name <asp:TextBox ID="txtName" runat="server" /></p>
  <p>Year <asp:TextBox ID="txtAwardYear" runat="server" /></p>
  <p>Description <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" /></p>
  <p>Image <asp:TextBox ID="txtAwardImage" runat="server" /></p>
  <p><asp:CheckBox ID="chkFlagUse" runat="server" Text="Use" /></p>
  <asp:Button ID="btnSave" runat="server" Text="Save" />
</form>
</body>
</html>
