<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectPhasesJobCodes" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:LinkButton ID="lnkbtnSavePhases" runat="server" Text="lnkbtnSavePhases" />
  <asp:LinkButton ID="linkLoadDefPhases" runat="server" Text="linkLoadDefPhases" />
  <asp:LinkButton ID="linkAddMainphase" runat="server" Text="linkAddMainphase" />
  <asp:LinkButton ID="lnkPhaseSortAToZ" runat="server" Text="lnkPhaseSortAToZ" />
  <asp:LinkButton ID="lnkPhaseSortZToA" runat="server" Text="lnkPhaseSortZToA" />
  <asp:LinkButton ID="linkAddChildPhase" runat="server" Text="linkAddChildPhase" />
  <asp:LinkButton ID="lnkbtnDeletePhases" runat="server" Text="lnkbtnDeletePhases" />
  <asp:LinkButton ID="lnkPhaseMoveUp" runat="server" Text="lnkPhaseMoveUp" />
  <asp:LinkButton ID="lnkPhaseMoveDown" runat="server" Text="lnkPhaseMoveDown" />
  <asp:Panel ID="pnlphaseTop" runat="server" />
  <asp:Label ID="labelphasetemp" runat="server" />
  <img id="cmdLoadDefaults" runat="server" />
  <asp:Label ID="labelphasemail" runat="server" />
  <asp:ImageButton ID="cmdAddRoot" runat="server" AlternateText="cmdAddRoot" />
  <asp:Label ID="labelphasesub" runat="server" />
  <asp:ImageButton ID="cmdAddChild" runat="server" AlternateText="cmdAddChild" />
  <asp:ImageButton ID="imgbtnDeletePhases" runat="server" AlternateText="imgbtnDeletePhases" />
  <asp:ImageButton ID="imgbtnSavePhases" runat="server" AlternateText="imgbtnSavePhases" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtPhaseDetails" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" Text="chkActive" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtBudgetHrs" runat="server" />
  <asp:CheckBox ID="chkPhaseAdd" runat="server" Text="chkPhaseAdd" />
  <asp:CheckBox ID="chkCap" runat="server" Text="chkCap" />
  <asp:CheckBox ID="chkHourly" runat="server" Text="chkHourly" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtParentPhase" runat="server" />
  <asp:ImageButton ID="cmdClearPhaseParent" runat="server" AlternateText="cmdClearPhaseParent" />
  <asp:DataGrid ID="gridCheckList" runat="server" />
  <asp:TreeView ID="treeviewPhases" runat="server" />
  <asp:LinkButton ID="lnkbtnSaveJobcodes" runat="server" Text="lnkbtnSaveJobcodes" />
  <asp:LinkButton ID="linkLoadDefJobcodes" runat="server" Text="linkLoadDefJobcodes" />
  <asp:LinkButton ID="linkAddMainJobcode" runat="server" Text="linkAddMainJobcode" />
  <asp:LinkButton ID="lnkSortTasksAToZ" runat="server" Text="lnkSortTasksAToZ" />
  <asp:LinkButton ID="lnkSortTasksZToA" runat="server" Text="lnkSortTasksZToA" />
  <asp:LinkButton ID="linkAddChildJobcode" runat="server" Text="linkAddChildJobcode" />
  <asp:LinkButton ID="lnkbtnDeleteJobcodes" runat="server" Text="lnkbtnDeleteJobcodes" />
  <asp:LinkButton ID="lnkJobCodeMoveUp" runat="server" Text="lnkJobCodeMoveUp" />
  <asp:LinkButton ID="lnkJobCodeMoveDown" runat="server" Text="lnkJobCodeMoveDown" />
  <asp:ImageButton ID="ImageButton4" runat="server" AlternateText="ImageButton4" />
  <asp:LinkButton ID="LinkButton13" runat="server" Text="LinkButton13" />
  <asp:ImageButton ID="ImageButton5" runat="server" AlternateText="ImageButton5" />
  <asp:LinkButton ID="LinkButton14" runat="server" Text="LinkButton14" />
  <asp:Label ID="Label24" runat="server" />
  <asp:TextBox ID="txtJobCodeDetails" runat="server" />
  <asp:TextBox ID="txtBillRate" runat="server" />
  <asp:CheckBox ID="chkJobAdd" runat="server" Text="chkJobAdd" />
  <asp:RadioButton ID="radBasic" runat="server" GroupName="CapFlag" Text="radBasic" />
  <asp:Label ID="Label25" runat="server" />
  <asp:TextBox ID="txtJobcodeParent" runat="server" />
  <asp:ImageButton ID="cmdClearJobCodeParent" runat="server" AlternateText="cmdClearJobCodeParent" />
  <asp:Label ID="Label26" runat="server" />
  <asp:CheckBox ID="chkJovcodeActive" runat="server" Text="chkJovcodeActive" />
  <asp:RadioButton ID="radAdditional" runat="server" GroupName="CapFlag" Text="radAdditional" />
  <asp:DataGrid ID="DataGrid1" runat="server" />
  <asp:TreeView ID="treeviewJobCodes" runat="server" ShowCheckBoxes="All" />
  <div id="divJobcodes" runat="server"></div>
  <asp:Panel ID="pnlJobCodesTop" runat="server" />
  <asp:Label ID="lbljobtemp" runat="server" />
  <asp:Label ID="lbljobmain" runat="server" />
  <asp:ImageButton ID="cmdAddRootJobcode" runat="server" AlternateText="cmdAddRootJobcode" />
  <asp:Label ID="lbljobsub" runat="server" />
  <asp:ImageButton ID="cmdAddChildJobcode" runat="server" AlternateText="cmdAddChildJobcode" />
  <asp:Panel ID="pnlJobcodestreeview" runat="server" />
  <asp:Panel ID="pnljobcodesctrls" runat="server" />
  <asp:ImageButton ID="btnDeleteJobcodes" runat="server" AlternateText="btnDeleteJobcodes" />
  <asp:ImageButton ID="imgbtnSaveJobcodes" runat="server" AlternateText="imgbtnSaveJobcodes" />
  <asp:Label ID="Label111" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Label ID="Label22" runat="server" />
  <asp:DropDownList ID="ddlprojectPhase" runat="server" />
  <asp:Button ID="btnPhaseOk" runat="server" Text="btnPhaseOk" />
  <asp:Button ID="btnPhaseCancel" runat="server" Text="btnPhaseCancel" />
  <asp:ListBox ID="listJobcodes" runat="server" />
  <asp:Button ID="btnjobcodeOk" runat="server" Text="btnjobcodeOk" />
  <asp:Button ID="btnjobcodeCancel" runat="server" Text="btnjobcodeCancel" />
  <asp:HiddenField ID="hdn_phase" runat="server" />
  <asp:HiddenField ID="hdn_jobcode" runat="server" />
  <asp:HiddenField ID="hdnParentPhaseId" runat="server" />
  <asp:HiddenField ID="hdnParentJojcodeId" runat="server" />
  <asp:HiddenField ID="hdnCreatePhase" runat="server" />
  <asp:HiddenField ID="hdnDeletePhase" runat="server" />
  <asp:HiddenField ID="hdnJobCodeCreate" runat="server" />
  <asp:HiddenField ID="hdnDecimalSeparator" runat="server" />
  <asp:HiddenField ID="hdnPhaseScrollPos" runat="server" />
  <asp:HiddenField ID="hdnJobScrollPos" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
