<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Billing_Outstanding" %>
<html>
<head><title>Billing_Outstanding</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddlprojects" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddlclients" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlClientCompany" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddlprincipal" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="ddlaging" runat="server" AutoPostBack="true"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="30">30 days</asp:ListItem><asp:ListItem Value="60">60 days</asp:ListItem><asp:ListItem Value="90">90 days</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddlleader" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label7" runat="server" />
  <asp:DropDownList ID="ddlDepartment" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlinvmethod" runat="server" AutoPostBack="true"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="Hourly Rate">Hourly Rate</asp:ListItem><asp:ListItem Value="Stipulated Sum">Stipulated Sum</asp:ListItem><asp:ListItem Value="Percent of Construction">Percent of Construction</asp:ListItem><asp:ListItem Value="Multiple of DSE/DPE">Multiple of DSE/DPE</asp:ListItem><asp:ListItem Value="Unit Cost">Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="startTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:TextBox ID="toTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem Value="25">25</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="100">100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:GridView ID="outstandingGrd" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="PID" HeaderText="PID" SortExpression="PID" />
      <asp:TemplateField HeaderText="Invoice" SortExpression="invoice_number"><ItemTemplate><asp:Label ID="invoiceNo" runat="server" Text='<%# Eval("invoice_number") %>' /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="invoice_date" HeaderText="invoice_date" SortExpression="invoice_date" />
      <asp:BoundField DataField="invoice_method" HeaderText="invoice_method" SortExpression="invoice_method" />
      <asp:BoundField DataField="project_number" HeaderText="project_number" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="project_name" SortExpression="project_name" />
      <asp:BoundField DataField="contact_name" HeaderText="contact_name" SortExpression="contact_name" />
      <asp:BoundField DataField="DAYSDUE" HeaderText="DAYSDUE" SortExpression="DAYSDUE" />
      <asp:BoundField DataField="AMT" HeaderText="AMT" SortExpression="AMT" />
      <asp:BoundField DataField="PAID" HeaderText="PAID" SortExpression="PAID" />
      <asp:BoundField DataField="REMAINING" HeaderText="REMAINING" SortExpression="REMAINING" />
      <asp:TemplateField><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /><asp:Image ID="cmd_MakePayments" runat="server" AlternateText="Make payment" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblNo" runat="server" />
  <asp:Label ID="lblInvTotals" runat="server" />
  <asp:Label ID="lblTotalPaid" runat="server" />
  <asp:Label ID="lblBalanceDue" runat="server" />
  <asp:HiddenField ID="hdnPrintInvoice" runat="server" />
  <asp:HiddenField ID="hdnViewInv" runat="server" />
  <asp:RadioButton ID="rbClient" runat="server" GroupName="emailTo" />
  <asp:RadioButton ID="rbProjectLeader" runat="server" GroupName="emailTo" />
  <asp:RadioButton ID="rbPrincipal" runat="server" GroupName="emailTo" />
  <asp:RadioButton ID="rbAll" runat="server" GroupName="emailTo" />
</form>
</body>
</html>
