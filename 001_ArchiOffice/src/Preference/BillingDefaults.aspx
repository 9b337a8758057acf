<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.BillingDefaults" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtInvNo" runat="server" />
  <asp:ImageButton ID="imgMAC" runat="server" AlternateText="imgMAC" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddPaymentTerms" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:CheckBox ID="chkSlipRequire" runat="server" Text="chkSlipRequire" />
  <asp:Label ID="Label16" runat="server" />
  <asp:CheckBox ID="chkShowBillingHeaderFooter" runat="server" Text="chkShowBillingHeaderFooter" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="optShowProjectBalance" runat="server" GroupName="BalanceDue" Text="optShowProjectBalance" />
  <asp:RadioButton ID="optShowInvoiceTotal" runat="server" GroupName="BalanceDue" Text="optShowInvoiceTotal" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtExpenseMarkup" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtTimerRound" runat="server" />
  <asp:DropDownList ID="ddExpenseMarkup" runat="server">
    <asp:ListItem Value="1" Text="%" />
    <asp:ListItem Value="0" Text="Amount" />
  </asp:DropDownList>
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtBillingEfficiency" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddBillingPeriod" runat="server">
    <asp:ListItem Value="Monthly" Text="Monthly" />
    <asp:ListItem Value="Weekly" Text="Weekly" />
  </asp:DropDownList>
  <asp:Label ID="Label9" runat="server" />
  <asp:DropDownList ID="ddInvoiceTemplate" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:RadioButton ID="optViewer" runat="server" GroupName="InvoiceOutput" Text="optViewer" />
  <asp:RadioButton ID="optPDF" runat="server" GroupName="InvoiceOutput" Text="optPDF" />
  <asp:RadioButton ID="optRTF" runat="server" GroupName="InvoiceOutput" Text="optRTF" />
  <asp:Label ID="Label11" runat="server" />
  <asp:ImageButton ID="ImgPC" runat="server" AlternateText="ImgPC" />
  <asp:TextBox ID="txtInvoicePathPC" runat="server" />
  <asp:ImageButton ID="imgInvNumber" runat="server" AlternateText="imgInvNumber" />
  <asp:TextBox ID="txtInvoicePathMAC" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:CheckBox ID="chkDetailedDraft" runat="server" Text="chkDetailedDraft" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
