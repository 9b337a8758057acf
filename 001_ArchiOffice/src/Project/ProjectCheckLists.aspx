<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectCheckLists" %>
<html>
<head runat="server"><title></title></head>
<body>
<form runat="server">
  <asp:Repeater ID="rptPhases" runat="server"><ItemTemplate><a href='ProjectCheckListsFilters.aspx?pid=<%# Eval("project_phase_id") %>&amp;phase_name=<%# HttpUtility.UrlEncode(Convert.ToString(Eval("phase_name"))) %>' target="frmChecklist"><%# HttpUtility.HtmlEncode(Convert.ToString(Eval("phase_name"))) %></a><br /></ItemTemplate></asp:Repeater>
  <iframe id="frmChecklist" name="frmChecklist" runat="server" width="100%" height="600"></iframe>
</form>
</body>
</html>
