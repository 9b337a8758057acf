<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.EventList" %>
<html>
<head runat="server"><title>Events</title></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="grdEvents" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:HyperLinkField DataTextField="name" DataNavigateUrlFields="event_id" DataNavigateUrlFormatString="CalendarDetailView.aspx?SelectedTab=EventDetails&amp;pEventID={0}" HeaderText="Event" />
      <asp:BoundField DataField="start_datetime" HeaderText="Start" />
      <asp:BoundField DataField="end_datetime" HeaderText="End" />
      <asp:BoundField DataField="project_number" HeaderText="Project" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
