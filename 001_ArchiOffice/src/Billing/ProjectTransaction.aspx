<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectTransaction" %>
<html>
<head id="Head1" runat="server"><title>ProjectTransaction</title><script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="lbl" runat="server" />
  <asp:TextBox ID="transactionfromdateTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="transactiontodateTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <a id="lnkCreateInv" runat="server">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server" href="#" onclick="return fp_deleteDraft();">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server" href="#" onclick="return fp_FinalizeDraft();">lnkFinDraft</a>
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:GridView ID="projecttransactionGrd" runat="server" AutoGenerateColumns="false" ShowFooter="true" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="trans_no" HeaderText="trans_no" SortExpression="trans_no" />
      <asp:BoundField DataField="transaction_date" HeaderText="transaction_date" SortExpression="transaction_date" />
      <asp:BoundField DataField="reference_no" HeaderText="reference_no" SortExpression="reference_no" />
      <asp:BoundField DataField="amount" HeaderText="amount" SortExpression="amount" />
      <asp:BoundField DataField="PAYMENT" HeaderText="PAYMENT" SortExpression="PAYMENT" />
      <asp:BoundField DataField="CREDIT" HeaderText="CREDIT" SortExpression="CREDIT" />
      <asp:BoundField DataField="RETAINER" HeaderText="RETAINER" SortExpression="RETAINER" />
      <asp:BoundField DataField="REFUND" HeaderText="REFUND" SortExpression="REFUND" />
      <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hndlock" runat="server" Value='<%# Eval("Lock Icon") %>' /><asp:Image ID="imglock" runat="server" /></ItemTemplate><FooterTemplate><asp:Label ID="lblTotalPayment" runat="server" /><asp:Label ID="lblTotalCredit" runat="server" /><asp:Label ID="lblTotalRetainer" runat="server" /><asp:Label ID="lblTotalRefund" runat="server" /><asp:LinkButton ID="lnkrefund" runat="server" Text="lnkrefund" OnClientClick="return fp_refund();" /><asp:Label ID="lnkrefundAmount" runat="server" /></FooterTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:TextBox ID="totalpaidTxt" runat="server" />
  <asp:TextBox ID="totalinvoicedTxt" runat="server" />
  <asp:TextBox ID="projectbalanceTxt" runat="server" />
  <div id="divRefund" runat="server"></div>
  <asp:TextBox ID="txtRefundAvail" runat="server" />
  <asp:TextBox ID="txtRefundApply" runat="server" />
  <asp:TextBox ID="txtRemaining" runat="server" />
  <asp:Label ID="Label39" runat="server" />
  <asp:Label ID="Label40" runat="server" />
  <asp:Label ID="Label38" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label41" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtInvNum" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="btnContinue" runat="server" Text="btnContinue" OnClientClick="fp_ContinueInvoice();" />
  <asp:HiddenField ID="hdntransactionsNew" runat="server" />
  <asp:HiddenField ID="hdntransactionEdit" runat="server" />
  <asp:HiddenField ID="hdnclientid" runat="server" />
  <asp:HiddenField ID="hdnAmountToApply" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" Value="False" />
  <asp:HiddenField ID="hdnChkPreview" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
  <asp:HiddenField ID="hdnchkShowBasic" runat="server" />
  <asp:HiddenField ID="hdnchkShowAdditional" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
</form>
</body>
</html>
