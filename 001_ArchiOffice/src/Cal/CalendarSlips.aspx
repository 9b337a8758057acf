<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.calenderslip" %>
<html>
<head><title>Slip from event</title></head>
<body>
<form id="form1" runat="server">
  <asp:ImageButton ID="cmdOk" runat="server" AlternateText="OK" />
  <asp:LinkButton ID="LnkOk" runat="server" Text="OK" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="lblTM" runat="server" style="display:none" />
  <asp:DropDownList ID="ddTeamMembers" runat="server" style="display:none" />
  <asp:TextBox ID="txt_projectphase" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txt_jobcode" runat="server" />
  <asp:HiddenField ID="Hidden_jobcode" runat="server" />
  <asp:HiddenField ID="Hidden_projectphase" runat="server" />
  <asp:HiddenField ID="Hidden_Project_id" runat="server" />
</form>
</body>
</html>
