<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.NewContactDocument" %>
<html>
<head runat="server"><title>New document</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="lblDocIsUnsaved" runat="server" />
  <div id="panelquickdocs" runat="server"></div>
  <asp:TreeView ID="tv_quickdocs" runat="server" onclick="fp_SetDocType('QuickDocks')" />
  <div id="panelalldocs" runat="server"></div>
  <asp:TreeView ID="tv" runat="server" onclick="fp_SetDocType('AllDocks')" />
  <asp:Panel ID="panelattach" runat="server" />
  <asp:Panel ID="pnl_selectfolder" runat="server" />
  <asp:RadioButtonList ID="rb_attachfolders" runat="server" onclick="fp_SetDocType('AttachTab')"><asp:ListItem>Move File</asp:ListItem><asp:ListItem>Move Folder</asp:ListItem><asp:ListItem>Duplicate File</asp:ListItem><asp:ListItem>Duplicate Folder</asp:ListItem><asp:ListItem>Link File</asp:ListItem><asp:ListItem>Link Folder</asp:ListItem></asp:RadioButtonList>
  <asp:Image ID="imgAttachmentInfo" runat="server" />
  <asp:Panel ID="Pnl_selectsource" runat="server" />
  <asp:Button ID="btn_view" runat="server" Text="btn_view" />
  <asp:Button ID="btnLanchDoc" runat="server" Text="btnLanchDoc" />
  <asp:TextBox ID="txt_pathdesc" runat="server" />
  <asp:Panel ID="pnl_document_date_time" runat="server" />
  <asp:RadioButtonList ID="rd_Dateoption" runat="server" onclick="fp_RadioChoice(event, 'hdnDateoption')"><asp:ListItem Value="0">Today</asp:ListItem><asp:ListItem Value="1">Date</asp:ListItem></asp:RadioButtonList>
  <div id="projectdet" runat="server"></div>
  <asp:Panel ID="pnl_Assigned_Project" runat="server" />
  <asp:TextBox ID="txt_Project_Number" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="txt_Project_Name" runat="server" AutoPostBack="true" />
  <asp:Panel ID="Pnl_Assigned_Contacts" runat="server" />
  <asp:LinkButton ID="lnkAddContact" runat="server" Text="lnkAddContact" />
  <asp:DataGrid ID="grd_Contacts" runat="server" AutoGenerateColumns="false">
    <Columns><asp:BoundColumn DataField="document_contact_id" /><asp:BoundColumn DataField="contact_name" /><asp:BoundColumn DataField="company_name" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkdefault" runat="server" Checked='<%# Convert.ToString(Eval("is_default_contact")) == "1" %>' /></ItemTemplate></asp:TemplateColumn></Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnl_assigned_notebook" runat="server" />
  <asp:TextBox ID="txt_assigned_notebook" runat="server" />
  <asp:Panel ID="pnl_title_date" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:TextBox ID="txt_date" runat="server" />
  <asp:Label ID="lblSequenceNo" runat="server" />
  <asp:TextBox ID="txtSequenceNo" runat="server" />
  <asp:TextBox ID="txt_Description" runat="server" />
  <asp:CheckBox ID="chk_Filter" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="txt_filter_title" runat="server" />
  <asp:DropDownList ID="ddlOperator" runat="server"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="txtContains" runat="server" />
  <asp:DropDownList ID="ddlTypeFilter" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:TextBox ID="txt_filter" runat="server" />
  <asp:Button ID="btn_create" runat="server" Text="btn_create" OnClientClick="return fp_SaveDocument();" />
  <asp:Button ID="btn_cancel" runat="server" Text="btn_cancel" />
  <asp:TreeView ID="tvProjectStructure" runat="server" onclick="fp_DocNodePath(event)" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" onchange="fp_AttachDocument()" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="btnNoDocExists" runat="server" Text="btnNoDocExists" />
  <asp:HiddenField ID="gettabname" runat="server" />
  <asp:HiddenField ID="hdnDocPath" runat="server" />
  <asp:HiddenField ID="hdnDocType" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="Hidden_Project_Number" runat="server" />
  <asp:HiddenField ID="Hidden_Project_Name" runat="server" />
  <asp:HiddenField ID="hdnTabSelected" runat="server" />
  <asp:HiddenField ID="hdnIsGeneralFolder" runat="server" />
  <asp:HiddenField ID="hdnUnsaved" runat="server" />
  <asp:HiddenField ID="hdnRadioAttachType" runat="server" />
  <asp:HiddenField ID="hdnAttachmentDocPath" runat="server" />
  <asp:HiddenField ID="hdnFlagRequireData" runat="server" />
  <asp:HiddenField ID="hdnCallFrom" runat="server" />
  <asp:HiddenField ID="hdnIsAssignedContact" runat="server" />
  <asp:HiddenField ID="hdnChekDialogState" runat="server" />
  <asp:HiddenField ID="hdnDateoption" runat="server" />
  <asp:HiddenField ID="hdnNodePath" runat="server" />
  <asp:HiddenField ID="hdnLoadSelectedProjectStructure" runat="server" />
  <asp:HiddenField ID="hdnSelectedNodeParentId" runat="server" />
  <asp:HiddenField ID="hdnIsSystemDoc" runat="server" />
  <asp:HiddenField ID="hdnCheckUniqueDocforProject" runat="server" />
  <asp:HiddenField ID="hdnFileUncPath" runat="server" />
</form>
</body>
</html>
