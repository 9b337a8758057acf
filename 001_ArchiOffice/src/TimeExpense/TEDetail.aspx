<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TEDetail" %>
<html>
<head><title>Time and Expense slip</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="TeDeailForm" runat="server" enctype="multipart/form-data">
  <div id="Main" runat="server"></div>
  <asp:Button ID="cmdAddUpdate" runat="server" Text="Add/Update" />
  <div id="Div_EditableFields" runat="server"></div>
  <asp:Panel ID="pnlTextFields" runat="server"></asp:Panel>
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtEmpName" runat="server" onkeyup="fp_SlipLookup(this,event,'employee','HiddenEmpName')" onfocus="fp_SlipLookup(this,event,'employee','HiddenEmpName')" onchange="fp_SlipRate(true)" />
  <asp:TextBox ID="txtProjectName" runat="server" onkeyup="fp_SlipLookup(this,event,'project','HiddenProjectName')" onfocus="fp_SlipLookup(this,event,'project','HiddenProjectName')" onchange="fp_SlipProjectChanged(['txtPhaseName','HiddenPhaseName','txtJobCodeName','HiddenJobCodeName']);fp_SlipTax();fp_SlipRate()" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Image ID="imgSlipstatus" runat="server" />
  <asp:Label ID="lblTEStatus" runat="server" />
  <asp:Panel ID="pnlApprovedcontrols" runat="server"></asp:Panel>
  <asp:CheckBox ID="chkrequireApproval" runat="server" AutoPostBack="true" Text="Approved" />
  <asp:Label ID="lblApprovedBy" runat="server" />
  <asp:TextBox ID="txtPhaseName" runat="server" onkeyup="fp_SlipLookup(this,event,'phase','HiddenPhaseName','HiddenProjectName')" onfocus="fp_SlipLookup(this,event,'phase','HiddenPhaseName','HiddenProjectName')" onchange="fp_SlipPhaseHours()" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtJobCodeName" runat="server" onkeyup="fp_SlipLookup(this,event,'code','HiddenJobCodeName','HiddenProjectName')" onfocus="fp_SlipLookup(this,event,'code','HiddenJobCodeName','HiddenProjectName')" onchange="fp_SlipTax();fp_SlipRate()" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txttask" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:RadioButton ID="optTime" runat="server" GroupName="slipType" Text="Time" Checked="true" />
  <asp:RadioButton ID="optExpense" runat="server" GroupName="slipType" Text="Expense" />
  <asp:CheckBox ID="chkER" runat="server" Text="Employee reimbursable" />
  <asp:CheckBox ID="chkEPO" runat="server" Text="Employee paid out" />
  <asp:CheckBox ID="chkClientNR" runat="server" Text="Client non-reimbursable" />
  <asp:CheckBox ID="chkApplymarkup" runat="server" Text="Apply markup" />
  <asp:Label ID="lblRole_Exp_Type" runat="server" />
  <asp:DropDownList ID="ddRole" runat="server" />
  <asp:DropDownList ID="ddExpenseType" runat="server" onchange="fp_SlipExpenseCode()" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="lblHrsUsed" runat="server" />
  <div id="div_Timer" runat="server"></div>
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtStartTime" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtEndTime" runat="server" />
  <asp:ImageButton ID="cmd_Timer" runat="server" AlternateText="cmd_Timer" />
  <asp:ImageButton ID="cmd_Clear" runat="server" AlternateText="cmd_Clear" />
  <div id="div_Receipt" runat="server"></div>
  <asp:Label ID="Label7" runat="server" />
  <asp:LinkButton ID="lnkrcpt" runat="server" Text="lnkrcpt" />
  <asp:ImageButton ID="imgbtnattachrcpt" runat="server" AlternateText="imgbtnattachrcpt" />
  <asp:ImageButton ID="imgbtnclearrecipt" runat="server" AlternateText="imgbtnclearrecipt" />
  <asp:Label ID="lblTimedisplay" runat="server" />
  <asp:Label ID="labExpenseDisplay" runat="server" />
  <asp:Label ID="lblHrs_Units" runat="server" />
  <asp:TextBox ID="txtHours" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtRate" runat="server" />
  <asp:Label ID="lblAmount" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="ddRateType" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:Label ID="lblTotalWithTax" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ddChargeStatus" runat="server" />
  <a id="lnkslipstatus" runat="server"></a>
  <asp:Label ID="lblStatus" runat="server" />
  <asp:Label ID="lblInvoiceNumber" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" />
  <asp:Label ID="Label21" runat="server" />
  <asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" />
  <asp:Label ID="lblHrsRemaining" runat="server" />
  <div id="TE_Entries" runat="server"></div>
  <asp:Label ID="Label22" runat="server" />
  <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label24" runat="server" />
  <asp:Label ID="Label30" runat="server" />
  <asp:Label ID="lblCstmTaxPST" runat="server" />
  <asp:CheckBox ID="chkapplyPST" runat="server" onclick="fp_SlipTaxFlag('chkapplyPST','hdnchkPST')" />
  <asp:Label ID="Label32" runat="server" />
  <asp:TextBox ID="txtapplyPST" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="lblCstmTaxGST" runat="server" />
  <asp:CheckBox ID="chkapplyGST" runat="server" onclick="fp_SlipTaxFlag('chkapplyGST','hdnchkGST')" />
  <asp:Label ID="Label33" runat="server" />
  <asp:TextBox ID="txtapplyGST" runat="server" />
  <asp:Label ID="Lbel" runat="server" />
  <asp:Label ID="lblExt" runat="server" />
  <asp:Label ID="lblCstmPSTBtm" runat="server" />
  <asp:Label ID="lblCalTax1" runat="server" />
  <asp:Label ID="lblCstmGSTBtm" runat="server" />
  <asp:Label ID="lblCalTax2" runat="server" />
  <asp:Label ID="Label28" runat="server" />
  <asp:Label ID="lblCalcTaxTotal" runat="server" />
  <asp:DropDownList ID="ddProject" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label23" runat="server" />
  <asp:TextBox ID="txtGridDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdPrevDayGrid" runat="server" AlternateText="cmdPrevDayGrid" />
  <asp:ImageButton ID="cmdTodaytDayGrid" runat="server" AlternateText="cmdTodaytDayGrid" />
  <asp:ImageButton ID="cmdNextDayGrid" runat="server" AlternateText="cmdNextDayGrid" />
  <div id="div_TEGrid" runat="server"></div>
  <asp:GridView ID="gridDetails" runat="server" DataKeyNames="TEID"><Columns><asp:TemplateField><ItemTemplate><div id="div_Hrs" runat="server"></div></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
  <asp:TextBox ID="txttotalhours" runat="server" />
  <asp:TextBox ID="txtexptotal" runat="server" />
  <asp:Label ID="lblcurrent" runat="server" />
  <asp:Label ID="lblresult" runat="server" />
  <asp:HiddenField ID="Hidden_TEID" runat="server" />
  <asp:HiddenField ID="HiddenProjectName" runat="server" />
  <asp:HiddenField ID="HiddenPhaseName" runat="server" />
  <asp:HiddenField ID="HiddenJobCodeName" runat="server" />
  <asp:HiddenField ID="Hiddentask" runat="server" />
  <asp:HiddenField ID="HiddenEmpName" runat="server" />
  <asp:HiddenField ID="HiddenStartTime" runat="server" />
  <asp:HiddenField ID="HiddenEndTime" runat="server" />
  <asp:HiddenField ID="HiddenIndexWanted" runat="server" />
  <asp:HiddenField ID="_EmployeeLIst" runat="server" />
  <asp:HiddenField ID="Hiddenstate" runat="server" />
  <asp:HiddenField ID="datastate" runat="server" />
  <asp:HiddenField ID="HiddenEntryType" runat="server" />
  <asp:HiddenField ID="hiddeniscostratechanged" runat="server" />
  <asp:HiddenField ID="hiddeniscostrate" runat="server" />
  <asp:HiddenField ID="hiddeneditable" runat="server" />
  <asp:HiddenField ID="HiddenField1" runat="server" />
  <asp:HiddenField ID="Hiddenusertaskfortask" runat="server" />
  <asp:HiddenField ID="hiddenHoursUsed" runat="server" />
  <asp:HiddenField ID="hiddenHoursRemaining" runat="server" />
  <asp:HiddenField ID="HiddenTimerRoundToMinutes" runat="server" />
  <asp:HiddenField ID="filenamechanged" runat="server" />
  <asp:HiddenField ID="rowid" runat="server" />
  <asp:HiddenField ID="HiddentxtEmpName" runat="server" />
  <asp:HiddenField ID="taxParams" runat="server" />
  <asp:HiddenField ID="hdninvoicid" runat="server" />
  <asp:HiddenField ID="hdninvoiceno" runat="server" />
  <asp:HiddenField ID="hdntax_method" runat="server" />
  <asp:HiddenField ID="hdntax_rate1" runat="server" />
  <asp:HiddenField ID="hdntax_rate2" runat="server" />
  <asp:HiddenField ID="hdntax_rate_exp" runat="server" />
  <asp:HiddenField ID="hdntax_rate_time" runat="server" />
  <asp:HiddenField ID="hdnprojecttaxdetail" runat="server" />
  <asp:HiddenField ID="hdnPSTGST" runat="server" />
  <asp:HiddenField ID="hdnreceiptName" runat="server" />
  <asp:HiddenField ID="pnumber" runat="server" />
  <asp:HiddenField ID="pname" runat="server" />
  <asp:HiddenField ID="hdnReceiptPath" runat="server" />
  <asp:HiddenField ID="hdnempRate" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnOldPhaseID" runat="server" />
  <asp:HiddenField ID="hdnFlagHourly" runat="server" />
  <asp:DropDownList ID="ddlteemployee" runat="server" />
  <asp:HiddenField ID="hdncurrentID" runat="server" />
  <asp:HiddenField ID="hdnIDcollection" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:HiddenField ID="hdnServiceType" runat="server" />
  <asp:HiddenField ID="hdnchkPST" runat="server" />
  <asp:HiddenField ID="hdnchkGST" runat="server" />
  <asp:Button ID="saveBtn" runat="server" Text="Save" />
  <asp:FileUpload ID="floadreceipt" runat="server" />
  <asp:TextBox ID="txtusercostrate" runat="server" />
  <asp:Panel ID="pnlsliptax" runat="server"></asp:Panel>
  <asp:DropDownList ID="ddlTaxType" runat="server" />
</form>
</body>
</html>
