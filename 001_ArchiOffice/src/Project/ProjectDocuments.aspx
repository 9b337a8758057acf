<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Project_Documents" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Image ID="imgDocColorInfo" runat="server" />
  <asp:DropDownList ID="ddrowsel" runat="server" AutoPostBack="true"><asp:ListItem>15</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkSaveNode" runat="server" Text="lnkSaveNode" />
  <asp:LinkButton ID="lnkSaveAll" runat="server" Text="lnkSaveAll" />
  <asp:LinkButton ID="lnkbtnDeleteDocTemplate" runat="server" Text="lnkbtnDeleteDocTemplate" />
  <asp:LinkButton ID="cmdAddRoot" runat="server" Text="cmdAddRoot" OnClientClick="return fp_NewFolder();" />
  <asp:LinkButton ID="cmdAddChild" runat="server" Text="cmdAddChild" OnClientClick="return fp_NewFolder();" />
  <a id="lnkUpload" href="#" onclick="return fp_UploadDocument();">Upload</a><%-- the upload window, NewContactDocument, for the folders in hdnDocPath --%>
  <asp:LinkButton ID="lnkProjectFolder" runat="server" Text="lnkProjectFolder" />
  <asp:LinkButton ID="lnkOpenProjectFolder" runat="server" Text="lnkOpenProjectFolder" />
  <asp:LinkButton ID="lnkViewAll" runat="server" Text="lnkViewAll" />
  <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
  <asp:Label ID="lblUnsavedNode" runat="server" />
  <asp:TreeView ID="tvDocuments" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:CheckBox ID="chkUseFilter" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:CheckBox ID="chkShowAll" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label14" runat="server" />
  <asp:DropDownList ID="ddlTypeFilter" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtContains" runat="server" />
  <asp:DropDownList ID="ddlOperator" runat="server" />
  <asp:DataGrid ID="grid" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_id" />
      <asp:BoundColumn DataField="file_unc_path" />
      <asp:TemplateColumn><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /><asp:Label ID="lblFileTitle" runat="server" Text='<%# Eval("Title") %>' onclick="fp_OpenDocument(this)" /><asp:HiddenField ID="hdnfileTitle" runat="server" Value='<%# Eval("Title") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblType" runat="server" Text='<%# Eval("clc_file_type") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:Label ID="lbldocdate" runat="server" Text='<%# Eval("document_date") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:TextBox ID="txtDocPath" runat="server" />
  <asp:TextBox ID="txtFolder" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnDlgCancel" runat="server" Text="btnDlgCancel" />
  <asp:DropDownList ID="ddlDocTemplate" runat="server" />
  <asp:Button ID="btndocOk" runat="server" Text="btndocOk" />
  <asp:Button ID="btndocCancel" runat="server" Text="btndocCancel" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="btnLinkDoc" />
  <asp:Button ID="btnBothDoc" runat="server" Text="btnBothDoc" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnRedDocsCancel" runat="server" Text="btnRedDocsCancel" />
  <asp:Button ID="btnReddocDoc" runat="server" Text="btnReddocDoc" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:TextBox ID="txtProjectFolder" runat="server" />
  <asp:ImageButton ID="btnSetProjectFolder" runat="server" AlternateText="btnSetProjectFolder" />
  <asp:Label ID="lblPathTip" runat="server" />
  <asp:Button ID="btnProjectFolderCancel" runat="server" Text="btnProjectFolderCancel" />
  <asp:Button ID="btnProjectFolderOk" runat="server" Text="btnProjectFolderOk" OnClientClick="return fp_CopyChoice('txtProjectFolder', 'hdnProjectFolderPath');" />
  <asp:Button ID="btnMove" runat="server" Text="btnMove" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <textarea id="taSelecedRowsinfo" runat="server"></textarea>
  <asp:Image ID="Image3" runat="server" />
  <asp:Button ID="btnOrpCancel" runat="server" Text="btnOrpCancel" />
  <asp:Button ID="btnOrpOK" runat="server" Text="btnOrpOK" />
  <asp:HiddenField ID="hdnNewFolder" runat="server" />
  <asp:HiddenField ID="hdnParentID" runat="server" />
  <asp:HiddenField ID="hdnMainParentID" runat="server" />
  <asp:HiddenField ID="hdnDocPath" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdn_PrefDocId" runat="server" />
  <asp:HiddenField ID="hdnDocumentId" runat="server" />
  <asp:HiddenField ID="hdnhasNode" runat="server" />
  <asp:HiddenField ID="hdnProjectFolderPath" runat="server" />
  <asp:HiddenField ID="hdnSelectedMoveFolder" runat="server" />
  <asp:HiddenField ID="hdnNodePath" runat="server" />
  <asp:HiddenField ID="hdnIsrowSelected" runat="server" />
  <asp:HiddenField ID="hdnScrollPos" runat="server" />
  <asp:HiddenField ID="hdnGridScrollPos" runat="server" />
  <asp:HiddenField ID="hdnCreateFolder" runat="server" />
  <asp:HiddenField ID="hdnDeleteDoc" runat="server" />
</form>
</body>
</html>
