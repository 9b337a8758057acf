<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.CalendarDetailView" %>
<html>
<head id="Head1" runat="server"><title>CalendarDetailView</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="EventDetailsNextPrevious" runat="server">
<div id="Body1" runat="server"></div>
<asp:HiddenField ID="otherfilters" runat="server" />
<asp:HiddenField ID="advancedfilters" runat="server" />
<asp:HiddenField ID="postback" runat="server" />
<asp:HiddenField ID="hdnSelectedTab" runat="server" />
<asp:HiddenField ID="hdnEventId" runat="server" />
<asp:HiddenField ID="hdnRepeating" runat="server" />
<asp:HiddenField ID="hdnEventType" runat="server" />
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Panel ID="pnlMain" runat="server" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
<asp:LinkButton ID="LnkNew" runat="server" Text="LnkNew" />
<asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
<asp:LinkButton ID="lnkMyList" runat="server" Text="lnkMyList" />
<asp:LinkButton ID="LinkButton3" runat="server" Text="LinkButton3" />
<asp:LinkButton ID="LinkButton5" runat="server" Text="LinkButton5" />
<asp:LinkButton ID="LinkButton6" runat="server" Text="LinkButton6" />
<asp:Panel ID="pnlTabBox" runat="server" />
<asp:Panel ID="Tabs" runat="server" />
<asp:Panel ID="Calendar" runat="server" />
<asp:Panel ID="EventDetails" runat="server"><a href="CalendarDetailView.aspx?Page=Calendar&amp;SelectedTab=EventDetails">New event</a></asp:Panel>
<asp:Panel ID="CalendarFilter" runat="server"><a href="CalendarDetailView.aspx?Page=Calendar&amp;SelectedTab=CalendarFilter">Event list</a> | <a href="CalendarEventSearch.aspx">Search</a></asp:Panel>
<iframe id="frmTab" name="frmTab" width="100%" height="800"></iframe>
<script type="text/javascript">
function selectTab() {
    var tab = document.getElementById('hdnSelectedTab').value;
    document.getElementById('frmTab').src = tab == 'EventDetails'
        ? 'EventDetails.aspx?pEventID=' + document.getElementById('hdnEventId').value + '&pEventType=' + encodeURIComponent(document.getElementById('hdnEventType').value)
        : 'CalendarFilter.aspx';
}
</script>
<asp:Panel ID="panel_details" runat="server" />
<asp:Label ID="lblTextDesc" runat="server" />
<asp:Button ID="cmdPnlDeleteCurrentEvent" runat="server" Text="cmdPnlDeleteCurrentEvent" />
<asp:Button ID="cmdPnlDeletewholeSeries" runat="server" Text="cmdPnlDeletewholeSeries" />
<asp:Button ID="cmdAlertCancel" runat="server" Text="cmdAlertCancel" />
<asp:Label ID="lblcurrent" runat="server" />
<asp:Label ID="lblresult" runat="server" />
<asp:HiddenField ID="hdncurrentID" runat="server" />
<asp:HiddenField ID="hdnIDcollection" runat="server" />
<asp:HiddenField ID="hdnflagcollection" runat="server" />
<asp:HiddenField ID="hdnuserid" runat="server" />
<asp:HiddenField ID="hdndeleteEventothers" runat="server" />
<asp:HiddenField ID="hdndeleteEvent" runat="server" />
<asp:HiddenField ID="hdnEditEvent" runat="server" />
<asp:HiddenField ID="hdnEditEventOthers" runat="server" />
</form>
</body>
</html>
