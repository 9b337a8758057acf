<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectInvoiceBase" %>
<html>
<head id="Head1" runat="server"><title>ProjectInvoices</title><script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="lbl" runat="server" />
  <asp:TextBox ID="invoicefromdateTxt" runat="server" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="invoicetodateTxt" runat="server" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlNoOfRows" runat="server"><asp:ListItem Value="25">25</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="100">100</asp:ListItem></asp:DropDownList>
  <a id="lnkCreateInv" runat="server">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server" href="#" onclick="return fp_deleteDraft();">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server" href="#" onclick="return fp_FinalizeDraft();">lnkFinDraft</a>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <a id="lnkEmail" runat="server" href="#" onclick="return sendEmails();">lnkEmail</a>
  <asp:GridView ID="projectinvoicesGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="invoice_id" ShowFooter="true" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="invoice_date" HeaderText="invoice_date" SortExpression="invoice_date" />
      <asp:BoundField DataField="invoice_number" HeaderText="invoice_number" SortExpression="invoice_number" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="invoicemethod" runat="server" Text='<%# Eval("invoice_method") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="ADJUST" HeaderText="ADJUST" SortExpression="ADJUST" />
      <asp:BoundField DataField="INTEREST" HeaderText="INTEREST" SortExpression="INTEREST" />
      <asp:BoundField DataField="CAP" HeaderText="CAP" SortExpression="CAP" />
      <asp:BoundField DataField="NOCAP" HeaderText="NOCAP" SortExpression="NOCAP" />
      <asp:BoundField DataField="EXP" HeaderText="EXP" SortExpression="EXP" />
      <asp:BoundField DataField="TOTAL" HeaderText="TOTAL" SortExpression="TOTAL" />
      <asp:BoundField DataField="Balance" HeaderText="Balance" SortExpression="Balance" />
      <asp:BoundField DataField="TAX" HeaderText="TAX" SortExpression="TAX" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="islock" runat="server" Text='<%# Eval("Lock Icon") %>' /><asp:Image ID="lockimg" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="rptPrintStatement" runat="server" Text="rptPrintStatement" />
  <asp:LinkButton ID="rptPrintSummary" runat="server" Text="rptPrintSummary" />
  <asp:LinkButton ID="rptPrintClientStatement" runat="server" Text="rptPrintClientStatement" />
  <asp:TextBox ID="totalpaidTxt" runat="server" />
  <asp:TextBox ID="projectbalanceTxt" runat="server" />
  <asp:Button ID="btnPreviewInvoice" runat="server" Text="btnPreviewInvoice" OnClientClick="fp_SetSelectedInvoice();" />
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
  <asp:HiddenField ID="hdnInvoice" runat="server" />
  <asp:HiddenField ID="hdnInvoiceEdit" runat="server" />
  <asp:HiddenField ID="hdnCanEditinvoice" runat="server" />
  <asp:HiddenField ID="hdnClientId" runat="server" />
  <asp:HiddenField ID="hdnSelInvId" runat="server" />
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
</form>
</body>
</html>
