<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.SubmittalsSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head runat="server"><title>Submittal search</title>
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
<asp:Panel ID="leftPanelSubmittalssSearch" runat="server">
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:Label ID="lblProjnm" runat="server" />
  <asp:TextBox ID="txtproject_number_ft" runat="server" />
  <asp:TextBox ID="txtproject_name_ft" runat="server" />
  <asp:Label ID="lblContact" runat="server" />
  <asp:TextBox ID="txtcontact_id_ft" runat="server" />
  <asp:Label ID="lblCSI" runat="server" />
  <asp:TextBox ID="txtcsi_nr" runat="server" />
  <asp:Label ID="lblDesc" runat="server" />
  <asp:TextBox ID="txtclc_event_description" runat="server" />
  <asp:Label ID="lblResp" runat="server" />
  <asp:TextBox ID="txtresponsible_user_id" runat="server" />
  <asp:CheckBox ID="chkbx_Responsible_ActiveOnly" runat="server" />
  <asp:Label ID="lblReffTo" runat="server" />
  <asp:TextBox ID="txtreferred_to" runat="server" />
  <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
  <asp:HiddenField ID="hdncreated_by_id" runat="server" />
  <asp:HiddenField ID="hdnmodified_by_id" runat="server" />
  <asp:HiddenField ID="hdnresponsible_user_id" runat="server" />
  <asp:HiddenField ID="hdnsubmitted_by" runat="server" />
</asp:Panel>
<asp:Panel ID="rightPanelSubmittalssSearch" runat="server">
  <asp:Label ID="lblSubNo" runat="server" />
  <asp:Label ID="lblSubType" runat="server" />
  <asp:Label ID="lblSubStatus" runat="server" />
  <asp:TextBox ID="txtsubmittal_nr" runat="server" />
  <asp:TextBox ID="txtsubmittal_type_id_ft" runat="server" />
  <asp:TextBox ID="txtstatus_id_ft" runat="server" />
  <asp:Label ID="lblColorSel" runat="server" />
  <asp:TextBox ID="txtcolor_selected" runat="server" />
  <asp:Label ID="lblMatSel" runat="server" />
  <asp:TextBox ID="txtmaterial_selected" runat="server" />
  <asp:Label ID="lblDate" runat="server" />
  <asp:Label ID="lblRec" runat="server" />
  <asp:Label ID="lblRet" runat="server" />
  <asp:Label ID="lblRef" runat="server" />
  <asp:Label ID="lblRetToGC" runat="server" />
  <asp:TextBox ID="txtreceived_date" runat="server" />
  <asp:TextBox ID="txtdate_returned" runat="server" />
  <asp:TextBox ID="txtdate_referred" runat="server" />
  <asp:TextBox ID="txtdate_returned_to_gc" runat="server" />
  <asp:Label ID="lblPlanned" runat="server" />
  <asp:TextBox ID="txtplanned_submittal_date" runat="server" />
  <asp:Label ID="lblSubBy" runat="server" />
  <asp:TextBox ID="txtsubmitted_by" runat="server" />
  <asp:Label ID="lblComments" runat="server" />
  <asp:TextBox ID="txtcomments" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="lblCrtDate" runat="server" />
  <uc:DateTimeRangeSelector ID="drscreate_date" runat="server" />
  <asp:Label ID="lblModifDt" runat="server" />
  <uc:DateTimeRangeSelector ID="drsmodify_date" runat="server" />
  <asp:Label ID="lblCrtBy" runat="server" />
  <asp:TextBox ID="txtcreated_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_ActiveOnly" runat="server" />
  <asp:Label ID="lblModifBy" runat="server" />
  <asp:TextBox ID="txtmodified_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_ModifiedBy_ActiveOnly" runat="server" />
</asp:Panel>
<asp:Panel ID="panel2" runat="server">
  <asp:Button ID="btnextend" runat="server" Text="btnextend" />
  <asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
  <asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
