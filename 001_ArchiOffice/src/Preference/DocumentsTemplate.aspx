<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.DocumentsTemplate" %>
<html>
<head><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="l1" runat="server" />
  <asp:Label ID="lblMissingDoc" runat="server" />
  <asp:TextBox ID="txtHiddenField" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:LinkButton ID="lnkSaveAllTemplates" runat="server" Text="lnkSaveAllTemplates" />
  <asp:ImageButton ID="cmdAddRoot" runat="server" AlternateText="cmdAddRoot" OnClientClick="return fp_NewTemplateFolder();" />
  <asp:ImageButton ID="cmdAddChild" runat="server" AlternateText="cmdAddChild" OnClientClick="return fp_NewTemplateFolder();" />
  <asp:TreeView ID="tvTemplate" runat="server" onclick="fp_SelTemplateNode(event);" />
  <asp:Label ID="lblJobCode" runat="server" />
  <asp:ImageButton ID="cmdSaveAs" runat="server" AlternateText="cmdSaveAs" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
  <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
  <asp:ImageButton ID="cmdLoadDefaults" runat="server" AlternateText="cmdLoadDefaults" />
  <asp:Panel ID="pnlInvoices" runat="server" />
  <asp:TextBox ID="txtTitle3" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Panel ID="pnlInvoicesLower" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtInvDescription" runat="server" />
  <asp:ImageButton ID="imgAddInvoice" runat="server" AlternateText="imgAddInvoice" />
  <asp:DataGrid ID="gridInvoices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="report_file_id" />
      <asp:BoundColumn DataField="name" />
      <asp:BoundColumn DataField="report_file" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkIsCaller" runat="server" Checked='<%# Convert.ToString(Eval("is_caller")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="report_id" />
      <asp:BoundColumn DataField="is_system_file" />
      <asp:BoundColumn DataField="report_file_join_id" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlTopControls" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txtTemplate" runat="server" />
  <asp:Label ID="lblTemplate" runat="server" />
  <asp:CheckBox ID="chkAddToNewProjects" runat="server" Text="chkAddToNewProjects" />
  <div id="divDetails" runat="server"></div>
  <asp:TextBox ID="txtTitle2" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="lblTemplate2" runat="server" />
  <asp:CheckBox ID="chkShowInQuickDoc" runat="server" Text="chkShowInQuickDoc" />
  <asp:CheckBox ID="chkRequiresContactData" runat="server" Text="chkRequiresContactData" />
  <asp:Label ID="lblFileName" runat="server" />
  <asp:TextBox ID="txtFileName" runat="server" />
  <asp:TextBox ID="txtTemplate2" runat="server" />
  <asp:Label ID="lblCreate" runat="server" />
  <asp:ImageButton ID="ImgType" runat="server" AlternateText="ImgType" />
  <asp:DropDownList ID="ddCreate" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Label ID="lblDescription" runat="server" />
  <asp:CheckBox ID="chkRequiresProjectData" runat="server" Text="chkRequiresProjectData" />
  <asp:CheckBox ID="chkUseSequenceNumber" runat="server" Text="chkUseSequenceNumber" />
  <asp:CheckBox ID="chkRestrictUsers" runat="server" Text="chkRestrictUsers" />
  <asp:CheckBox ID="chkUniqueForProject" runat="server" Text="chkUniqueForProject" />
  <asp:CheckBox ID="chkRTFFieldSubstitution" runat="server" Text="chkRTFFieldSubstitution" />
  <asp:Label ID="lblSize" runat="server" />
  <asp:TextBox ID="txtModifyDate" runat="server" />
  <asp:TextBox ID="txtSize" runat="server" />
  <asp:Label ID="lblDate" runat="server" />
  <asp:Label ID="lblFilePathMac" runat="server" />
  <asp:TextBox ID="txtFilePathMac" runat="server" />
  <asp:Label ID="lblFilePathPc" runat="server" />
  <asp:TextBox ID="txtFilePathPC" runat="server" />
  <asp:LinkButton ID="lnkAttachFile" runat="server" Text="lnkAttachFile" />
  <asp:LinkButton ID="lnkClearFile" runat="server" Text="lnkClearFile" />
  <asp:LinkButton ID="lnkEditTemplate" runat="server" Text="lnkEditTemplate" />
  <asp:LinkButton ID="lnkTestFile" runat="server" Text="lnkTestFile" />
  <asp:Panel ID="pnlSeq" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtSequence" runat="server" />
  <asp:Panel ID="pnlDelete" runat="server" />
  <asp:Label ID="lblFileDelete" runat="server" />
  <asp:Label ID="lblFolderDelete" runat="server" />
  <asp:Button ID="btnFileLink" runat="server" Text="btnFileLink" />
  <asp:Button ID="btnLink" runat="server" Text="btnLink" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:TextBox ID="txtFolder" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnDlgCancel" runat="server" Text="btnDlgCancel" />
  <asp:FileUpload ID="dlgFileUpload" runat="server" />
  <asp:Button ID="btnUploadCancel" runat="server" Text="btnUploadCancel" />
  <asp:HiddenField ID="hdnPrefDocID" runat="server" />
  <asp:HiddenField ID="hdnParentID" runat="server" />
  <asp:HiddenField ID="hdnMainParentID" runat="server" />
  <asp:HiddenField ID="hdnNewFolder" runat="server" />
  <asp:Button ID="btnUploadDoc" runat="server" Text="btnUploadDoc" />
  <asp:HiddenField ID="hdnhasNode" runat="server" />
  <asp:HiddenField ID="hdnSelnode" runat="server" />
  <asp:HiddenField ID="hdnAttachFile" runat="server" />
  <asp:HiddenField ID="hdnTreeScrollPos" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
