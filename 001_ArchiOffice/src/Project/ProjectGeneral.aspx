<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectGeneral" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:DataGrid ID="gridAward" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_award_id" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtAwardName" runat="server" Text='<%# Eval("name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtAwardYear" runat="server" Text='<%# Eval("award_year") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkEdit" runat="server" AlternateText="Edit" /> <asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:LinkButton ID="lnkProjectPhotos" runat="server" Text="lnkProjectPhotos" />
  <asp:TextBox ID="txtFolder" runat="server" />
  <asp:Panel ID="pnlQuickview" runat="server"></asp:Panel>
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:TextBox ID="txtProjNo" runat="server" />
  <asp:Label ID="lblProjName" runat="server" />
  <asp:TextBox ID="txtProjName" runat="server" />
  <asp:LinkButton ID="lnkBillingClient" runat="server" Text="lnkBillingClient" />
  <asp:TextBox ID="txtBillingClient" runat="server" />
  <asp:Label ID="lblTotalCostToDate" runat="server" />
  <asp:TextBox ID="txtTotalCostToDate" runat="server" />
  <asp:Label ID="lblNetBillPlusMarkup" runat="server" />
  <asp:TextBox ID="txtNetBillPlusMarkup" runat="server" />
  <asp:Label ID="viewType" runat="server" />
  <asp:RadioButton ID="radioAccured" runat="server" GroupName="viewType" AutoPostBack="true" />
  <asp:RadioButton ID="radioCash" runat="server" GroupName="viewType" AutoPostBack="true" />
  <asp:Label ID="lblTotalAccuredProfit" runat="server" />
  <asp:TextBox ID="txtTotalAccuredProfit" runat="server" />
  <asp:Label ID="lblProfitability" runat="server" />
  <asp:TextBox ID="txtProfitability" runat="server" />
  <asp:Button ID="btnRefresh" runat="server" Text="btnRefresh" />
  <asp:GridView ID="gridBasicServices" runat="server">
    <Columns><asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices1" runat="server" OnRowDataBound="gridBasicServicesN_RowBound" /></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView>
  <asp:GridView ID="gridAdditionalServices" runat="server">
    <Columns><asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices1" runat="server" OnRowDataBound="gridAddlServicesN_RowBound" /></ItemTemplate></asp:TemplateField></Columns>
  </asp:GridView>
  <asp:Label ID="lblBCostToDate" runat="server" />
  <asp:Label ID="lblBBilledToDate" runat="server" />
  <asp:Label ID="lblBTotalBilled" runat="server" />
  <asp:Label ID="lblATotTotalHours" runat="server" />
  <asp:Label ID="lblATotBudHours" runat="server" />
  <asp:Label ID="lblATotOverBudHours" runat="server" />
  <asp:Panel ID="pnlCharts" runat="server"></asp:Panel>
  <asp:Panel ID="panelChartsContainer" runat="server"></asp:Panel>
  <asp:Panel ID="pnlSF330" runat="server"></asp:Panel>
  <asp:Panel ID="pnlFunctionCodes" runat="server"></asp:Panel>
  <asp:Panel ID="pnlDiscTop" runat="server"></asp:Panel>
  <asp:LinkButton ID="linkbtnAddFunctioncodes" runat="server" Text="linkbtnAddFunctioncodes" />
  <asp:ImageButton ID="btnAddFunctionCodes" runat="server" AlternateText="btnAddFunctionCodes" />
  <asp:DataGrid ID="gridFunctionCodes" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="project_function_code_id" />
      <asp:TemplateColumn>
        <ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="HiddenDescription" runat="server" Value='<%# Eval("vl_values_id") %>' /></ItemTemplate>
        <FooterTemplate><asp:TextBox ID="txtFooterDescription" runat="server" /><asp:HiddenField ID="HiddenFooterDescription" runat="server" /></FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn>
        <ItemTemplate><asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate>
        <FooterTemplate><asp:LinkButton runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlProfileCodes" runat="server"></asp:Panel>
  <asp:Panel ID="pnlExperienceTop" runat="server"></asp:Panel>
  <asp:LinkButton ID="lnkAddProfileCodes" runat="server" Text="lnkAddProfileCodes" />
  <asp:ImageButton ID="btnAddProfileCodes" runat="server" AlternateText="btnAddProfileCodes" />
  <asp:HiddenField ID="HiddenSelectedItem" runat="server" />
  <asp:HiddenField ID="HiddenPrev_prj_contact_id" runat="server" />
  <asp:HiddenField ID="HiddenContactMemberRole" runat="server" />
  <asp:HiddenField ID="HiddenEventStatus" runat="server" />
  <asp:HiddenField ID="hdnproject_id" runat="server" />
  <asp:DataGrid ID="gridProfileCodes" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="project_profile_code_id" />
      <asp:TemplateColumn>
        <ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="HiddenDescription" runat="server" Value='<%# Eval("vl_values_id") %>' /></ItemTemplate>
        <FooterTemplate><asp:TextBox ID="txtFooterDescription" runat="server" /><asp:HiddenField ID="HiddenFooterDescription" runat="server" /></FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn>
        <ItemTemplate><asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate>
        <FooterTemplate><asp:LinkButton runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="Label12" runat="server" />
  <asp:DropDownList ID="ddlMilestones" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtMilestones" runat="server" />
  <asp:Button ID="btnAddAllMilestone" runat="server" Text="btnAddAllMilestone" />
  <asp:Button ID="btnAddMilestones" runat="server" Text="btnAddMilestones" OnClientClick="return fp_AddMilestone();" />
  <asp:Button ID="btnCancelMilestone" runat="server" Text="btnCancelMilestone" />
  <asp:TreeView ID="tvProjectStructure" runat="server" onclick="fp_DocNodePath(event)" /><%-- the photo folder: hdnDocPath, the project's documents folder, and the folder clicked make hdnNodePath --%>
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:DataGrid ID="grid_active" runat="server" EnableViewState="false" /><%-- autogenerated columns: Mono's DataGrid fails to reload their view state --%>
  <div id="lblcurrentform" runat="server"></div>
  <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
  <asp:Panel ID="pnlInfo" runat="server"></asp:Panel>
  <asp:Panel ID="pnlInfoprjcontacts" runat="server"></asp:Panel>
  <asp:Panel ID="pncontactsTop" runat="server"></asp:Panel>
  <asp:LinkButton ID="linkbtnAddContacts" runat="server" Text="linkbtnAddContacts" />
  <asp:DataGrid ID="gridInfoprjcontacts" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_contact_id" />
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="linkbtnContact_Name" runat="server" Text='<%# Eval("contact_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="sort_order" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtContactMemberRole" runat="server" Text='<%# Eval("contact_role") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_id" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkIsDefault" runat="server" Checked='<%# Convert.ToString(Eval("is_default")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagActive" runat="server" Checked='<%# Convert.ToString(Eval("is_active")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Update" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton runat="server" CommandName="Moveupdown" Text="Move" OnClientClick="return fp_MoveContact(this);" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlInfoprjmilestones" runat="server"></asp:Panel>
  <asp:Panel ID="pnlmilestoneTop" runat="server"></asp:Panel>
  <asp:LinkButton ID="lnkbtnAddMilestones" runat="server" Text="lnkbtnAddMilestones" />
  <asp:DataGrid ID="gridInfoprjMilestone" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtdate" runat="server" Text='<%# Eval("event_date", "{0:MM/dd/yyyy}") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtEventStatus" runat="server" Text='<%# Eval("clc_eventstatus") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_EditMilestone" runat="server" AlternateText="Edit" /> <asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="event_id" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlMisc" runat="server"></asp:Panel>
  <asp:Panel ID="Panel1" runat="server"></asp:Panel>
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSaveMisc" runat="server" Text="lnkSaveMisc" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtNotes" runat="server" />
  <asp:Panel ID="Panel2" runat="server"></asp:Panel>
  <asp:Label ID="Label2" runat="server" />
  <asp:DataGrid ID="GridCustomfield" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblid" runat="server" Text='<%# Eval("pref_project_custom_field_id") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="field_name" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtfieldvalue" runat="server" Text='<%# Eval("field_value") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Update" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlData" runat="server"></asp:Panel>
  <asp:Panel ID="pnlData1" runat="server"></asp:Panel>
  <asp:Label ID="lblDiscShort" runat="server" />
  <asp:TextBox ID="txtDiscShort" runat="server" />
  <asp:Label ID="lblDiscLong" runat="server" />
  <asp:TextBox ID="txtDiscLong" runat="server" />
  <asp:Panel ID="pnlGridTeam" runat="server"></asp:Panel>
  <asp:Panel ID="pnlteamTop" runat="server"></asp:Panel>
  <asp:DataGrid ID="gridTeam" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id" />
      <asp:BoundColumn DataField="clc_user_name" />
      <asp:BoundColumn DataField="member_role" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use_for_proposal")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Update" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="Panel3" runat="server"></asp:Panel>
  <div id="Panel7" runat="server"></div>
  <asp:LinkButton ID="lnkChangeFolder" runat="server" Text="lnkChangeFolder" OnClientClick="reOpenDocStructureDialog(); return false;" />
  <asp:DataGrid ID="gridProjectPhoto" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_id" />
      <asp:BoundColumn DataField="Title" />
      <asp:BoundColumn DataField="file_unc_path" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:Image ID="lnkEditDoc" runat="server" AlternateText="Open" /> <asp:Image ID="cmd_deleteDoc" runat="server" AlternateText="Delete" /> <asp:LinkButton runat="server" CommandName="Update" Text="Update" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlData2" runat="server"></asp:Panel>
  <asp:ImageButton ID="imgbtnSaveData" runat="server" AlternateText="imgbtnSaveData" />
  <asp:Label ID="lblDateStart" runat="server" />
  <asp:TextBox ID="txtDateStarted" runat="server" />
  <asp:Label ID="lblComplete" runat="server" />
  <asp:TextBox ID="txtComplete" runat="server" />
  <asp:Label ID="lblConstrCost" runat="server" />
  <asp:TextBox ID="txtConstrCost" runat="server" />
  <asp:Label ID="lblUnits" runat="server" />
  <asp:Label ID="lblSiteArea" runat="server" />
  <asp:TextBox ID="txtSiteArea" runat="server" />
  <asp:TextBox ID="txtSiteAreaUnits" runat="server" />
  <asp:Label ID="lblBuildArea" runat="server" />
  <asp:TextBox ID="txtBuildArea" runat="server" />
  <asp:TextBox ID="txtBuildAreaUnits" runat="server" />
  <asp:Label ID="lblMisc" runat="server" />
  <asp:TextBox ID="txtMisc" runat="server" />
  <asp:Panel ID="panelPublication" runat="server"></asp:Panel>
  <asp:Panel ID="Panel5" runat="server"></asp:Panel>
  <asp:LinkButton ID="lnkbtnNewPublication" runat="server" Text="lnkbtnNewPublication" OnClientClick="return _Open_Popup_Window('ProjectPublicationDetailView.aspx', '', 1080, 600);" />
  <asp:DataGrid ID="gridPublications" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_publication_id" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtPublicationName" runat="server" Text='<%# Eval("publication_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtPublicationYear" runat="server" Text='<%# Eval("publication_year") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkEdit" runat="server" AlternateText="Edit" /> <asp:LinkButton runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlGridAwards" runat="server"></asp:Panel>
  <asp:LinkButton ID="lnkbtnAwards" runat="server" Text="lnkbtnAwards" OnClientClick="return _Open_Popup_Window('ProjectAwardDetailView.aspx', '', 1080, 600);" />
  <asp:ImageButton ID="imgInfoActive" runat="server" AlternateText="imgInfoActive" />
  <asp:Button ID="btnActive" runat="server" Text="btnActive" />
  <asp:Button ID="btniInactive" runat="server" Text="btniInactive" />
  <asp:Button ID="btnActiveCancel" runat="server" Text="btnActiveCancel" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="btnLinkDoc" />
  <asp:Button ID="btnBothDoc" runat="server" Text="btnBothDoc" />
  <asp:HiddenField ID="hdnPanelToShow" runat="server" />
  <asp:HiddenField ID="hdnPnlName" runat="server" />
  <asp:HiddenField ID="hdnddlMilestoneName" runat="server" />
  <asp:HiddenField ID="hdntxtMilestoneName" runat="server" />
  <asp:HiddenField ID="hdnMilestoneId" runat="server" />
  <asp:HiddenField ID="hdnGeneralQV" runat="server" />
  <asp:HiddenField ID="hdnGeneralCharts" runat="server" />
  <asp:HiddenField ID="hdnChekDialogState" runat="server" />
  <asp:HiddenField ID="hdnActiveInactive" runat="server" />
  <asp:HiddenField ID="hdnDocumentId" runat="server" />
  <asp:HiddenField ID="hdnNodePath" runat="server" />
  <asp:HiddenField ID="hdnContactSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnContactSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:FileUpload ID="uploadPhoto" runat="server" onchange="fp_PostBack('ProjectPhoto')" />
</form>
</body>
</html>
