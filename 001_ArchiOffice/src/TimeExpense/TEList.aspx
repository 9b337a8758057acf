<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TEList" %>
<html>
<head id="Head1" runat="server"><title>Time and Expense list</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem><asp:ListItem>500</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="LinkButton4" runat="server" Text="LinkButton4" />
  <asp:LinkButton ID="lnkduplicate" runat="server" Text="Duplicate" />
  <asp:LinkButton ID="btnDelete" runat="server" Text="Delete" />
  <asp:LinkButton ID="btnDeleteAll" runat="server" Text="Delete all" />
  <asp:LinkButton ID="lnkMultiUpdate" runat="server" Text="Update" />
  <asp:LinkButton ID="LinkButton2" runat="server" Text="LinkButton2" />
  <asp:LinkButton ID="LinkButton1" runat="server" Text="LinkButton1" />
  <asp:LinkButton ID="LinkButton3" runat="server" Text="LinkButton3" />
  <asp:LinkButton ID="LinkButton5" runat="server" Text="LinkButton5" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="location='TimeSearch.aspx?Page=Time';return false;" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="Refind" OnClientClick="location='TimeSearch.aspx?Page=Time';return false;" />
  <asp:LinkButton ID="btnfindall" runat="server" Text="Find all" />
  <asp:LinkButton ID="lnkPrintTElist" runat="server" Text="Print" />
  <asp:LinkButton ID="lnkProject" runat="server" Text="Project" />
  <asp:LinkButton ID="lnkPahse" runat="server" Text="Phase" />
  <asp:LinkButton ID="lnkJobCode" runat="server" Text="Job code" />
  <asp:LinkButton ID="lnkBoth" runat="server" Text="Phase and code" />
  <asp:LinkButton ID="lnkRole" runat="server" Text="Role" />
  <asp:LinkButton ID="lnkBill" runat="server" Text="Bill" />
  <asp:LinkButton ID="lnkUnBill" runat="server" Text="Unbill" />
  <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
  <asp:LinkButton ID="lnkUnApprove" runat="server" Text="Unapprove" />
  <asp:LinkButton ID="lnkBillRate" runat="server" Text="Bill rate" />
  <asp:LinkButton ID="lnkCostRate" runat="server" Text="Cost rate" />
  <asp:LinkButton ID="lnkChrgStatus" runat="server" Text="Charge status" />
  <asp:LinkButton ID="lnkReimb" runat="server" Text="Reimbursable" />
  <asp:LinkButton ID="lnkNonReimb" runat="server" Text="Non-reimbursable" />
  <asp:LinkButton ID="lnkEmpReimb" runat="server" Text="Employee reimbursable" />
  <asp:LinkButton ID="lnkEmpNonReimb" runat="server" Text="Employee non-reimbursable" />
  <asp:LinkButton ID="lnkEmpPaidOut" runat="server" Text="Employee paid out" />
  <asp:LinkButton ID="lnkEmpNotPaidOut" runat="server" Text="Employee not paid out" />
  <asp:LinkButton ID="lnkApplyMarkUP" runat="server" Text="Apply markup" />
  <asp:LinkButton ID="lnkRemoveMarkUp" runat="server" Text="Remove markup" />
  <asp:GridView ID="gridTE" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate>
        <asp:CheckBox ID="chkSelect" runat="server" onclick="fp_SelectSlips()" />
        <asp:HiddenField ID="hiddenTEid" runat="server" Value='<%# Eval("time_expense_id") %>' />
        <asp:HiddenField ID="hdnInvoiceID" runat="server" Value='<%# Eval("invoice_id") %>' />
        <asp:HiddenField ID="hdnOldInvoiceAmount" runat="server" Value='<%# Eval("invoiced_amount") %>' />
        <asp:HiddenField ID="hdnDescriptionChanged" runat="server" Value="False" />
        <asp:HiddenField ID="HiddenPhaseName" runat="server" Value='<%# Eval("phase_id") %>' />
        <asp:HiddenField ID="HiddenJobCodeName" runat="server" Value='<%# Eval("job_code_id") %>' />
        <asp:Label ID="slip_type_id" runat="server" Text='<%# Eval("slip_type_id") %>' />
      </ItemTemplate></asp:TemplateField>
      <asp:HyperLinkField HeaderText="Status" DataTextField="clc_completion_image" DataNavigateUrlFields="postbackURL" SortExpression="clc_completion_image" />
      <asp:BoundField HeaderText="Date" DataField="slip_date" DataFormatString="{0:d}" SortExpression="slip_date" />
      <asp:BoundField HeaderText="Employee" DataField="UserName" SortExpression="UserName" />
      <asp:BoundField HeaderText="Type" DataField="slip_type" SortExpression="slip_type" />
      <asp:TemplateField HeaderText="Project" SortExpression="clc_project_name"><ItemTemplate>
        <asp:Label ID="lblpnum" runat="server" Text='<%# Eval("clc_project_number") %>' />
        <asp:Label ID="lblpname" runat="server" Text='<%# Eval("clc_project_name") %>' />
      </ItemTemplate></asp:TemplateField>
      <asp:BoundField HeaderText="Phase" DataField="clc_display_phasename" SortExpression="clc_display_phasename" />
      <asp:TemplateField HeaderText="Code" SortExpression="job_code_name"><ItemTemplate><asp:TextBox ID="Job_Code" runat="server" Text='<%# Eval("job_code_name") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Description" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' onchange="this.parentNode.parentNode.querySelector('input[id*=hdnDescriptionChanged]').value = 'True'" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Hours" SortExpression="hours"><ItemTemplate><asp:TextBox ID="Hours" runat="server" Text='<%# Eval("hours") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Rate" SortExpression="bill_rate"><ItemTemplate><asp:Label ID="lbllbillrate" runat="server" Text='<%# Eval("bill_rate") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Ext" SortExpression="total"><ItemTemplate><asp:Label ID="lbllexttotal" runat="server" Text='<%# Eval("total") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:HiddenField ID="slipid" runat="server" />
  <asp:Label ID="lblhours" runat="server" />
  <asp:TextBox ID="txthours" runat="server" />
  <asp:Label ID="lblTime" runat="server" />
  <asp:TextBox ID="txttime" runat="server" />
  <asp:Label ID="lblExpense" runat="server" />
  <asp:TextBox ID="txtexpense" runat="server" />
  <asp:HiddenField ID="hdnsec" runat="server" />
  <asp:HiddenField ID="hdnUserID" runat="server" />
  <asp:HiddenField ID="hdnProjectID" runat="server" />
  <asp:HiddenField ID="hdnPhaseID" runat="server" />
  <asp:HiddenField ID="teselectedid" runat="server" />
  <asp:HiddenField ID="newProjectID" runat="server" />
  <asp:HiddenField ID="hndslipCount" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:HiddenField ID="hdnGridUserCount" runat="server" />
  <asp:HiddenField ID="HiddenField2" runat="server" />
  <asp:HiddenField ID="hdnEditSecurity" runat="server" />
  <asp:HiddenField ID="hdnButtonFindValue" runat="server" />
  <asp:HiddenField ID="hdnButtonFindAllValue" runat="server" />
  <asp:HiddenField ID="hdnSortingValue" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnTotalRecords" runat="server" />
  <asp:HiddenField ID="hdnPageNo" runat="server" />
  <asp:HiddenField ID="hdnSelectedPage" runat="server" />
  <asp:HiddenField ID="hdnPageSize" runat="server" />
  <asp:HiddenField ID="hdnShowTotalRecordsSQL" runat="server" />
  <asp:Label ID="lblMsg" runat="server" />
  <asp:DropDownList ID="ddlProject" runat="server" />
  <asp:Button ID="btnUpdateProject" runat="server" Text="Update" />
  <asp:Button ID="Button4" runat="server" Text="Button4" />
  <asp:Label ID="lblphjbMsg" runat="server" />
  <asp:Label ID="lbltxt" runat="server" />
  <asp:TextBox ID="txtPhase" runat="server" />
  <asp:HiddenField ID="newPhaseID" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtjobCode" runat="server" />
  <asp:HiddenField ID="newJobCode" runat="server" />
  <asp:HiddenField ID="hdnoptionChose" runat="server" />
  <asp:Button ID="btnUpdatePhJb" runat="server" Text="Update" />
  <asp:Button ID="Button3" runat="server" Text="Button3" />
  <asp:Label ID="lblRole" runat="server" />
  <asp:TextBox ID="txtRole" runat="server" />
  <asp:Button ID="btnUpdateRole" runat="server" Text="Update" />
  <asp:Button ID="btnCancelUpdateRole" runat="server" Text="btnCancelUpdateRole" />
  <asp:Label ID="lbInvoiceMsg" runat="server" />
  <asp:DropDownList ID="ddlInvoices" runat="server" />
  <asp:Button ID="btnMarkBilled" runat="server" Text="Mark billed" />
  <asp:Button ID="btnCancelBilled" runat="server" Text="btnCancelBilled" />
  <asp:Label ID="lbleditcostrate" runat="server" />
  <asp:TextBox ID="txtCostRate" runat="server" />
  <asp:HiddenField ID="HiddenField1" runat="server" />
  <asp:Button ID="btnUpdateCoseRate" runat="server" Text="Update" />
  <asp:Button ID="Button6" runat="server" Text="Button6" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddlchargestatus" runat="server"><asp:ListItem Value="1">Charge</asp:ListItem><asp:ListItem Value="0">No Charge</asp:ListItem><asp:ListItem Value="-1">Hold</asp:ListItem></asp:DropDownList>
  <asp:Button ID="btnUpdateUpdateChrgStatus" runat="server" Text="Update" />
  <asp:Button ID="Button9" runat="server" Text="Button9" />
  <asp:TextBox ID="txtCharge" runat="server" />
  <asp:TextBox ID="txtNoCharge" runat="server" />
  <asp:TextBox ID="txtHold" runat="server" />
  <asp:TextBox ID="txtTotal" runat="server" />
  <asp:Button ID="btnUpdateSlips" runat="server" Text="Update" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
</form>
</body>
</html>
