<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TransactionDetailPojectList" %>
<html>
<head id="Head1" runat="server"><title>TransactionDetailPojectList</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body onload="fp_ShowTransactionBalance();">
<form id="TransactionDetailProjectListFrm" runat="server" onsubmit="fp_TakeTransaction();">
  <asp:HiddenField ID="_maintransData" runat="server" />
  <asp:GridView ID="projectsGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="project_id">
    <Columns>
      <asp:CommandField ShowSelectButton="true" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="projectnamelbl" runat="server" Text='<%# Eval("project_name") %>' /><asp:Label ID="projectnumberlbl" runat="server" Text='<%# Eval("project_number") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:HiddenField ID="_hiddenTrans" runat="server" />
  <asp:Label ID="lblretainerbalance" runat="server" />
  <asp:Label ID="lblprojectbalance" runat="server" />
  <asp:GridView ID="transItemDetailGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="transaction_item_id">
    <Columns>
      <asp:CommandField ShowSelectButton="true" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="transtypeLbl1" runat="server" Text='<%# Eval("trans_type") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="amount" HeaderText="amount" SortExpression="amount" />
    </Columns>
  </asp:GridView>
  <asp:Label ID="lbltransactiontotal" runat="server" />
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
</form>
</body>
</html>
