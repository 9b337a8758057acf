<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TEFilter" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head><title>Time and Expense filter</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddProject" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddProjectName" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label9" runat="server" />
  <asp:DropDownList ID="ddProjectPhase" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label11" runat="server" />
  <asp:DropDownList ID="ddProjectJobcode" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddStatus" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  <uc:DateTimeRangeSelector ID="drSlipsDate" runat="server" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem><asp:ListItem>500</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkMultiUpdate" runat="server" Text="Update" />
  <asp:GridView ID="gridTimeExpense" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField HeaderText="Attachment" DataField="HasAttachment" />
      <asp:TemplateField><ItemTemplate>
        <asp:Image ID="ImgAttach" runat="server" />
        <asp:CheckBox ID="chkSelect" runat="server" />
        <asp:HiddenField ID="slipid" runat="server" Value='<%# Eval("TEID") %>' />
        <asp:HiddenField ID="HiddenHours" runat="server" Value='<%# Eval("Hours") %>' />
        <asp:HiddenField ID="hdnInvoiceID" runat="server" Value='<%# Eval("invoice_id") %>' />
        <asp:HiddenField ID="hdnOldInvoiceAmount" runat="server" Value='<%# Eval("invoiced_amount") %>' />
        <asp:HiddenField ID="hdnDescriptionChanged" runat="server" Value="False" />
        <asp:HiddenField ID="HiddenPhaseName" runat="server" Value='<%# Eval("phase_id") %>' />
        <asp:HiddenField ID="HiddenJobCodeName" runat="server" Value='<%# Eval("job_code_id") %>' />
        <asp:Label ID="slip_type_id" runat="server" Text='<%# Eval("slip_type_id") %>' />
      </ItemTemplate></asp:TemplateField>
      <asp:BoundField HeaderText="Status" DataField="Completion_Image" SortExpression="Completion_Image" />
      <asp:BoundField HeaderText="Date" DataField="Slip_Date" DataFormatString="{0:d}" SortExpression="Slip_Date" />
      <asp:BoundField HeaderText="Employee" DataField="clc_user_name" SortExpression="clc_user_name" />
      <asp:BoundField HeaderText="Project" DataField="project_name" SortExpression="project_name" />
      <asp:BoundField HeaderText="Phase" DataField="phase_name" SortExpression="phase_name" />
      <asp:TemplateField HeaderText="Code" SortExpression="job_code_name"><ItemTemplate><asp:TextBox ID="Job_Code" runat="server" Text='<%# Eval("job_code_name") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Description" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' onchange="this.parentNode.parentNode.querySelector('input[id*=hdnDescriptionChanged]').value = 'True'" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Hours" SortExpression="Hours"><ItemTemplate><asp:TextBox ID="Hours" runat="server" Text='<%# Eval("Hours") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField HeaderText="Ext" DataField="total" SortExpression="total" />
      <asp:BoundField HeaderText="Total with tax" DataField="total_with_tax" SortExpression="total_with_tax" />
    </Columns>
  </asp:GridView>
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
  <asp:HiddenField ID="hdnEditSecurity" runat="server" />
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
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtjobCode" runat="server" />
  <asp:HiddenField ID="newJobCode" runat="server" />
  <asp:HiddenField ID="hdnoptionChose" runat="server" />
  <asp:Button ID="btnUpdatePhJb" runat="server" Text="Update" />
  <asp:Button ID="Button3" runat="server" Text="Button3" />
  <asp:Label ID="lbInvoiceMsg" runat="server" />
  <asp:DropDownList ID="ddlInvoices" runat="server" />
  <asp:Button ID="btnMarkBilled" runat="server" Text="Mark billed" />
  <asp:Button ID="btnCancelBilled" runat="server" Text="btnCancelBilled" />
  <asp:Label ID="lbleditcostrate" runat="server" />
  <asp:TextBox ID="txtCostRate" runat="server" />
  <asp:HiddenField ID="HiddenField1" runat="server" />
  <asp:Button ID="btnUpdateCoseRate" runat="server" Text="Update" />
  <asp:Button ID="Button6" runat="server" Text="Button6" />
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="ddlchargestatus" runat="server"><asp:ListItem Value="1">Charge</asp:ListItem><asp:ListItem Value="0">No Charge</asp:ListItem><asp:ListItem Value="-1">Hold</asp:ListItem></asp:DropDownList>
  <asp:Button ID="btnUpdateUpdateChrgStatus" runat="server" Text="Update" />
  <asp:Button ID="Button9" runat="server" Text="Button9" />
  <asp:LinkButton ID="lnkProject" runat="server" Text="Project" />
  <asp:LinkButton ID="lnkPahse" runat="server" Text="Phase" />
  <asp:LinkButton ID="lnkJobCode" runat="server" Text="Job code" />
  <asp:LinkButton ID="lnkBoth" runat="server" Text="Phase and code" />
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
  <asp:TextBox ID="txtCharge" runat="server" />
  <asp:TextBox ID="txtNoCharge" runat="server" />
  <asp:TextBox ID="txtHold" runat="server" />
  <asp:TextBox ID="txtTotal" runat="server" />
  <asp:Button ID="btnUpdateSlips" runat="server" Text="Update" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
</form>
</body>
</html>
