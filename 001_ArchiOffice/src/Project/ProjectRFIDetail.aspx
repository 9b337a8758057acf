<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectRFIDetail" %>
<html>
<head runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtCreatedDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtCreateTime" runat="server" />
  <asp:LinkButton ID="lnkAssignProject" runat="server" Text="lnkAssignProject" />
  <asp:LinkButton ID="lnkViewProject" runat="server" Text="lnkViewProject" />
  <asp:TextBox ID="txtclcprojectnamefull" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtNotes" runat="server" />
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlRfiStatus" runat="server" AutoPostBack="true" />
  <asp:DataGrid ID="gridContact" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="rfi_contact_id" HeaderText="Link" />
  <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
  <asp:BoundColumn DataField="company_name" HeaderText="Company" />
  <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblRfiNumber" runat="server" />
  <asp:TextBox ID="txtRfiNumber" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtDateReceived" runat="server" />
  <asp:LinkButton ID="lnkDueDate" runat="server" Text="lnkDueDate" />
  <asp:TextBox ID="txtDueDate" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtDateReturned" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtOverDue" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:LinkButton ID="lnkbtnAssignDocs" runat="server" Text="lnkbtnAssignDocs" />
  <table id="tbDocsGridHeader" runat="server"></table>
  <asp:DataGrid ID="gridDocs" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="document_id" HeaderText="Document" />
  <asp:BoundColumn DataField="event_document_id" HeaderText="Link" />
  <asp:BoundColumn DataField="file_unc_path" HeaderText="Path" />
  <asp:BoundColumn DataField="Title" HeaderText="Title" />
  <asp:BoundColumn DataField="Description" HeaderText="Description" />
  <asp:BoundColumn DataField="Date" HeaderText="Date" />
  <asp:BoundColumn DataField="clc_user_name" HeaderText="By" />
  <asp:BoundColumn DataField="clc_file_type" HeaderText="Type" />
  <asp:TemplateColumn><ItemTemplate><asp:Image ID="lnkEditDoc" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" OnClientClick="return fp_PostBack('fp_AssignContacts()');" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" onchange="fp_PostBack('Attach_Document')" />
  <asp:Button ID="btnSearch" runat="server" Text="btnSearch" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnAssignRFIContact" runat="server" />
  <asp:HiddenField ID="hdnAssignRFIDocuments" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdnEditRFI" runat="server" />
  <asp:HiddenField ID="hdnClearReturnDate" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
