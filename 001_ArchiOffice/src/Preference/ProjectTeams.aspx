<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectTeams" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
  <div id="pnlAll" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <div id="pnlTeamPanel" runat="server"></div>
  <asp:DataGrid ID="gridTeams" runat="server" />
  <asp:Button ID="btnAssignProject" runat="server" Text="btnAssignProject" />
  <asp:ImageButton ID="btnAddRecordTeam" runat="server" AlternateText="btnAddRecordTeam" />
  <asp:Label ID="lblPrivileges" runat="server" />
  <div id="pnlMemberPanel" runat="server"></div>
  <asp:DataGrid ID="gridMembers" runat="server" />
  <asp:Button ID="btnUpdateRates" runat="server" Text="btnUpdateRates" />
  <asp:Label ID="txtTeam" runat="server" />
  <asp:ImageButton ID="btnNew2" runat="server" AlternateText="btnNew2" />
  <asp:ImageButton ID="btnAddRecordMember" runat="server" AlternateText="btnAddRecordMember" />
  <asp:LinkButton ID="lnkbtnAdd" runat="server" Text="lnkbtnAdd" />
  <asp:LinkButton ID="lnkbtnAddALLActive" runat="server" Text="lnkbtnAddALLActive" />
  <asp:LinkButton ID="lnkbtnRemoveInactive" runat="server" Text="lnkbtnRemoveInactive" />
  <asp:LinkButton ID="lnkbtnRemoveTerminated" runat="server" Text="lnkbtnRemoveTerminated" />
  <asp:LinkButton ID="lnkbtnUpdateRates" runat="server" Text="lnkbtnUpdateRates" />
  <asp:Panel ID="pnlAssignProject" runat="server" />
  <asp:Label ID="lblTN" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="radProjectType" runat="server" Text="radProjectType" />
  <asp:RadioButton ID="radProject" runat="server" Text="radProject" />
  <asp:Label ID="lblCaption" runat="server" />
  <asp:DropDownList ID="ddListProject" runat="server" />
  <asp:DropDownList ID="ddListProjectTypes" runat="server" />
  <asp:Button ID="btnAPOK" runat="server" Text="btnAPOK" />
  <asp:Button ID="btnAPCancel" runat="server" Text="btnAPCancel" />
  <asp:HiddenField ID="HiddenDialog" runat="server" />
  <asp:HiddenField ID="hdnprojectLst" runat="server" />
  <asp:HiddenField ID="hdnType" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
</form>
</body>
</html>
