<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Billing_Drafts" %>
<html>
<head><title>Billing_Drafts</title><script type="text/javascript" src="../Scripts/ArchiOffice.js"></script></head>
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
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddProjectLeader" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label7" runat="server" />
  <asp:DropDownList ID="ddlDepartment" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlinvmethod" runat="server" AutoPostBack="true"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="Hourly Rate">Hourly Rate</asp:ListItem><asp:ListItem Value="Stipulated Sum">Stipulated Sum</asp:ListItem><asp:ListItem Value="Percent of Construction">Percent of Construction</asp:ListItem><asp:ListItem Value="Multiple of DSE/DPE">Multiple of DSE/DPE</asp:ListItem><asp:ListItem Value="Unit Cost">Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="startTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:TextBox ID="toTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:DropDownList ID="ddlrowsno" runat="server" />
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:LinkButton ID="delAll" runat="server" Text="delAll" />
  <asp:LinkButton ID="btnFinalizeInvoice" runat="server" Text="btnFinalizeInvoice" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnkPrintAndFinalize" runat="server" Text="lnkPrintAndFinalize" />
  <asp:GridView ID="draftsGrd" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblInvNo" runat="server" Text='<%# Eval("invoice_number") %>' /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" />
      <asp:BoundField DataField="invoice_amount" HeaderText="Amount" SortExpression="invoice_amount" />
      <asp:BoundField DataField="invoice_method" HeaderText="Method" SortExpression="invoice_method" />
      <asp:BoundField DataField="project_number" HeaderText="Project No." SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project" SortExpression="project_name" />
      <asp:BoundField DataField="contact_name" HeaderText="Client" SortExpression="contact_name" />
      <asp:TemplateField><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /></ItemTemplate></asp:TemplateField>
      <asp:CommandField ShowDeleteButton="true" />
      <asp:BoundField DataField="invoice_id" />
      <asp:BoundField DataField="PID" />
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblNo" runat="server" />
  <asp:Label ID="lblTotals" runat="server" />
  <asp:RadioButton ID="rbProjectLeader" runat="server" GroupName="emailTo" />
  <asp:RadioButton ID="rbPrincipal" runat="server" GroupName="emailTo" />
  <asp:RadioButton ID="rbBoth" runat="server" GroupName="emailTo" />
  <asp:HiddenField ID="hdnPrintFinalizeInvoice" runat="server" />
  <asp:HiddenField ID="hdnViewInv" runat="server" />
</form>
</body>
</html>
