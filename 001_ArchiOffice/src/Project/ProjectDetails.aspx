<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectAddress" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:TextBox ID="txtPhaseDetails" runat="server" />
  <asp:TextBox ID="txtBudgetHrs" runat="server" />
  <asp:CheckBox ID="chkCap" runat="server" />
  <asp:TextBox ID="txtParentPhase" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:CheckBox ID="chkHourly" runat="server" />
  <asp:TreeView ID="treeviewPhases" runat="server" />
  <asp:TextBox ID="txtJobCodeDetails" runat="server" />
  <asp:TextBox ID="txtBillRate" runat="server" />
  <asp:RadioButton ID="radBasic" runat="server" GroupName="jc" />
  <asp:TextBox ID="txtJobcodeParent" runat="server" />
  <asp:CheckBox ID="chkJovcodeActive" runat="server" />
  <asp:RadioButton ID="radAdditional" runat="server" GroupName="jc" />
  <asp:TreeView ID="treeviewJobCodes" runat="server" ShowCheckBoxes="All" />
  <asp:HiddenField ID="hdn_jobcode" runat="server" />
  <asp:HiddenField ID="hdnParentJojcodeId" runat="server" />
  <asp:HiddenField ID="hdnSelectedJobNodeSortOrder" runat="server" />
  <asp:Panel ID="pnlbox" runat="server"></asp:Panel>
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" OnClientClick="return fp_SaveProjectDetails(true);" />
  <asp:TextBox ID="txtPrjNo" runat="server" />
  <asp:Panel ID="divProjectDetail" runat="server"></asp:Panel>
  <asp:Panel ID="pnlProjectDetail" runat="server"></asp:Panel>
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtPrjName" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="ddPrjType" runat="server" />
  <asp:Label ID="lblDepartment" runat="server" />
  <asp:TextBox ID="txtDepartment" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ddPrjStatus" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:Panel ID="Panel5" runat="server"></asp:Panel>
  <asp:RadioButton ID="radBillable" runat="server" GroupName="ptype" />
  <asp:RadioButton ID="radRFP" runat="server" GroupName="ptype" />
  <asp:RadioButton ID="radInternal" runat="server" GroupName="ptype" />
  <asp:Panel ID="pnlAddress" runat="server"></asp:Panel>
  <asp:Button ID="btnUseBillingClient" runat="server" Text="btnUseBillingClient" />
  <asp:TextBox ID="txtAddress1" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtAddress2" runat="server" />
  <asp:TextBox ID="txtCity" runat="server" />
  <asp:TextBox ID="txtState" runat="server" />
  <asp:TextBox ID="txtCountry" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtZip" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Panel ID="pnlKeyPeople" runat="server"></asp:Panel>
  <asp:LinkButton ID="btnBillingClient" runat="server" Text="btnBillingClient" />
  <asp:TextBox ID="txtBillClient" runat="server" />
  <asp:Button ID="btnReassign" runat="server" Text="btnReassign" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtOriginator" runat="server" />
  <asp:ImageButton ID="cmdClearOriginator" runat="server" AlternateText="cmdClearOriginator" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtPrincipal" runat="server" />
  <asp:ImageButton ID="cmdClearPrincipal" runat="server" AlternateText="cmdClearPrincipal" />
  <asp:Label ID="Label18" runat="server" />
  <asp:TextBox ID="txtProjectLeader" runat="server" />
  <asp:ImageButton ID="cmdClearLeader" runat="server" AlternateText="cmdClearLeader" />
  <asp:LinkButton ID="lnkhelp" runat="server" Text="lnkhelp" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnkbtnAssignEmployee" runat="server" Text="lnkbtnAssignEmployee" />
  <asp:LinkButton ID="btnAssignTeam" runat="server" Text="btnAssignTeam" />
  <asp:LinkButton ID="btnupdaterates" runat="server" Text="btnupdaterates" />
  <asp:DataGrid ID="grid" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id" />
      <asp:BoundColumn DataField="clc_user_name" />
      <asp:BoundColumn DataField="user_id" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtRole" runat="server" Text='<%# Eval("member_role") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="sort_order" />
      <asp:TemplateColumn><ItemTemplate><asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("bill_rate") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagActive" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkFlagApproveslips" runat="server" Checked='<%# Convert.ToString(Eval("flag_approve_slips")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Update" />
      <asp:ButtonColumn CommandName="Moveupdown" Text="Move" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:LinkButton ID="lnkbtnSavePhases" runat="server" Text="lnkbtnSavePhases" />
  <asp:LinkButton ID="linkAddMainphase" runat="server" Text="linkAddMainphase" />
  <asp:LinkButton ID="lnkPhaseSortAToZ" runat="server" Text="lnkPhaseSortAToZ" />
  <asp:LinkButton ID="lnkPhaseSortZToA" runat="server" Text="lnkPhaseSortZToA" />
  <asp:LinkButton ID="linkAddChildPhase" runat="server" Text="linkAddChildPhase" />
  <asp:LinkButton ID="lnkbtnDeletePhases" runat="server" Text="lnkbtnDeletePhases" />
  <asp:LinkButton ID="lnkPhaseMoveup" runat="server" Text="lnkPhaseMoveup" />
  <asp:LinkButton ID="lnkPhaseMoveDown" runat="server" Text="lnkPhaseMoveDown" />
  <asp:Panel ID="pnlphaseTop" runat="server"></asp:Panel>
  <asp:Label ID="labelphasetemp" runat="server" />
  <img id="cmdLoadDefaults" runat="server" alt="" />
  <asp:Label ID="labelphasemail" runat="server" />
  <asp:ImageButton ID="cmdAddRoot" runat="server" AlternateText="cmdAddRoot" />
  <asp:Label ID="labelphasesub" runat="server" />
  <asp:ImageButton ID="cmdAddChild" runat="server" AlternateText="cmdAddChild" />
  <asp:Label ID="Label11" runat="server" />
  <asp:ImageButton ID="imgbtnDeletePhases" runat="server" AlternateText="imgbtnDeletePhases" />
  <asp:ImageButton ID="imgbtnSavePhases" runat="server" AlternateText="imgbtnSavePhases" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:TextBox ID="txtStartDate" runat="server" />
  <asp:Label ID="Label28" runat="server" />
  <asp:TextBox ID="txtEndDate" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:ImageButton ID="cmdClearPhaseParent" runat="server" AlternateText="cmdClearPhaseParent" />
  <asp:DataGrid ID="gridCheckList" runat="server" />
  <asp:LinkButton ID="lnkbtnSaveJobcodes" runat="server" Text="lnkbtnSaveJobcodes" />
  <asp:LinkButton ID="linkAddMainJobcode" runat="server" Text="linkAddMainJobcode" />
  <asp:LinkButton ID="lnkSortTasksAToZ" runat="server" Text="lnkSortTasksAToZ" />
  <asp:LinkButton ID="lnkSortTasksZToA" runat="server" Text="lnkSortTasksZToA" />
  <asp:LinkButton ID="linkAddChildJobcode" runat="server" Text="linkAddChildJobcode" />
  <asp:LinkButton ID="lnkbtnDeleteJobcodes" runat="server" Text="lnkbtnDeleteJobcodes" />
  <asp:LinkButton ID="lnkJobCodeMoveup" runat="server" Text="lnkJobCodeMoveup" />
  <asp:LinkButton ID="lnkJobCodeMovedown" runat="server" Text="lnkJobCodeMovedown" />
  <asp:Label ID="label9" runat="server" />
  <img id="Img1" runat="server" alt="" />
  <asp:Label ID="label16" runat="server" />
  <asp:ImageButton ID="ImageButton2" runat="server" AlternateText="ImageButton2" />
  <asp:Label ID="label23" runat="server" />
  <asp:ImageButton ID="ImageButton3" runat="server" AlternateText="ImageButton3" />
  <asp:Label ID="Label24" runat="server" />
  <asp:ImageButton ID="ImageButton4" runat="server" AlternateText="ImageButton4" />
  <asp:LinkButton ID="LinkButton13" runat="server" Text="LinkButton13" />
  <asp:ImageButton ID="ImageButton5" runat="server" AlternateText="ImageButton5" />
  <asp:LinkButton ID="LinkButton14" runat="server" Text="LinkButton14" />
  <asp:Label ID="Label25" runat="server" />
  <asp:ImageButton ID="cmdClearJobCodeParent" runat="server" AlternateText="cmdClearJobCodeParent" />
  <asp:Label ID="Label26" runat="server" />
  <asp:DataGrid ID="DataGrid1" runat="server" />
  <div id="divJobcodes" runat="server"></div>
  <asp:Panel ID="pnlJobCodesTop" runat="server"></asp:Panel>
  <asp:Label ID="lbljobtemp" runat="server" />
  <asp:Label ID="lbljobmain" runat="server" />
  <asp:ImageButton ID="cmdAddRootJobcode" runat="server" AlternateText="cmdAddRootJobcode" />
  <asp:Label ID="lbljobsub" runat="server" />
  <asp:ImageButton ID="cmdAddChildJobcode" runat="server" AlternateText="cmdAddChildJobcode" />
  <asp:Panel ID="pnlJobcodestreeview" runat="server"></asp:Panel>
  <asp:Panel ID="pnljobcodesctrls" runat="server"></asp:Panel>
  <asp:ImageButton ID="btnDeleteJobcodes" runat="server" AlternateText="btnDeleteJobcodes" />
  <asp:ImageButton ID="imgbtnSaveJobcodes" runat="server" AlternateText="imgbtnSaveJobcodes" />
  <asp:Label ID="Label111" runat="server" />
  <asp:Panel ID="Panel4" runat="server"></asp:Panel>
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Label ID="Label22" runat="server" />
  <asp:DropDownList ID="ddlEmployees" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" OnClientClick="fp_TakeEmployee();" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:DropDownList ID="ddlTeam" runat="server" />
  <asp:Button ID="btnTeamOk" runat="server" Text="btnTeamOk" />
  <asp:Button ID="btnTeamCancel" runat="server" Text="btnTeamCancel" />
  <asp:DataGrid ID="grid_active" runat="server" />
  <asp:ImageButton ID="imgInfoActive" runat="server" AlternateText="imgInfoActive" />
  <asp:Button ID="btnActive" runat="server" Text="btnActive" />
  <asp:Button ID="btniInactive" runat="server" Text="btniInactive" />
  <asp:Button ID="btnActiveCancel" runat="server" Text="btnActiveCancel" />
  <asp:DropDownList ID="ddlprojectPhase" runat="server" />
  <asp:Button ID="btnPhaseOk" runat="server" Text="btnPhaseOk" />
  <asp:Button ID="btnPhaseCancel" runat="server" Text="btnPhaseCancel" />
  <asp:Button ID="btnDialogAll" runat="server" Text="btnDialogAll" />
  <asp:Button ID="btnDialogCurrent" runat="server" Text="btnDialogCurrent" />
  <asp:Button ID="btnDialogNone" runat="server" Text="btnDialogNone" />
  <asp:ListBox ID="listJobcodes" runat="server" />
  <asp:Button ID="btnjobcodeOk" runat="server" Text="btnjobcodeOk" />
  <asp:Button ID="btnjobcodeCancel" runat="server" Text="btnjobcodeCancel" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnYes" runat="server" Text="btnYes" OnClientClick="return fp_SaveProjectDetails(false);" />
  <asp:Button ID="btnNo" runat="server" Text="btnNo" OnClientClick="return fp_SaveProjectDetails(false);" />
  <asp:Button ID="btnCancelProjectChange" runat="server" Text="btnCancelProjectChange" />
  <asp:HiddenField ID="hdnPanelToShow" runat="server" />
  <asp:HiddenField ID="hdn_phase" runat="server" />
  <asp:HiddenField ID="hdnParentPhaseId" runat="server" />
  <asp:HiddenField ID="hdn_EmpId" runat="server" />
  <asp:HiddenField ID="hdn_TeamId" runat="server" />
  <asp:HiddenField ID="hdnCreatePhase" runat="server" />
  <asp:HiddenField ID="hdnDeletePhase" runat="server" />
  <asp:HiddenField ID="hdnJobCodeCreate" runat="server" />
  <asp:HiddenField ID="hdnCanAssignTeam" runat="server" />
  <asp:HiddenField ID="hdnTabSelected" runat="server" />
  <asp:HiddenField ID="hdnStoredProjectData" runat="server" />
  <asp:HiddenField ID="hdnSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnSelectedPhaseNodeSortOrder" runat="server" />
  <asp:HiddenField ID="hdnpreVal" runat="server" />
  <asp:HiddenField ID="hdnPhaseJobcodeSlips" runat="server" />
  <asp:HiddenField ID="HiddenDepartment" runat="server" />
  <asp:HiddenField ID="HiddentxtCountry" runat="server" />
  <asp:HiddenField ID="HiddenOriginator" runat="server" />
  <asp:HiddenField ID="HiddenPrincipal" runat="server" />
  <asp:HiddenField ID="HiddenProjectLeader" runat="server" />
  <asp:HiddenField ID="hdnActiveInactive" runat="server" />
  <asp:HiddenField ID="hdnProjectType" runat="server" />
  <asp:HiddenField ID="hdnProjectTypeId" runat="server" />
  <asp:HiddenField ID="hdnDeleteJobCode" runat="server" />
  <asp:HiddenField ID="hdnUpdateProjectNo" runat="server" />
  <asp:HiddenField ID="hdnUpdateProjectName" runat="server" />
  <asp:HiddenField ID="hdnProjectNameNumber" runat="server" />
  <asp:HiddenField ID="hdnTaskReq" runat="server" />
  <asp:HiddenField ID="hdnPhaseScrollPos" runat="server" />
  <asp:HiddenField ID="hdnJobScrollPos" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
