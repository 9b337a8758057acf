<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ContactEdit" %>
<html>
<head><title>Contact</title></head>
<body>
<a href="ContactList.aspx">Contacts</a> |
<a href="Contact_Log.aspx" target="frmTab">Logs</a> |
<a href="contact_documents.aspx" target="frmTab">Documents</a> |
<a href="contact_projects.aspx" target="frmTab">Projects</a> |
<a href="Contact_Event.aspx" target="frmTab">Events</a> |
<a href="Contact_Miscellaneous.aspx" target="frmTab">Miscellaneous</a> |
<a href="Contact_Transaction.aspx" target="frmTab">Transactions</a> |
<a href="Contact_Invoice.aspx" target="frmTab">Invoices</a>
<br />
<iframe id="frmTab" name="frmTab" runat="server" width="100%" height="800"></iframe>
</body>
</html>
