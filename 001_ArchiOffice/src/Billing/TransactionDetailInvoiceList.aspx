<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TransactionDetailInvoiceList" %>
<html>
<head id="Head1" runat="server"><title>TransactionDetailInvoiceList</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body onload="fp_ShowTransactionBalance();">
<form id="TransactionDetailInvoiceListFrm" runat="server" onsubmit="fp_TakeTransaction();">
  <asp:GridView ID="projectinvoiceGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="invoice_id">
    <Columns>
      <asp:CommandField ShowSelectButton="true" />
      <asp:BoundField DataField="invoice_number" HeaderText="invoice_number" SortExpression="invoice_number" />
      <asp:BoundField DataField="invoice_date" HeaderText="invoice_date" SortExpression="invoice_date" />
      <asp:BoundField DataField="invoice_amount" HeaderText="invoice_amount" SortExpression="invoice_amount" />
      <asp:BoundField DataField="invoice_paid" HeaderText="invoice_paid" SortExpression="invoice_paid" />
      <asp:BoundField DataField="invoice_remaining" HeaderText="invoice_remaining" SortExpression="invoice_remaining" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblinvoicetotal" runat="server" /><asp:Label ID="lblpaidtotal" runat="server" /><asp:Label ID="lblduetotal" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="projectsGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="project_id">
    <Columns>
      <asp:CommandField ShowSelectButton="true" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="projectnamelbl" runat="server" Text='<%# Eval("project_name") %>' /><asp:Label ID="projectnumberlbl" runat="server" Text='<%# Eval("project_number") %>' /><asp:Label ID="lblretainerbalance" runat="server" /><asp:Label ID="lblprojectbalance" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="transItemDetailGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="transaction_item_id">
    <Columns>
      <asp:CommandField ShowSelectButton="true" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="transtypeLbl" runat="server" Text='<%# Eval("trans_type") %>' /><asp:Label ID="lbltransactiontotal" runat="server" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="amount" HeaderText="amount" SortExpression="amount" />
    </Columns>
  </asp:GridView>
  <asp:Panel ID="transFieldspnl" runat="server"></asp:Panel>
  <asp:HiddenField ID="_transAmount" runat="server" />
  <asp:HiddenField ID="_transAmountApply" runat="server" />
  <asp:HiddenField ID="_transAmountRemaing" runat="server" />
  <asp:HiddenField ID="_transNotes" runat="server" />
  <asp:HiddenField ID="_transDate" runat="server" />
  <asp:HiddenField ID="_transType" runat="server" />
  <asp:HiddenField ID="_transCreditCode" runat="server" />
  <asp:HiddenField ID="_transCreditName" runat="server" />
  <asp:HiddenField ID="_paymentToRetainer" runat="server" />
  <asp:HiddenField ID="_transAppliedAmount" runat="server" />
  <asp:HiddenField ID="_hiddenprojectbalance" runat="server" />
  <asp:HiddenField ID="_hiddenretainerbalance" runat="server" />
  <asp:HiddenField ID="rowid" runat="server" />
  <asp:HiddenField ID="gridname" runat="server" />
  <asp:HiddenField ID="hdnTransItemProjectID" runat="server" />
  <asp:Button ID="btnapplyamount" runat="server" Text="btnapplyamount" />
  <asp:Panel ID="crInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
</form>
</body>
</html>
