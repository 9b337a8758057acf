<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.projectInvoicesList" %>
<html>
<head id="Head1" runat="server"><title>projectInvoicesList</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="projectinvoicesGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="invoice_id" ShowFooter="true" AllowPaging="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="selectinvoice" runat="server" AlternateText="selectinvoice" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="invoice_date" HeaderText="invoice_date" SortExpression="invoice_date" />
      <asp:BoundField DataField="invoice_number" HeaderText="invoice_number" SortExpression="invoice_number" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="invoicemethod" runat="server" Text='<%# Eval("invoice_method") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="FLAG" HeaderText="FLAG" SortExpression="FLAG" />
      <asp:BoundField DataField="CAP" HeaderText="CAP" SortExpression="CAP" />
      <asp:BoundField DataField="NOCAP" HeaderText="NOCAP" SortExpression="NOCAP" />
      <asp:BoundField DataField="EXP" HeaderText="EXP" SortExpression="EXP" />
      <asp:BoundField DataField="ADJUST" HeaderText="ADJUST" SortExpression="ADJUST" />
      <asp:BoundField DataField="INTEREST" HeaderText="INTEREST" SortExpression="INTEREST" />
      <asp:BoundField DataField="TAX" HeaderText="TAX" SortExpression="TAX" />
      <asp:BoundField DataField="TOTAL" HeaderText="TOTAL" SortExpression="TOTAL" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="islock" runat="server" Text='<%# Eval("Lock Icon") %>' /><asp:Image ID="lockimg" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
