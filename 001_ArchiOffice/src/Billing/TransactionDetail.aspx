<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TransactionDetail" %>
<html>
<head id="Head1" runat="server"><title>TransactionDetail</title><script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body>
<form id="TransactionDetailFrm" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:LinkButton ID="lnklist" runat="server" Text="lnklist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:TextBox ID="transnoTxt" runat="server" />
  <asp:TextBox ID="refernceTxt" runat="server" />
  <asp:LinkButton ID="clinetLnl" runat="server" Text="clinetLnl" />
  <asp:TextBox ID="billingclinetTXt" runat="server" />
  <asp:TextBox ID="notesTxt" runat="server" />
  <asp:TextBox ID="transDate" runat="server" />
  <asp:CheckBox ID="chkexported" runat="server" />
  <asp:HiddenField ID="selectedtranstype1" runat="server" />
  <asp:RadioButton ID="paymentRdo" runat="server" GroupName="transType" />
  <asp:RadioButton ID="retainerRdo" runat="server" GroupName="transType" />
  <asp:RadioButton ID="creditRdo" runat="server" GroupName="transType" />
  <asp:RadioButton ID="refundRdo" runat="server" GroupName="transType" />
  <asp:TextBox ID="amountbalanceTxt" runat="server" />
  <asp:TextBox ID="amountTxt" runat="server" />
  <asp:TextBox ID="retainerbalanceTxt" runat="server" />
  <asp:TextBox ID="amountremaingTxt" runat="server" />
  <asp:HiddenField ID="hiddenamountremain" runat="server" />
  <asp:TextBox ID="amounttoapplyTxt" runat="server" />
  <iframe id="frmInvoiceList" name="frmInvoiceList" src="TransactionDetailInvoiceList.aspx"></iframe>
  <iframe id="frmProjectList" name="frmProjectList" src="TransactionDetailPojectList.aspx"></iframe>
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <a href="#" onclick="return fp_DeleteTransaction();">Delete</a>
  <asp:RadioButtonList ID="creditaccountlst" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddlproject" runat="server" />
  <asp:DropDownList ID="ddlprojectname" runat="server" />
  <asp:Button ID="btncancelallocation" runat="server" Text="btncancelallocation" />
  <asp:Button ID="btnallocatfund" runat="server" Text="btnallocatfund" />
  <asp:Button ID="btncancelcredit" runat="server" Text="btncancelcredit" />
  <asp:Button ID="btndisccredit" runat="server" Text="btndisccredit" />
  <asp:HiddenField ID="selectedtranstype" runat="server" />
  <asp:HiddenField ID="_creditAcCode" runat="server" />
  <asp:HiddenField ID="_creditAcName" runat="server" />
  <asp:HiddenField ID="_paymentToRetainer" runat="server" />
  <asp:HiddenField ID="_retainerBalance" runat="server" />
  <asp:HiddenField ID="_transAmt" runat="server" />
  <asp:HiddenField ID="_amtRemaning" runat="server" />
  <asp:HiddenField ID="hdnDelTran" runat="server" />
  <asp:HiddenField ID="hndTransactionTypeStatus" runat="server" />
  <asp:HiddenField ID="hdnclientid" runat="server" />
  <asp:HiddenField ID="hdntranProjectID" runat="server" />
  <asp:HiddenField ID="hdnRefundAmount" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="hdnTransactionAmount" runat="server" />
  <asp:HiddenField ID="hdnRequestFrom" runat="server" />
</form>
</body>
</html>
