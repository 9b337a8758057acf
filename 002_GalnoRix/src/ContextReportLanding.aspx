<%@ Page AutoEventWireup="false" Inherits="GalnoRix.ContextReportLanding" %>
<html>
<head><title>Report Center</title></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
