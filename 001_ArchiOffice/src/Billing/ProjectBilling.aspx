<%@ Page AutoEventWireup="false" %>
<html>
<head><title>Project billing</title></head>
<body>
  <a href="ProjectInvoices.aspx" target="billingTab">Invoices</a>
  <a href="ProjectOptions.aspx" target="billingTab">Options</a>
  <a href="ProjectSummary.aspx" target="billingTab">Summary</a>
  <a href="ProjectBugdets.aspx" target="billingTab">Budgets</a>
  <a href="ProjectTransaction.aspx" target="billingTab">Transactions</a>
  <iframe name="billingTab" src="ProjectInvoices.aspx" width="100%" height="800"></iframe>
</body>
</html>
