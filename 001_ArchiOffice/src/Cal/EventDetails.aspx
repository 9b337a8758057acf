<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.EventDetails" %>
<html>
<head><title>EventDetails</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager runat="server" />
<asp:Panel ID="PnlMainPanel" runat="server" />
<asp:Label ID="lblAppointment" runat="server" />
<asp:Panel ID="pnlactionstrip" runat="server" />
<asp:ImageButton ID="ImageBtnSave" runat="server" AlternateText="ImageBtnSave" />
<asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
<asp:Panel ID="PnlContainer" runat="server" />
<asp:CheckBox ID="chkActiveOnly" runat="server" Text="chkActiveOnly" AutoPostBack="true" />
<asp:HyperLink ID="lblProjectID" runat="server" Text="lblProjectID" />
<asp:DropDownList ID="DDProjectID" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddProjectName" runat="server" AutoPostBack="true" />
<asp:Label ID="lblEventID" runat="server" />
<asp:TextBox ID="txtEventID" runat="server" />
<asp:Label ID="lblType" runat="server" />
<asp:DropDownList ID="DDType" runat="server" AutoPostBack="true" />
<asp:Image ID="imgconflict" runat="server" />
<asp:Label ID="lblDate" runat="server" />
<asp:TextBox ID="txtDate" runat="server" />
<asp:CheckBox ID="chkstatus" runat="server" Text="chkstatus" />
<a id="lnkStatus" style="display:none"></a>
<asp:LinkButton ID="lnkViewSubmittal" runat="server" Text="lnkViewSubmittal" />
<asp:LinkButton ID="LnkRepeatEvent" runat="server" Text="LnkRepeatEvent" />
<asp:CheckBox ID="chkOutlook" runat="server" Text="chkOutlook" />
<asp:Label ID="lblStart" runat="server" />
<asp:Label ID="lblEnd" runat="server" />
<asp:CheckBox ID="ChkAllDay" runat="server" Text="ChkAllDay" />
<asp:Label ID="lblHrs" runat="server" />
<asp:TextBox ID="txtHrs" runat="server" />
<asp:Label ID="lblNotes" runat="server" />
<asp:TextBox ID="txtStartTime" runat="server" />
<asp:TextBox ID="txtEndTime" runat="server" />
<asp:Panel ID="panelDocContainer" runat="server" />
<asp:LinkButton ID="lnkAssignDoc" runat="server" Text="lnkAssignDoc" />
<table id="tbDocsGridHeader" runat="server"><tr><td></td></tr></table>
<asp:DataGrid ID="grid_Documents" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="event_document_id" HeaderText="Id" />
<asp:BoundColumn DataField="document_id" HeaderText="Document" />
<asp:BoundColumn DataField="file_unc_path" HeaderText="Path" />
<asp:BoundColumn DataField="Title" HeaderText="Title" />
<asp:BoundColumn DataField="Description" HeaderText="Description" />
<asp:BoundColumn DataField="clc_project_number" HeaderText="Project" />
<asp:BoundColumn DataField="Date" HeaderText="Date" />
<asp:BoundColumn DataField="clc_file_type" HeaderText="Type" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Open" CommandName="cmdOpenDoc" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlNotes" runat="server" />
<asp:TextBox ID="txtDescription" runat="server" />
<asp:Panel ID="PnlContainer2" runat="server" />
<asp:Panel ID="Panel1" runat="server" />
<asp:DataGrid ID="gridEventAttendee" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="event_attendee_id" HeaderText="Id" />
<asp:TemplateColumn HeaderText="Attendee"><ItemTemplate><asp:TextBox ID="txtclc_user_name" runat="server" Text='<%# Eval("clc_user_name") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtdescription" runat="server" Text='<%# Eval("description") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkUpdate" runat="server" AlternateText="Save" CommandName="Update" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hndconflict" runat="server" Value='<%# Eval("clc_event_conflict") %>' /><asp:Image ID="imgconflictdate" runat="server" AlternateText="Conflict" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="linkContact" HeaderText="Contact" />
<asp:BoundColumn DataField="user_id" HeaderText="User" />
</Columns>
</asp:DataGrid>
<asp:LinkButton ID="LnkAssignOthersC" runat="server" Text="LnkAssignOthersC" />
<asp:Panel ID="PnlContainer3" runat="server" />
<asp:Panel ID="Panel2" runat="server" />
<asp:DataGrid ID="gridteam_projects" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="user_id" HeaderText="User" />
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkAssignTeam" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Team member"><ItemTemplate><asp:TextBox ID="txtuser_logon" runat="server" Text='<%# Eval("user_logon") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="member_role" HeaderText="Role" />
<asp:BoundColumn DataField="ID" HeaderText="Project" />
<asp:BoundColumn DataField="contact_id" HeaderText="Contact" />
<asp:BoundColumn DataField="EAID" HeaderText="Attending" />
</Columns>
</asp:DataGrid>
<asp:LinkButton ID="LnkCreateSlip" runat="server" Text="LnkCreateSlip" />
<asp:LinkButton ID="LnkAssignTeam" runat="server" Text="LnkAssignTeam" />
<asp:ImageButton ID="btnDeleteAttendeeTeam" runat="server" AlternateText="btnDeleteAttendeeTeam" />
<asp:Panel ID="PnlContainer4" runat="server" />
<asp:Panel ID="Panel3" runat="server" />
<asp:DataGrid ID="gridProjectContacts" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="contact_id" HeaderText="Contact" />
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkProjContact" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="contact_role" HeaderText="Role" />
<asp:BoundColumn DataField="clc_contact_name_display" HeaderText="Name" />
<asp:BoundColumn DataField="contact_name" HeaderText="Contact name" />
<asp:BoundColumn DataField="EAID" HeaderText="Attending" />
</Columns>
</asp:DataGrid>
<asp:LinkButton ID="LnkAssignProjectContact" runat="server" Text="LnkAssignProjectContact" />
<asp:ImageButton ID="btnDeleteAttendeeContact" runat="server" AlternateText="btnDeleteAttendeeContact" />
<asp:HiddenField ID="HiddenFldChkDelete" runat="server" />
<asp:HiddenField ID="hdnEventId" runat="server" />
<asp:HiddenField ID="HiddenChkRept" runat="server" />
<asp:HiddenField ID="hdnChkassignuser" runat="server" />
<asp:HiddenField ID="hdnChkdeleteall" runat="server" />
<asp:HiddenField ID="hdnuserid" runat="server" />
<asp:HiddenField ID="hdndeleteEventothers" runat="server" />
<asp:HiddenField ID="hdndeleteEvent" runat="server" />
<asp:HiddenField ID="hdnchkflag" runat="server" />
<asp:HiddenField ID="hdnSavedEvent_id" runat="server" />
<asp:HiddenField ID="hdnRepeating" runat="server" />
<asp:HiddenField ID="HiddenDeleteAttendee" runat="server" />
<asp:HiddenField ID="hdnStoreDocPath" runat="server" />
<asp:HiddenField ID="hdnBufferState" runat="server" />
<asp:HiddenField ID="hdnAOMode" runat="server" />
<asp:Panel ID="pnlCS" runat="server" />
<asp:Button ID="cmdCancel" runat="server" Text="cmdCancel" />
<asp:Button ID="cmdOne" runat="server" Text="cmdOne" />
<asp:Button ID="cmdAll" runat="server" Text="cmdAll" />
<div id="dvCopyDocPath" runat="server"></div>
<asp:Label ID="Label1" runat="server" />
<div id="pnlConver" runat="server"></div>
<div id="pnlForHide" runat="server"></div>
<asp:TextBox ID="txtDocPath" runat="server" />
<asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
</form>
<script type="text/javascript">
function OpenRepeatEventPopUpWindow(date, startTime, endTime, eventId, recurrenceId, enabled) {
    if (enabled == 'True') window.open('RepeatEvent.aspx?pEventID=' + eventId + '&pRecurrenceID=' + recurrenceId + '&pDate=' + encodeURIComponent(date) + '&pStartTime=' + encodeURIComponent(startTime) + '&pEndTime=' + encodeURIComponent(endTime), 'RepeatEvent', 'width=420,height=200');
}
</script>
</body>
</html>
