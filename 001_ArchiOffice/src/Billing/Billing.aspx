<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Billing" %>
<html>
<head><title>Billing</title></head>
<body>
<form id="form1" runat="server">
  <a href="Billing.aspx?Page=Billing&amp;SelTab=projectsTab">Projects</a>
  <a href="Billing.aspx?Page=Billing&amp;SelTab=Drafts">Drafts</a>
  <a href="Billing.aspx?Page=Billing&amp;SelTab=Outstanding">Outstanding</a>
  <a href="../Search/BillingSearch.aspx?Page=Billing">Search</a>
  <iframe id="frmTab" runat="server" width="100%" height="800"></iframe>
</form>
</body>
</html>
