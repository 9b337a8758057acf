<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.InvoiceDetail" %>
<html>
<head id="Head1" runat="server"><title>InvoiceDetail</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:Label ID="invoicenoLbl" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:LinkButton ID="lnklist" runat="server" Text="lnklist" />
  <asp:LinkButton ID="A2" runat="server" Text="A2" />
  <asp:TextBox ID="invoicenoTxt" runat="server" />
  <asp:TextBox ID="inviceDatetxt" runat="server" />
  <asp:TextBox ID="invoiceTerm" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:LinkButton ID="projectnoLnk" runat="server" Text="projectnoLnk" />
  <asp:TextBox ID="projectnoTxt" runat="server" />
  <asp:TextBox ID="projectname" runat="server" />
  <asp:TextBox ID="remitdateTxt" runat="server" />
  <asp:LinkButton ID="clinetLnl" runat="server" Text="clinetLnl" />
  <asp:TextBox ID="cleintTxt" runat="server" />
  <asp:TextBox ID="outstandingforTxt" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="invoicemethodTxt" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:TextBox ID="txtMsg" runat="server" />
  <asp:CheckBox ID="fullypaidChk" runat="server" />
  <asp:CheckBox ID="finalizedChk" runat="server" />
  <asp:CheckBox ID="exportedChk" runat="server" />
  <asp:LinkButton ID="capfeeChk" runat="server" Text="capfeeChk" />
  <asp:TextBox ID="capfeeTxt" runat="server" />
  <asp:TextBox ID="invoiceamountTxt" runat="server" />
  <asp:TextBox ID="paymenttoretainerTxt" runat="server" />
  <asp:LinkButton ID="nocapfeeLnk" runat="server" Text="nocapfeeLnk" />
  <asp:TextBox ID="nocapfeeTxt" runat="server" />
  <asp:TextBox ID="previousbalanceTxt" runat="server" />
  <asp:TextBox ID="paymentfromretainerTxt" runat="server" />
  <asp:LinkButton ID="reimbursableLnk" runat="server" Text="reimbursableLnk" />
  <asp:TextBox ID="reimbursableTxt" runat="server" />
  <asp:TextBox ID="paymentreceivedTxt" runat="server" />
  <asp:TextBox ID="retainerrefundTxt" runat="server" />
  <asp:TextBox ID="reimbursablesmarkupTxt" runat="server" />
  <asp:TextBox ID="paymentfromretainerTxt1" runat="server" />
  <asp:TextBox ID="retainerbalanceTXt" runat="server" />
  <asp:TextBox ID="totaladjustmentTXt" runat="server" />
  <asp:TextBox ID="creditpaymentTxt" runat="server" />
  <asp:TextBox ID="intrestTxt" runat="server" />
  <asp:TextBox ID="refundamountTxt" runat="server" />
  <asp:TextBox ID="taxamount1Txt" runat="server" />
  <asp:TextBox ID="accountbalanceTxt" runat="server" />
  <asp:TextBox ID="taxamount2Txt" runat="server" />
  <asp:TextBox ID="invoiceamountTxt1" runat="server" />
  <asp:TextBox ID="filenameTxt" runat="server" />
  <asp:TextBox ID="paidamountTxt" runat="server" />
  <asp:TextBox ID="balancedueTxt" runat="server" />
  <asp:TextBox ID="TextBox4" runat="server" />
  <asp:Button ID="transactionBtn" runat="server" Text="transactionBtn" />
  <asp:Button ID="slipsBtn" runat="server" Text="slipsBtn" />
  <asp:Button ID="invoicesBtn" runat="server" Text="invoicesBtn" />
  <asp:Button ID="doneBtn" runat="server" Text="doneBtn" />
  <asp:Panel ID="pnlInvDelMsgbox" runat="server"></asp:Panel>
  <asp:Label ID="lblDelMsg" runat="server" />
  <asp:Button ID="pnlInvBtnDelete" runat="server" Text="pnlInvBtnDelete" />
  <asp:Button ID="pnlInvBtnCancel" runat="server" Text="pnlInvBtnCancel" />
  <asp:HiddenField ID="hdnDelInvoice" runat="server" />
  <asp:HiddenField ID="hdnRequestFrom" runat="server" />
</form>
</body>
</html>
