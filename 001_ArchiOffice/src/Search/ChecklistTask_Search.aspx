<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ChecklistTaskSearch" %>
<html>
<head runat="server"><title>Checklist task search</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
<asp:Panel ID="PanelTop" runat="server">
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="Button2" runat="server" Text="Button2" />
</asp:Panel>
<asp:Panel ID="pnlmain" runat="server">
<asp:Panel ID="panelChklistSearch1" runat="server">
  <asp:Label ID="lblProj" runat="server" />
  <asp:TextBox ID="txtproject_number_ft" runat="server" />
  <asp:TextBox ID="txtproject_Name_ft" runat="server" />
  <asp:Label ID="lblPrjType" runat="server" />
  <asp:CheckBox ID="chkflag_billable_ft" runat="server" />
  <asp:CheckBox ID="chkflag_rfp_ft" runat="server" />
  <asp:CheckBox ID="chkflag_internal_ft" runat="server" />
  <asp:TextBox ID="txtproject_type_id_ft" runat="server" />
  <asp:Label ID="lblProjPhase" runat="server" />
  <asp:TextBox ID="txtphase_name_ft" runat="server" />
  <asp:Label ID="lblTaskStatus" runat="server" />
  <asp:TextBox ID="txtstatus" runat="server" />
  <asp:Label ID="lblProjectStatus" runat="server" />
  <asp:TextBox ID="txtStatus_ft" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="Label17" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtbudget_start_date" runat="server" />
  <asp:TextBox ID="txtbudget_hours" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtbudget_complete_date" runat="server" />
  <asp:TextBox ID="txtbudget_amount" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtclc_actual_start_date" runat="server" />
  <asp:TextBox ID="txtclc_actual_hours" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:TextBox ID="txtclc_actual_complete_date" runat="server" />
  <asp:TextBox ID="txtclc_actual_amount" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
  <asp:Label ID="Label18" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtclc_variance_start_date" runat="server" />
  <asp:Label ID="Label26" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:TextBox ID="txtclc_variance_hours" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:TextBox ID="txtclc_variance_complete_date" runat="server" />
  <asp:TextBox ID="txtclc_variance_amount" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel4" runat="server">
  <asp:Label ID="Label22" runat="server" />
  <asp:TextBox ID="txtclc_percent_complete_actual" runat="server" />
  <asp:Label ID="Label24" runat="server" />
  <asp:TextBox ID="txtclc_percent_complete_estimated" runat="server" />
  <asp:Label ID="lblTask" runat="server" />
  <asp:TextBox ID="txttask" runat="server" />
  <asp:Label ID="lblTaskType" runat="server" />
  <asp:TextBox ID="txtdescription_ft" runat="server" />
  <asp:Label ID="lblCmpltBy" runat="server" />
  <asp:TextBox ID="txtcompleted_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_ActiveOnly" runat="server" />
  <asp:Label ID="lblRespUser" runat="server" />
  <asp:TextBox ID="txtuser_id_ft" runat="server" />
  <asp:CheckBox ID="chkbx_Responsible_ActiveOnly" runat="server" />
  <asp:Label ID="lblRespCntct" runat="server" />
  <asp:TextBox ID="txtcontact_id_ft" runat="server" />
  <asp:Label ID="lblDescr" runat="server" />
  <asp:TextBox ID="txttask_comment" runat="server" />
  <asp:Label ID="lblExample" runat="server" />
  <asp:HiddenField ID="hdncompleted_by_id" runat="server" />
  <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
  <asp:HiddenField ID="hdnuser_id_ft" runat="server" />
  <asp:HiddenField ID="hdnproject_type_id" runat="server" />
</asp:Panel>
<asp:Panel ID="panel6" runat="server">
  <asp:Button ID="btnextend" runat="server" Text="btnextend" />
  <asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
  <asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
</asp:Panel>
<asp:Panel ID="crInfocontainer" runat="server">
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
