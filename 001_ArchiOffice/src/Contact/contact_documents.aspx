<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.contact_documents" %>
<html>
<head><title>contact_documents</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlactionstrip" runat="server" />
<asp:Label ID="lblNamedocumenttype0" runat="server" />
<asp:DropDownList ID="DDType" runat="server" AutoPostBack="true" />
<asp:Label ID="lblNameproj" runat="server" />
<asp:DropDownList ID="DDproj" runat="server" AutoPostBack="true" />
<asp:Label ID="lblNamecreatedby" runat="server" />
<asp:DropDownList ID="ddcreatedby" runat="server" AutoPostBack="true" />
<asp:DataGrid ID="gridDocument" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="document_id" />
<asp:BoundColumn DataField="file_unc_path" />
<asp:BoundColumn DataField="title" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkimg" runat="server" AlternateText='<%# Eval("clc_file_type") %>' /><asp:HiddenField ID="doctype" runat="server" Value='<%# Eval("clc_file_type") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="description" />
<asp:BoundColumn DataField="c_date" />
<asp:BoundColumn DataField="clc_project_number" />
<asp:BoundColumn DataField="clc_user_name" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="PanelDeletedocumentAlert" runat="server" />
<asp:Label ID="lblTextDesc" runat="server" />
<asp:Button ID="cmdPnlDeletedocumentcancel" runat="server" Text="cmdPnlDeletedocumentcancel" />
<asp:Button ID="cmdPnlDeletedocumentlink" runat="server" Text="cmdPnlDeletedocumentlink" />
<asp:Button ID="cmdDeletedocumentboth" runat="server" Text="cmdDeletedocumentboth" />
<asp:Image ID="Image1" runat="server" />
<asp:Image ID="Image2" runat="server" />
<asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
<asp:Button ID="btnLinkDoc" runat="server" Text="btnLinkDoc" />
<asp:Button ID="btnBothDoc" runat="server" Text="btnBothDoc" />
<asp:HiddenField ID="hdnDocumentId" runat="server" />
<asp:HiddenField ID="hdnProjectId" runat="server" />
<asp:HiddenField ID="hdnStoreDocPath" runat="server" />
</form>
</body>
</html>
