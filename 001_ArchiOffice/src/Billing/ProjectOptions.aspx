<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectOptions" %>
<html>
<head id="Head1" runat="server"><title>ProjectOptions</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:DropDownList ID="InvoiceMethodLst" runat="server"><asp:ListItem Value="HourlyRate">Hourly Rate</asp:ListItem><asp:ListItem Value="ss">Stipulated Sum</asp:ListItem><asp:ListItem Value="mod/DPE">Multiple of DSE/DPE</asp:ListItem><asp:ListItem Value="poc">Percent of Construction</asp:ListItem><asp:ListItem Value="UnitCost">Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblpercnt" runat="server" />
  <asp:TextBox ID="pocPercentTxb" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="pocValueTxb" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="pocfeeTxb" runat="server" />
  <asp:CheckBox ID="hourlyCapChk" runat="server" />
  <asp:Label ID="lblAmt" runat="server" />
  <asp:TextBox ID="hourlyAmountTxb" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="ssamountTxb" runat="server" />
  <asp:CheckBox ID="modcapChk" runat="server" />
  <asp:Label ID="modAmountlbl" runat="server" />
  <asp:TextBox ID="modAmountTxb" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="modrateTxb" runat="server" />
  <asp:Label ID="Label34" runat="server" />
  <asp:DropDownList ID="modLst" runat="server"><asp:ListItem Value="DSE">DSE</asp:ListItem><asp:ListItem Value="DPE">DPE</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblunitcostl" runat="server" />
  <asp:TextBox ID="unitcostsizeTxb" runat="server" />
  <asp:DropDownList ID="unitcostsizeLst" runat="server"><asp:ListItem Value="sq ft">sq ft</asp:ListItem><asp:ListItem Value="sq m">sq m</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="unitcostrateTxb" runat="server" />
  <asp:DropDownList ID="unitcostRateLst" runat="server"><asp:ListItem Value="sq ft">sq ft</asp:ListItem><asp:ListItem Value="sq m">sq m</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="unitcostamountTxb" runat="server" />
  <asp:LinkButton ID="NewInvLnk" runat="server" Text="NewInvLnk" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:LinkButton ID="lnkViewDraft" runat="server" Text="lnkViewDraft" />
  <asp:LinkButton ID="lnkDelDraft" runat="server" Text="lnkDelDraft" />
  <asp:LinkButton ID="lnkFinalizeDraft" runat="server" Text="lnkFinalizeDraft" />
  <a id="btnactionFinalize" runat="server">btnactionFinalize</a>
  <asp:LinkButton ID="lnkFinDraftAndPrint" runat="server" Text="lnkFinDraftAndPrint" />
  <asp:LinkButton ID="lnkFinRetDraft" runat="server" Text="lnkFinRetDraft" />
  <asp:LinkButton ID="lnkFinRetDraftAndPrint" runat="server" Text="lnkFinRetDraftAndPrint" />
  <asp:Label ID="dollarPast" runat="server" />
  <asp:Label ID="dollarCurrent" runat="server" />
  <asp:GridView ID="ProjectPhaseGrd" runat="server">
    <Columns><asp:TemplateField><ItemTemplate><asp:Label ID="percentagelbl" runat="server" Text='<%# Eval("clc_budget_percent", "{0} %") %>' /><asp:Label ID="actualpercentlbl" runat="server" Text='<%# Eval("ActPerc", "{0} %") %>' /><asp:Label ID="lblPastPercent" runat="server" Text='<%# Eval("clc_invoiced_percent", "{0} %") %>' /><asp:TextBox ID="txtcurrpct" runat="server" Text='<%# Eval("invoice_bill_percent") %>' /><asp:TextBox ID="txtcurramt" runat="server" Text='<%# Eval("invoice_bill_fees") %>' /><asp:GridView ID="ProjectPhaseGrd1" runat="server" OnRowDataBound="ProjectPhaseGrdN_RowBound">
    <Columns><asp:TemplateField><ItemTemplate><asp:Label ID="percentagelbl" runat="server" Text='<%# Eval("clc_budget_percent", "{0} %") %>' /><asp:Label ID="actualpercentlbl" runat="server" Text='<%# Eval("ActPerc", "{0} %") %>' /><asp:Label ID="lblPastPercent" runat="server" Text='<%# Eval("clc_invoiced_percent", "{0} %") %>' /><asp:TextBox ID="txtcurrpct" runat="server" Text='<%# Eval("invoice_bill_percent") %>' /><asp:TextBox ID="txtcurramt" runat="server" Text='<%# Eval("invoice_bill_fees") %>' /></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView>
  <asp:TextBox ID="txtTotBudPerc" runat="server" />
  <asp:TextBox ID="txtTotBudStip" runat="server" />
  <asp:TextBox ID="txtTotActPerc" runat="server" />
  <asp:TextBox ID="txtTotActFee" runat="server" />
  <asp:TextBox ID="txtTotPastPerc" runat="server" />
  <asp:TextBox ID="txtTotPastAmt" runat="server" />
  <asp:TextBox ID="txtTotCurrPerc" runat="server" />
  <asp:TextBox ID="txtTotCurrAmt" runat="server" />
  <asp:TextBox ID="txtTotRem" runat="server" />
  <asp:Panel ID="divadjustment" runat="server"></asp:Panel>
  <asp:Panel ID="divinvoice" runat="server"></asp:Panel>
  <asp:Panel ID="divintrest" runat="server"></asp:Panel>
  <asp:Panel ID="divtax" runat="server"></asp:Panel>
  <asp:Panel ID="divinvoiceformat" runat="server"></asp:Panel>
  <asp:Panel ID="divinvoiceoutput" runat="server"></asp:Panel>
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="hourlySlpAdjLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblhAdj" runat="server" />
  <asp:DropDownList ID="hourlyAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="hourlyAdjTxb" runat="server" />
  <asp:Label ID="lblHlyAppTo" runat="server" />
  <asp:DropDownList ID="hourlyApplytoLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblHlyDesc" runat="server" />
  <asp:TextBox ID="hourlyAdjDescTxb" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:DropDownList ID="modAdjLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="modAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="modAdjVal" runat="server" />
  <asp:Label ID="lblModAppTo" runat="server" />
  <asp:DropDownList ID="modApplytoLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblModDesc" runat="server" />
  <asp:TextBox ID="modAdjDescTxb" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="pocAdjLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label16" runat="server" />
  <asp:DropDownList ID="pocAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="pocAdjTxb" runat="server" />
  <asp:Label ID="lblPocAppTo" runat="server" />
  <asp:DropDownList ID="pocApplyLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblPocDesc" runat="server" />
  <asp:TextBox ID="pocDescTxb" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ssAdjLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label19" runat="server" />
  <asp:DropDownList ID="ssAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="ssAdjTxb" runat="server" />
  <asp:Label ID="lblSSAppTo" runat="server" />
  <asp:DropDownList ID="ssApplytoLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblSSDesc" runat="server" />
  <asp:TextBox ID="ssAdjDescTxb" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ucAdjLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label21" runat="server" />
  <asp:DropDownList ID="unitcostAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="unitcostAdjTxt" runat="server" />
  <asp:Label ID="lblUCtAppTo" runat="server" />
  <asp:DropDownList ID="unitcostApplyLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblUCDes" runat="server" />
  <asp:TextBox ID="unitcostDescTxt" runat="server" />
  <asp:Label ID="lblexp" runat="server" />
  <asp:DropDownList ID="pmarkupLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="expmarkupTxb" runat="server" />
  <asp:CheckBox ID="includeStatementChk" runat="server" />
  <asp:CheckBox ID="showretainerChk" runat="server" />
  <asp:CheckBox ID="showfeeCalculationChk" runat="server" />
  <asp:CheckBox ID="showDetailedDraftChk" runat="server" />
  <asp:CheckBox ID="chkUseProjSpcInvNo" runat="server" />
  <asp:TextBox ID="txtPSInvoiceNum" runat="server" />
  <asp:ImageButton ID="imgInvNumber" runat="server" AlternateText="imgInvNumber" />
  <asp:Label ID="Label24" runat="server" />
  <asp:DropDownList ID="ddlpaymentterm" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:DropDownList ID="ddlInterestTerm" runat="server" />
  <asp:Label ID="Label26" runat="server" />
  <asp:TextBox ID="txtannualrate" runat="server" />
  <asp:CheckBox ID="chkompoundintrest" runat="server" />
  <asp:Label ID="Label29" runat="server" />
  <asp:DropDownList ID="ddlTaxType" runat="server"><asp:ListItem Value="no_tax">No tax</asp:ListItem><asp:ListItem Value="flat_rate">Flat rate</asp:ListItem><asp:ListItem Value="two_rates">Two rates</asp:ListItem><asp:ListItem Value="slip_specific">Slip specific</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblCstmTaxPST" runat="server" />
  <asp:TextBox ID="txtapplyPST" runat="server" />
  <asp:Label ID="lblCstmTaxGST" runat="server" />
  <asp:TextBox ID="txtapplyGST" runat="server" />
  <asp:Label ID="lblTimeTax" runat="server" />
  <asp:TextBox ID="txtTimeTxt" runat="server" />
  <asp:Label ID="lblExpTax" runat="server" />
  <asp:TextBox ID="txtExpTxt" runat="server" />
  <asp:Button ID="btntaxdone" runat="server" Text="btntaxdone" />
  <div id="div_TEGrid" runat="server"></div>
  <asp:GridView ID="gridDetails" runat="server">
    <Columns><asp:TemplateField><ItemTemplate><asp:HiddenField ID="jcid" runat="server" Value='<%# Eval("project_job_code_id") %>' /><asp:TextBox ID="txtRate" runat="server" Text='<%# Eval("tax_slipspecific_rate") %>' /><asp:CheckBox ID="chkGST" runat="server" /><asp:CheckBox ID="chkPST" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView>
  <asp:Label ID="lbl" runat="server" />
  <asp:DropDownList ID="invoicesummarizebyLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label27" runat="server" />
  <asp:CheckBox ID="invoicetimeslipChk" runat="server" />
  <asp:DropDownList ID="invoicetimeslipLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:CheckBox ID="showhoursChk" runat="server" />
  <asp:CheckBox ID="showrateChk" runat="server" />
  <asp:CheckBox ID="chkShowBasic" runat="server" />
  <asp:CheckBox ID="chkShowAdditional" runat="server" />
  <asp:Label ID="Label28" runat="server" />
  <asp:CheckBox ID="invoiceexpenceChk" runat="server" />
  <asp:DropDownList ID="invoiceexpenceLst" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:DropDownList>
  <asp:CheckBox ID="showquntyrateChk" runat="server" />
  <asp:RadioButton ID="showprojectbalanceRdo" runat="server" GroupName="balanceDue" />
  <asp:RadioButton ID="showinvoicetotalRdo" runat="server" GroupName="balanceDue" />
  <asp:CheckBox ID="showTaskForTime" runat="server" />
  <asp:Label ID="Label30" runat="server" />
  <asp:TextBox ID="invoicetitleTxt" runat="server" />
  <asp:Label ID="Label37" runat="server" />
  <asp:CheckBox ID="displayattopChk" runat="server" />
  <asp:TextBox ID="invoicemessageTxt" runat="server" />
  <asp:Label ID="formatin" runat="server" />
  <asp:DropDownList ID="invoicetemplateLst" runat="server" />
  <asp:Label ID="lbo" runat="server" />
  <asp:RadioButton ID="VwrRdo" runat="server" GroupName="outputFormat" />
  <asp:RadioButton ID="PdfRdo" runat="server" GroupName="outputFormat" />
  <asp:RadioButton ID="rtfRdo" runat="server" GroupName="outputFormat" />
  <asp:TextBox ID="txtBillingNotes" runat="server" />
  <asp:Label ID="Label39" runat="server" />
  <asp:Label ID="Label40" runat="server" />
  <asp:Label ID="Label38" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label41" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtInvNum" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="btnContinue" runat="server" Text="btnContinue" OnClientClick="fp_ContinueInvoice();" />
  <asp:HiddenField ID="hdnBudFeeType" runat="server" />
  <asp:HiddenField ID="hdnInvMethod" runat="server" />
  <asp:Panel ID="pnlMsgbox" runat="server"></asp:Panel>
  <asp:Label ID="lblBugMsg" runat="server" />
  <asp:Button ID="pnlBtnChange" runat="server" Text="pnlBtnChange" />
  <asp:Button ID="pnlBtnBudget" runat="server" Text="pnlBtnBudget" />
  <asp:Button ID="pnlBtnCancel" runat="server" Text="pnlBtnCancel" />
  <div id="divRetainer" runat="server"></div>
  <asp:TextBox ID="txtRetAvail" runat="server" />
  <asp:TextBox ID="txtInvAmt" runat="server" />
  <asp:TextBox ID="txtRetApply" runat="server" />
  <asp:TextBox ID="txtInvBal" runat="server" />
  <asp:HiddenField ID="hdnInvTimeLst" runat="server" />
  <asp:HiddenField ID="hdnInvExpLst" runat="server" />
  <asp:HiddenField ID="hdnoptNew" runat="server" />
  <asp:HiddenField ID="hdnTaxArr" runat="server" />
  <asp:HiddenField ID="hdnSelTab" runat="server" />
  <asp:HiddenField ID="hdnProjType" runat="server" />
  <asp:HiddenField ID="hdnDraftInvNo" runat="server" />
  <asp:HiddenField ID="hdnMode" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" Value="False" />
  <asp:HiddenField ID="hdnDraftExists" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnUCAmt" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnDetectChanges" runat="server" />
  <asp:HiddenField ID="hdnPrintFinalizeInvoice" runat="server" />
  <asp:HiddenField ID="hdnchkShowBasic" runat="server" />
  <asp:HiddenField ID="hdnchkShowAdditional" runat="server" />
</form>
</body>
</html>
