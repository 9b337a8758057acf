<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TransactionList" %>
<html>
<head id="Head1" runat="server"><title>TransactionList</title></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="projecttransactionGrd" runat="server" AutoGenerateColumns="false" AllowPaging="true">
    <Columns>
      <asp:BoundField DataField="trans_no" HeaderText="trans_no" SortExpression="trans_no" />
      <asp:BoundField DataField="transaction_date" HeaderText="transaction_date" SortExpression="transaction_date" />
      <asp:BoundField DataField="reference_no" HeaderText="reference_no" SortExpression="reference_no" />
      <asp:BoundField DataField="amount" HeaderText="amount" SortExpression="amount" />
      <asp:BoundField DataField="PAYMENT" HeaderText="PAYMENT" SortExpression="PAYMENT" />
      <asp:BoundField DataField="CREDIT" HeaderText="CREDIT" SortExpression="CREDIT" />
      <asp:BoundField DataField="RETAINER" HeaderText="RETAINER" SortExpression="RETAINER" />
      <asp:BoundField DataField="REFUND" HeaderText="REFUND" SortExpression="REFUND" />
      <asp:TemplateField><ItemTemplate> <asp:Image ID="lockimg" runat="server" /> <asp:Label ID="hndlock" runat="server" Text='<%# Eval("Lock Icon") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
