<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectNotesDetailview_aspx" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="NotesDetailFrm" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <a id="lnkfind" runat="server"></a>
  <a id="lnkrefind" runat="server"></a>
  <asp:LinkButton ID="lnkPrintNote" runat="server" Text="lnkPrintNote" />
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtfilterNoteFrom" runat="server" />
  <asp:TextBox ID="txtfilterNoteTo" runat="server" />
  <uc:DateTimeRangeSelector ID="drNotes" runat="server" />
  <asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="ddlfilterCreatedBy" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label11" runat="server" />
  <asp:DropDownList ID="ddlfilterType" runat="server" AutoPostBack="true" />
  <asp:DataGrid ID="gridNotes" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="note_id" HeaderText="Note" />
  <asp:BoundColumn DataField="create_date" HeaderText="Date" />
  <asp:BoundColumn DataField="clc_note_type" HeaderText="Type" />
  <asp:BoundColumn DataField="clc_contact_name" HeaderText="Contact" />
  <asp:BoundColumn DataField="note_comment" HeaderText="Description" />
  <asp:BoundColumn DataField="clc_user_name" HeaderText="By" />
  </Columns>
  </asp:DataGrid>
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtfilterNoteComment" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtCreatedDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtCreateTime" runat="server" />
  <asp:LinkButton ID="lnlkAssingProject" runat="server" Text="lnlkAssingProject" />
  <asp:LinkButton ID="lnkbtnviewproject" runat="server" Text="lnkbtnviewproject" />
  <asp:TextBox ID="txtclcprojectnamefull" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlNoteType" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtComments" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DataGrid ID="gridContact" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="note_contact_id" HeaderText="Link" />
  <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
  <asp:BoundColumn DataField="company_name" HeaderText="Company" />
  <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Label ID="Label4" runat="server" />
  <table id="tbDocsGridHeader" runat="server"><tr><td></td></tr></table>
  <asp:DataGrid ID="gridDocs" runat="server" AutoGenerateColumns="false">
  <Columns>
  <asp:BoundColumn DataField="document_id" HeaderText="Document" />
  <asp:BoundColumn DataField="note_document_id" HeaderText="Link" />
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
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnAssignNotesContact" runat="server" />
  <asp:HiddenField ID="hdnAssignNotesDocument" runat="server" />
  <asp:HiddenField ID="hdnDelNotes" runat="server" />
  <asp:HiddenField ID="hdnDelNotesall" runat="server" />
  <asp:HiddenField ID="hdnContactName" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdnEditSecurity" runat="server" />
  <asp:HiddenField ID="hdnModule" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
