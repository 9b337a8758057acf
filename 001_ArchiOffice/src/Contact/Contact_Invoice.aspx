<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Contact_Invoice" %>
<html>
<head><title>Contact_Invoice</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="InvoiceFilter_FromDate" runat="server" AutoPostBack="true" />
<asp:Label ID="Label2" runat="server" />
<asp:TextBox ID="InvoiceFilter_ToDate" runat="server" AutoPostBack="true" />
<asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
<asp:Label ID="Label3" runat="server" />
<asp:DropDownList ID="dd_Invoice_projectfilter" runat="server" AutoPostBack="true" />
<asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
<asp:LinkButton ID="lnkFind" runat="server" Text="lnkFind" />
<asp:LinkButton ID="lnkPrintClientStatement" runat="server" Text="lnkPrintClientStatement" />
<asp:DataGrid ID="grid_invoice" runat="server" AutoGenerateColumns="false" AllowSorting="true" ShowFooter="true">
<Columns>
<asp:BoundColumn DataField="invoice_id" HeaderText="Id" />
<asp:TemplateColumn><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" />
<asp:BoundColumn DataField="invoice_number" HeaderText="Number" SortExpression="invoice_number" />
<asp:BoundColumn DataField="project_number" HeaderText="Project" SortExpression="project_number" />
<asp:TemplateColumn HeaderText="Project name" SortExpression="project_name"><ItemTemplate><%# Eval("project_name") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtAcctBalValue" runat="server" /><asp:TextBox ID="txtRetBal" runat="server" /></FooterTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="invoice_method" HeaderText="Method" SortExpression="invoice_method" />
<asp:TemplateColumn HeaderText="Amount" SortExpression="amount"><ItemTemplate><%# Eval("amount") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtamount" runat="server" /></FooterTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Paid" SortExpression="paid"><ItemTemplate><%# Eval("paid") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtpaid" runat="server" /></FooterTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Balance" SortExpression="balance"><ItemTemplate><%# Eval("balance") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtbalance" runat="server" /></FooterTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_detail" runat="server" AlternateText="Detail" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:DropDownList ID="ddlAssignProject" runat="server" />
<asp:Button ID="btnProjectOk" runat="server" Text="btnProjectOk" />
<asp:Button ID="btnProjectCancel" runat="server" Text="btnProjectCancel" />
<asp:HiddenField ID="hdn_project_Id" runat="server" />
<asp:HiddenField ID="hdnCanCreateInv" runat="server" />
</form>
</body>
</html>
