<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectDetails" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
<script type="text/javascript">function show_Page(page, tab) { document.getElementById('tabFrame').src = page; }</script>
<script type="text/javascript">function fp_Move(step) { var ids = document.getElementById('hdnIDcollection').value.split('|.'); var i = ids.indexOf(document.getElementById('hdncurrentID').value); if (i >= 0 && ids[i + step]) location = 'ProjectDetailView.aspx?pid=' + ids[i + step]; }</script>
</head>
<body>
<form id="Project_Detail" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
  <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
  <asp:TextBox ID="txtprojectname" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="lnkDuplicate" runat="server" Text="lnkDuplicate" />
  <asp:LinkButton ID="lnk_deleteProject" runat="server" Text="lnk_deleteProject" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnklist" runat="server" Text="lnklist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="lnkrefind" />
  <a href="javascript:fp_Move(-1)">Previous</a> <a href="javascript:fp_Move(1)">Next</a>
  <asp:Panel ID="pnlTabBox" runat="server"></asp:Panel>
  <asp:Panel ID="Tabs" runat="server"></asp:Panel>
  <asp:Panel ID="detailstab" runat="server"><a href="javascript:show_Page('ProjectDetails.aspx','detailstab')">Details</a></asp:Panel>
  <asp:Panel ID="generalTab" runat="server"><a href="javascript:show_Page('ProjectGeneral.aspx','generalTab')">General</a></asp:Panel>
  <asp:Panel ID="logsTab" runat="server"><a href="javascript:show_Page('ProjectLogs.aspx','logsTab')">Logs</a></asp:Panel>
  <asp:Panel ID="documentsTab" runat="server"><a href="javascript:show_Page('ProjectDocuments.aspx','documentsTab')">Documents</a></asp:Panel>
  <asp:Panel ID="eventsTab" runat="server"><a href="javascript:show_Page('ProjectEvents.aspx','eventsTab')">Events</a></asp:Panel>
  <asp:Panel ID="checklistsTab" runat="server"><a href="javascript:show_Page('ProjectCheckLists.aspx','checklistsTab')">Checklists</a></asp:Panel>
  <asp:Panel ID="slipstab" runat="server"><a href="javascript:show_Page('ProjectSlips.aspx','slipstab')">Slips</a></asp:Panel>
  <asp:Panel ID="billingTab" runat="server"><a href="javascript:show_Page('../Billing/ProjectBilling.aspx','billingTab')">Billing</a></asp:Panel>
  <asp:Panel ID="panel_details" runat="server"></asp:Panel>
  <asp:Label ID="lblcurrent" runat="server" />
  <asp:Label ID="lblresult" runat="server" />
  <asp:HiddenField ID="hdnTabName" runat="server" />
  <asp:HiddenField ID="hdnTabCount" runat="server" />
  <asp:HiddenField ID="hdnProjectName" runat="server" />
  <asp:HiddenField ID="hdnProjectNumber" runat="server" />
  <asp:HiddenField ID="hdnCanCreatProj" runat="server" />
  <asp:HiddenField ID="hdnCanDupeProj" runat="server" />
  <asp:HiddenField ID="hdnSlipsView" runat="server" />
  <asp:HiddenField ID="hdnSlipsViewHrs" runat="server" />
  <asp:HiddenField ID="hdnCanDeletePro" runat="server" />
  <asp:HiddenField ID="hdncurrentID" runat="server" />
  <asp:HiddenField ID="hdnIDcollection" runat="server" />
  <asp:HiddenField ID="hdnFromInvoice" runat="server" />
  <asp:HiddenField ID="hdnlogsTab" runat="server" />
  <asp:HiddenField ID="hdnBillinTab" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:TextBox ID="txtNewProjectNumber" runat="server" />
  <asp:LinkButton ID="lnkCreateDuplicateProject" runat="server" Text="Duplicate" OnClientClick="return fp_DuplicateProject();" />
  <asp:Label ID="lblWarning" runat="server" />
  <iframe id="tabFrame" name="tabFrame" width="100%" height="600"></iframe>
</form>
</body>
</html>
