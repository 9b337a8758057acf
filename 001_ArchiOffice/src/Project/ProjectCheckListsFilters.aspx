<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectCheckListsFilters" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblPhase" runat="server" />
  <asp:DropDownList ID="cmbType" runat="server" />
  <asp:DropDownList ID="cmbResp" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="cmbStatus" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkMain" runat="server" Text="lnkMain" />
  <asp:LinkButton ID="lnkSub" runat="server" Text="lnkSub" />
  <asp:LinkButton ID="lnkMoveUp" runat="server" Text="lnkMoveUp" />
  <asp:LinkButton ID="lnkMoveDown" runat="server" Text="lnkMoveDown" />
  <a id="taskLst" runat="server"></a>
  <asp:GridView ID="gridCheckListBottom" runat="server" />
  <asp:Label ID="lblTotBudHrs" runat="server" />
  <asp:Label ID="lblTotActHrs" runat="server" />
  <asp:Label ID="lnkPhaseName" runat="server" />
  <asp:GridView ID="grdTaskType" runat="server" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" />
  <asp:HiddenField ID="hdnSelectedTaskId" runat="server" />
  <asp:HiddenField ID="hdnParentId" runat="server" />
  <asp:HiddenField ID="hdnPhaseId" runat="server" />
  <asp:HiddenField ID="hdnSortOrder" runat="server" />
  <asp:HiddenField ID="hdnNewTaskID" runat="server" />
  <asp:HiddenField ID="hdnPhaseHasChild" runat="server" />
  <asp:HiddenField ID="hdnSubLimit" runat="server" />
  <asp:HiddenField ID="hdnUsedinTE" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
</form>
</body>
</html>
