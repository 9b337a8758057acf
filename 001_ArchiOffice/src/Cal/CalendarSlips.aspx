<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.calenderslip" %>
<html>
<head><title>Slip from event</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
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
  <asp:TextBox ID="txt_projectphase" runat="server" AutoPostBack="true" onkeyup="fp_SlipLookup(this,event,'phase','Hidden_projectphase','Hidden_Project_id')" onfocus="fp_SlipLookup(this,event,'phase','Hidden_projectphase','Hidden_Project_id')" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txt_jobcode" runat="server" onkeyup="fp_SlipLookup(this,event,'code','Hidden_jobcode','Hidden_Project_id')" onfocus="fp_SlipLookup(this,event,'code','Hidden_jobcode','Hidden_Project_id')" />
  <asp:HiddenField ID="Hidden_jobcode" runat="server" />
  <asp:HiddenField ID="Hidden_projectphase" runat="server" />
  <asp:HiddenField ID="Hidden_Project_id" runat="server" />
</form>
</body>
</html>
