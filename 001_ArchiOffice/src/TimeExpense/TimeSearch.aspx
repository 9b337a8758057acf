<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TimeSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head><title>Time and Expense search</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="Button2" runat="server" Text="Button2" />
  <asp:Panel ID="pnlmain" runat="server">
  <asp:Panel ID="pnlcontrol" runat="server">
  <asp:Label ID="lblemployee" runat="server" />
  <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
  <asp:CheckBox ID="chkbx_ActiveOnly" runat="server" />
  <asp:Label ID="lblprojno" runat="server" />
  <asp:TextBox ID="txtproject_number_fm" runat="server" />
  <asp:Label ID="lbprojName" runat="server" />
  <asp:TextBox ID="txtproject_name_fm" runat="server" />
  <asp:Label ID="lblProjDepartment" runat="server" />
  <asp:TextBox ID="txtdepartment_fm" runat="server" />
  <asp:Label ID="lblPhase" runat="server" />
  <asp:TextBox ID="txtclc_display_phasename" runat="server" />
  <asp:Label ID="lblJobcode" runat="server" />
  <asp:TextBox ID="txtclc_display_jobcodename" runat="server" />
  <asp:Label ID="lbltask" runat="server" />
  <asp:TextBox ID="txtclc_display_taskname" runat="server" />
  <asp:Label ID="lbldate" runat="server" />
  <uc:DateTimeRangeSelector ID="drsslip_date" runat="server" />
  <asp:Label ID="lbltype" runat="server" />
  <asp:RadioButtonList ID="rdoslip_type_id" runat="server" />
  <asp:TextBox ID="txtclc_slip_code" runat="server" />
  <asp:Label ID="lblmarkup" runat="server" />
  <asp:RadioButtonList ID="rdoflag_markup" runat="server" />
  <asp:Label ID="lblnonre" runat="server" />
  <asp:RadioButtonList ID="rdoflag_reimbursable" runat="server" />
  <asp:Label ID="lblempim" runat="server" />
  <asp:RadioButtonList ID="rdoflag_employee_reimbursable" runat="server" />
  <asp:Label ID="lblhrs" runat="server" />
  <asp:TextBox ID="txthours" runat="server" />
  <asp:Label ID="lblratetype" runat="server" />
  <asp:TextBox ID="txtrate_type_id" runat="server" />
  <asp:Label ID="lbldesc" runat="server" />
  <asp:TextBox ID="txtdescription" runat="server" />
  <asp:Label ID="lblrole" runat="server" />
  <asp:TextBox ID="txtemployee_role" runat="server" />
  <asp:Label ID="lblslstatus" runat="server" />
  <asp:TextBox ID="txtcompletion_image" runat="server" />
  <asp:Label ID="lblchst" runat="server" />
  <asp:TextBox ID="txtcharge_status_id" runat="server" />
  <asp:Label ID="lblprjtype" runat="server" />
  <asp:TextBox ID="txtclc_project_type_name_fm" runat="server" />
  <asp:Label ID="prjstatus" runat="server" />
  <asp:TextBox ID="txtstatus_fm" runat="server" />
  <asp:Label ID="lblchgtype" runat="server" />
  <asp:RadioButtonList ID="rdoproject_type_display_ft" runat="server" />
  <asp:Label ID="lblprincipal" runat="server" />
  <asp:TextBox ID="txtprinciple_id_fm" runat="server" />
  <asp:CheckBox ID="chkPriciple_id" runat="server" />
  <asp:Label ID="lblprjleader" runat="server" />
  <asp:TextBox ID="txtproject_id" runat="server" />
  <asp:CheckBox ID="chkbx_Leader_ActiveOnly" runat="server" />
  <asp:Label ID="lblservicetype" runat="server" />
  <asp:RadioButtonList ID="rdoflag_cap_ft" runat="server" />
  <asp:Label ID="lblemppdout" runat="server" />
  <asp:RadioButtonList ID="rdoflag_employee_paid_out" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:RadioButtonList ID="rdoflag_approved" runat="server" />
  <asp:CheckBox ID="chkclc_project_requires_approval" runat="server" />
  <asp:Label ID="lblappby" runat="server" />
  <asp:TextBox ID="txtapproved_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_Approver_ActiveOnly" runat="server" />
  <asp:Label ID="lblinvoicest" runat="server" />
  <asp:TextBox ID="txt_Invoice_Status" runat="server" />
  <asp:Label ID="lblinvno" runat="server" />
  <asp:TextBox ID="txtclc_invoice_number" runat="server" />
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
  <asp:Button ID="btnextend" runat="server" Text="Extend" />
  <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
  <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
  </asp:Panel>
</form>
</body>
</html>
