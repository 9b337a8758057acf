<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.CalendarFilter" %>
<html>
<head id="Head1" runat="server"><title>CalendarFilter</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lbl" runat="server" />
<asp:DropDownList ID="ddlProjectNo" runat="server" />
<asp:DropDownList ID="ddlProjectName" runat="server" />
<asp:Label ID="lbl1" runat="server" />
<asp:DropDownList ID="ddlAssignedUser" runat="server" />
<asp:Label ID="lbl2" runat="server" />
<asp:DropDownList ID="ddlAssignedContact" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:TextBox ID="txtevent" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:DropDownList ID="ddlType" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:DropDownList ID="ddlStatus" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:TextBox ID="txtFromDate" runat="server" />
<asp:Label ID="Label4" runat="server" />
<asp:TextBox ID="txtdateto" runat="server" />
<asp:ImageButton ID="cmdRemoveDateFilter" runat="server" AlternateText="cmdRemoveDateFilter" />
<asp:DropDownList ID="ddlrowsno" runat="server" />
<asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
<asp:GridView ID="grdCalendar" runat="server" />
</form>
</body>
</html>
