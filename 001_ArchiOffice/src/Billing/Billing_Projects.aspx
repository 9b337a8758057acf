<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Billing_Projects" %>
<html>
<head id="Head1" runat="server"><title>Billing_Projects</title><script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlinvmethod" runat="server" AutoPostBack="true"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="Hourly Rate">Hourly Rate</asp:ListItem><asp:ListItem Value="Stipulated Sum">Stipulated Sum</asp:ListItem><asp:ListItem Value="Percent of Construction">Percent of Construction</asp:ListItem><asp:ListItem Value="Multiple of DSE/DPE">Multiple of DSE/DPE</asp:ListItem><asp:ListItem Value="Unit Cost">Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="ddlProjectStatus" runat="server" AutoPostBack="true"><asp:ListItem Value="Active">Active</asp:ListItem><asp:ListItem Value="Inactive">Inactive</asp:ListItem><asp:ListItem Value="Awarded">Awarded</asp:ListItem><asp:ListItem Value="Completed">Completed</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddlslipStatus" runat="server" AutoPostBack="true"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="1">Unapproved</asp:ListItem><asp:ListItem Value="2">Approved Un-Billed</asp:ListItem><asp:ListItem Value="3">Approved</asp:ListItem><asp:ListItem Value="4">Incomplete</asp:ListItem><asp:ListItem Value="5">On Hold</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="ddlDepartment" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddlclients" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label7" runat="server" />
  <asp:DropDownList ID="ddlClientCompany" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddlleader" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddlprincipal" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="startTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:TextBox ID="toTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem Value="25">25</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="100">100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:GridView ID="projectsGrd" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="project_number" HeaderText="project_number" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="project_name" SortExpression="project_name" />
      <asp:BoundField DataField="Client_name" HeaderText="Client_name" SortExpression="Client_name" />
      <asp:BoundField DataField="company_name" HeaderText="company_name" SortExpression="company_name" />
      <asp:BoundField DataField="LASTINVDATE" HeaderText="LASTINVDATE" SortExpression="LASTINVDATE" />
      <asp:TemplateField HeaderText="Invoiced"><ItemTemplate><asp:Label ID="lblLastInvAmt" runat="server" Text='<%# Eval("LASTINVAMNT") %>' /><asp:Label ID="lblTotalInvAmt" runat="server" Text='<%# Eval("TINV") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Paid"><ItemTemplate><asp:Label ID="lblPaidAmt" runat="server" Text='<%# Eval("TPAID") %>' /><asp:Label ID="lblTotalPaidAmt" runat="server" Text='<%# Eval("BAL") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" /><asp:HiddenField ID="hdnSltd" runat="server" /><asp:Label ID="hdnpid" runat="server" Text='<%# Eval("PROJID") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="Unbilled" HeaderText="Unbilled" SortExpression="Unbilled" />
      <asp:BoundField DataField="invoice_method" HeaderText="invoice_method" SortExpression="invoice_method" />
      <asp:BoundField DataField="max_slip_date" HeaderText="max_slip_date" SortExpression="max_slip_date" />
      <asp:BoundField DataField="billing_note" HeaderText="billing_note" SortExpression="billing_note" />
      <asp:BoundField DataField="status" HeaderText="status" SortExpression="status" />
      <asp:BoundField DataField="flag_draft" HeaderText="flag_draft" SortExpression="flag_draft" />
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblPInvTotals" runat="server" />
  <asp:Label ID="lblPinvoicedTodate" runat="server" />
  <asp:Label ID="lblPTotalPaid" runat="server" />
  <asp:Label ID="lblPBalanceDue" runat="server" />
  <asp:Label ID="lblNoPro" runat="server" />
  <asp:Label ID="lblInvTotals" runat="server" />
  <asp:Label ID="lblinvoicedTodate" runat="server" />
  <asp:Label ID="lblTotalPaid" runat="server" />
  <asp:Label ID="lblBalanceDue" runat="server" />
  <asp:TextBox ID="txtInvoiceDate" runat="server" />
  <asp:CheckBox ID="chkPreview" runat="server" />
  <asp:Button ID="btnGenerateInvoice" runat="server" Text="btnGenerateInvoice" />
  <asp:HiddenField ID="hdnConfirm" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
</form>
</body>
</html>
