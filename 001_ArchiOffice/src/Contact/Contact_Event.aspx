<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Contact_Event" %>
<html>
<head><title>Contact_Event</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form runat="server"><%-- the designer's field "form" is left unbound: under Mono its ID would clash with Page.Form --%>
<asp:ScriptManager runat="server" />
<div id="Div_Filter" runat="server"></div>
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="EventFilter_FromDate" runat="server" AutoPostBack="true" />
<asp:TextBox ID="EventFilter_ToDate" runat="server" AutoPostBack="true" />
<asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
<asp:DropDownList ID="dd_Events_projectfilter" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="dd_Assigned" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="dd_typefilter" runat="server" AutoPostBack="true" />
<asp:LinkButton ID="lnk_New" runat="server" Text="lnk_New" />
<asp:LinkButton ID="lnk_list" runat="server" Text="lnk_list" />
<asp:TextBox ID="date_Entry" runat="server" />
<asp:TextBox ID="txt_Start" runat="server" />
<asp:TextBox ID="txt_hrs" runat="server" />
<asp:TextBox ID="txt_title" runat="server" />
<asp:TextBox ID="txt_project" runat="server" />
<asp:HiddenField ID="Hidden_project" runat="server" />
<asp:TextBox ID="txt_Proj_Name" runat="server" />
<asp:HiddenField ID="Hidden_Proj_Name" runat="server" />
<asp:TextBox ID="txt_assignedto" runat="server" />
<asp:TextBox ID="txt_Type" runat="server" />
<asp:HiddenField ID="Hidden_Type" runat="server" />
<asp:Button ID="bt_add" runat="server" Text="bt_add" />
<asp:GridView ID="grid_event" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_editEvent" runat="server" AlternateText="Edit" /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="Event_id" HeaderText="Event" SortExpression="E.Event_id" />
<asp:BoundField DataField="Date" HeaderText="Date" SortExpression="E.event_date" />
<asp:BoundField DataField="duration" HeaderText="Hrs" SortExpression="E.duration" />
<asp:BoundField DataField="Title" HeaderText="Title" SortExpression="E.name" />
<asp:BoundField DataField="project_number" HeaderText="Project" SortExpression="P.project_number" />
<asp:BoundField DataField="project_name" HeaderText="Project name" SortExpression="P.project_name" />
<asp:BoundField DataField="assigned_to" HeaderText="Assigned to" SortExpression="C.Contact_Name" />
<asp:BoundField DataField="Type" HeaderText="Type" SortExpression="E.event_type" />
<asp:BoundField DataField="status" HeaderText="Status" SortExpression="E.clc_eventstatus" />
<asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="DeleteEvent" CommandArgument='<%# Eval("Event_id") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Panel ID="AOPageControl" runat="server" />
</form>
</body>
</html>
