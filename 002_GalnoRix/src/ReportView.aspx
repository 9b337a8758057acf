<%@ Page AutoEventWireup="false" Inherits="GalnoRix.ReportView" %>
<%@ Register TagPrefix="CR" Namespace="CrystalDecisions.Web" Assembly="CrystalDecisions" %>
<html>
<head><title>Report</title></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblReportIndex" runat="server" />
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
</form>
</body>
</html>
