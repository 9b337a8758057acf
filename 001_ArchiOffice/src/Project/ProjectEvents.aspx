<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectEvents" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddl_FilterAssignedUser" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="dd_typefilter" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label14" runat="server" />
  <asp:DropDownList ID="ddl_FilterAssignedContact" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label13" runat="server" />
  <asp:DropDownList ID="dd_Statusfilter" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="EventFilter_FromDate" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="EventFilter_ToDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearDates" runat="server" AlternateText="cmdclearDates" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <a id="lnkcmdlist" runat="server"></a>
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txt_date_Entry" runat="server" />
  <asp:TextBox ID="txt_Start" runat="server" />
  <asp:TextBox ID="txt_hrs" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:TextBox ID="txtcontactname" runat="server" />
  <asp:TextBox ID="txt_assignedto" runat="server" />
  <asp:Button ID="bt_add" runat="server" Text="bt_add" />
  <asp:DropDownList ID="ddlType" runat="server" />
  <asp:DataGrid ID="grid_event" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
  <Columns>
  <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_EditEvent" runat="server" AlternateText="Edit" /></ItemTemplate></asp:TemplateColumn>
  <asp:BoundColumn DataField="event_date" HeaderText="Date" SortExpression="event_date" />
  <asp:BoundColumn DataField="event_id" HeaderText="Event" />
  <asp:BoundColumn DataField="start_datetime" HeaderText="Time" SortExpression="start_datetime" />
  <asp:BoundColumn DataField="endDateTime" HeaderText="End" />
  <asp:BoundColumn DataField="clc_duration" HeaderText="Duration" />
  <asp:BoundColumn DataField="name" HeaderText="Title" SortExpression="name" />
  <asp:BoundColumn DataField="clc_assigned_contact" HeaderText="Contact" />
  <asp:BoundColumn DataField="clc_assigned_user" HeaderText="Assigned to" />
  <asp:BoundColumn DataField="event_type" HeaderText="Type" SortExpression="event_type" />
  <asp:BoundColumn DataField="clc_eventstatus" HeaderText="Status" SortExpression="clc_eventstatus" />
  <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteEvent" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  <asp:BoundColumn DataField="created_by_id" HeaderText="Created by" />
  </Columns>
  </asp:DataGrid>
  <asp:HiddenField ID="Hiddencontactname" runat="server" />
</form>
</body>
</html>
