<%@ Page AutoEventWireup="false" Inherits="GalnoRix.ReportView" %>
<%@ Register TagPrefix="CR" Namespace="CrystalDecisions.Web" Assembly="CrystalDecisions" %>
<html>
<head><title>Report</title><script type="text/javascript" src="../Scripts/ReportCenter.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblReportIndex" runat="server" />
  <a href="#" onclick="EmailReport();return false;">E-mail</a>
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
</form>
</body>
</html>
