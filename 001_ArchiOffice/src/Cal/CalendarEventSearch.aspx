<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.CalendarEventSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head runat="server"><title>Event search</title>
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
<asp:Panel ID="panelCalEventSearch" runat="server">
<asp:Label ID="Label10" runat="server" />
<asp:TextBox ID="txtproject_number_fm" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="txtproject_name_fm" runat="server" />
<asp:Label ID="Label12" runat="server" />
<uc:DateTimeRangeSelector ID="drsstart_datetime" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:TextBox ID="txtname" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:TextBox ID="txtname_fm" runat="server" />
<asp:Label ID="Label4" runat="server" />
<asp:TextBox ID="txtduration" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:TextBox ID="txtcreated_by_id" runat="server" />
<asp:CheckBox ID="chkbx_ActiveOnly" runat="server" />
<asp:Label ID="Label6" runat="server" />
<asp:TextBox ID="txtclc_eventstatus" runat="server" />
<asp:Label ID="Label9" runat="server" />
<asp:CheckBox ID="chkflag_for_search_ft" runat="server" />
<asp:Label ID="Label11" runat="server" />
<asp:TextBox ID="txtclc_user_name_ft" runat="server" />
<asp:Label ID="Label8" runat="server" />
<asp:TextBox ID="txtdescription" runat="server" />
<asp:HiddenField ID="hdncreated_by_id" runat="server" />
</asp:Panel>
<asp:Panel ID="panel1" runat="server">
<asp:Button ID="btnextend" runat="server" Text="btnextend" />
<asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
<asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
