<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectDrawingDetail" %>
<html>
<head runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <div id="divright" runat="server"></div>
  <asp:LinkButton ID="lnlkAssingProject" runat="server" Text="lnlkAssingProject" />
  <asp:LinkButton ID="lnkbtnviewproject" runat="server" Text="lnkbtnviewproject" />
  <asp:TextBox ID="txtclcprojectnamefull" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtDrawingNo" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtDrawingTitle" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtCreatedDate" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlStatus" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtDateIssued" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtLatestRevision" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtComments" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtNotes" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DataGrid ID="gridContact" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="drawing_contact_id" HeaderText="Link" />
  <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
  <asp:BoundColumn DataField="company_name" HeaderText="Company" />
  <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtCreateTime" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:LinkButton ID="lnkbtnAssignDocs" runat="server" Text="lnkbtnAssignDocs" />
  <table id="tbDocsGridHeader" runat="server"></table>
  <asp:DataGrid ID="gridDocs" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="document_id" HeaderText="Document" />
  <asp:BoundColumn DataField="drawing_document_id" HeaderText="Link" />
  <asp:BoundColumn DataField="file_unc_path" HeaderText="Path" />
  <asp:BoundColumn DataField="Title" HeaderText="Title" />
  <asp:BoundColumn DataField="Description" HeaderText="Description" />
  <asp:BoundColumn DataField="Date" HeaderText="Date" />
  <asp:BoundColumn DataField="clc_user_name" HeaderText="By" />
  <asp:BoundColumn DataField="clc_file_type" HeaderText="Type" />
  <asp:TemplateColumn><ItemTemplate><asp:Image ID="lnkEditDoc" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" OnClientClick="return fp_PostBack('fp_AssignContacts()');" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" onchange="fp_PostBack('Attach_Document')" />
  <asp:Button ID="btnSearch" runat="server" Text="btnSearch" />
  <asp:HiddenField ID="hdndrawingID" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnAssignDrawingContact" runat="server" />
  <asp:HiddenField ID="hdnAssignDrawingDocuments" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdnEditSecurity" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
