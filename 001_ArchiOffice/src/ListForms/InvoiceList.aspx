<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.InvoiceList" %>
<html>
<head runat="server"><title>Invoices</title></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="grdInvoices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:HyperLinkField DataTextField="invoice_number" DataNavigateUrlFields="invoice_id" DataNavigateUrlFormatString="../Billing/InvoiceDetail.aspx?InvoiceID={0}" HeaderText="Invoice" />
      <asp:BoundField DataField="invoice_date" HeaderText="Date" />
      <asp:BoundField DataField="invoice_amount" HeaderText="Amount" />
      <asp:BoundField DataField="project_number" HeaderText="Project" />
      <asp:BoundField DataField="project_name" HeaderText="Project name" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
