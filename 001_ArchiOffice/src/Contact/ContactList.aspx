<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ContactList" %>
<html>
<head><title>Contacts</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager runat="server" />
<asp:Panel ID="pnlBottom" runat="server">
<asp:TextBox ID="txtFinder" runat="server" />
<asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:LinkButton ID="lnknew" runat="server" Text="New" />
<asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="My list" />
<asp:LinkButton ID="lnkfind" runat="server" Text="Find" />
<asp:LinkButton ID="lnkrefind" runat="server" Text="Refind" />
<asp:LinkButton ID="lnkfindall" runat="server" Text="Find all" />
<asp:LinkButton ID="lnkPrintContactlist" runat="server" Text="Print contact list" />
</asp:Panel>
<asp:DataGrid ID="gridContacts" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkStatus" runat="server" Checked='<%# Convert.ToString(Eval("clc_flag_active")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Name" SortExpression="contact_name"><ItemTemplate><asp:Label ID="lblName" runat="server" Text='<%# Eval("contact_name") %>' ToolTip='<%# Eval("contact_name") %>' /><asp:HiddenField ID="hdnContactuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_editContact" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteContact" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="contact_id" HeaderText="Id" />
<asp:BoundColumn DataField="company_name" HeaderText="Company" SortExpression="company_name" />
<asp:BoundColumn DataField="job_title" HeaderText="Title" SortExpression="job_title" />
<asp:BoundColumn DataField="contact_type" HeaderText="Type" SortExpression="contact_type" />
<asp:BoundColumn DataField="primary_com" HeaderText="Phone" SortExpression="primary_com" />
<asp:BoundColumn DataField="clc_flag_billing" HeaderText="Billing" />
<asp:TemplateColumn HeaderText="Assign"><ItemTemplate><asp:ImageButton ID="cmdAssign" runat="server" AlternateText="Assign" CommandName="cmdAssign" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:HiddenField ID="hiddenContactId" runat="server" />
<asp:HiddenField ID="HiddenchkStatus" runat="server" />
<asp:HiddenField ID="HiddenAssign" runat="server" />
<asp:HiddenField ID="LO" runat="server" />
<asp:HiddenField ID="hdnTotalRecords" runat="server" />
<asp:HiddenField ID="hdnPageNo" runat="server" />
<asp:HiddenField ID="hdnSelectedPage" runat="server" />
<asp:HiddenField ID="hdnPageSize" runat="server" />
<asp:HiddenField ID="hdnShowTotalRecordsSQL" runat="server" />
</form>
</body>
</html>
