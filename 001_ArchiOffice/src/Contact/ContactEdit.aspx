<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ContactEdit" %>
<html>
<head><title>Contact</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server" onsubmit="fp_SaveContactName(true);">
<a href="ContactList.aspx">Contacts</a>
<asp:HiddenField ID="hiddenContactId" runat="server" />
<asp:HiddenField ID="hdnNameFormat" runat="server" />
<asp:HiddenField ID="hdnTabNumber" runat="server" />
<asp:HiddenField ID="hdnNewTabName" runat="server" />
<h3><asp:Label ID="lblContactName" runat="server" /></h3>
<p>First name <asp:TextBox ID="txtFirstName" runat="server" />
Middle initial <asp:TextBox ID="txtMiddleInitial" runat="server" />
Last name <asp:TextBox ID="txtLastName" runat="server" />
<input type="button" id="btnSaveName" value="Save name" onclick="fp_SaveContactName();" /></p>
<p>Company <asp:TextBox ID="txtCompany" runat="server" />
Job title <asp:TextBox ID="txtJobTitle" runat="server" />
<input type="checkbox" id="chkActive" runat="server" onclick="fp_SaveContactActive(this);" /> Active</p>
<p>Address tab <asp:DropDownList ID="ddTab" runat="server" AutoPostBack="true" DataTextField="tab_name" DataValueField="address_id" />
<asp:TextBox ID="txtTabName" runat="server" />
<asp:Button ID="btnRenameTab" runat="server" Text="Rename tab" OnClientClick="return fp_RenameAddressTab();" />
<asp:Button ID="btnMoveTab" runat="server" Text="Move tab up" OnClientClick="return fp_MoveAddressTab();" />
<asp:Button ID="btnAddTab" runat="server" Text="Add tab" OnClientClick="return fp_AddAddressTab();" />
<asp:Button ID="btnDeleteTab" runat="server" Text="Delete tab" OnClientClick="return fp_DeleteAddressTab();" /></p>
<p><input type="checkbox" id="chkBilling" runat="server" onclick="fp_SaveContactFlag(this);" /> Billing
<input type="checkbox" id="chkDirectory" runat="server" onclick="fp_SaveContactFlag(this);" /> Directory
<input type="checkbox" id="chkMailing" runat="server" onclick="fp_SaveContactFlag(this);" /> Mailing
<input type="checkbox" id="chkSync" runat="server" onclick="fp_SaveContactFlag(this);" /> Sync</p>
<p>Address <asp:TextBox ID="txtAddress1" runat="server" /> <asp:TextBox ID="txtAddress2" runat="server" /><br />
City <asp:TextBox ID="txtCity" runat="server" /> State <asp:TextBox ID="txtState" runat="server" />
Zip <asp:TextBox ID="txtZip" runat="server" /> Country <asp:TextBox ID="txtCountry" runat="server" /></p>
<asp:GridView ID="gridCommunication" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:BoundField DataField="communication_id" HeaderText="ID" />
    <asp:TemplateField HeaderText="Type"><ItemTemplate><asp:DropDownList ID="ddCommunication" runat="server" DataTextField="description" DataValueField="communication_type_id" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="Number or address"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="Extension"><ItemTemplate><asp:TextBox ID="txtExtension" runat="server" Text='<%# Eval("extension") %>' /></ItemTemplate></asp:TemplateField>
    <asp:ButtonField CommandName="deleterow" Text="Delete" />
  </Columns>
</asp:GridView>
<p><asp:DropDownList ID="ddNewCommunication" runat="server" DataTextField="description" DataValueField="communication_type_id" />
<asp:TextBox ID="txtNewDescription" runat="server" /> <asp:TextBox ID="txtNewExtension" runat="server" />
<asp:Button ID="btnAddCommunication" runat="server" Text="Add" /></p>
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
</form>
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
