<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.NotesSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head runat="server"><title>Note search</title>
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
<asp:Panel ID="panelNotesSearch" runat="server">
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:Label ID="lblProjNm" runat="server" />
  <asp:Label ID="lblProjType" runat="server" />
  <asp:TextBox ID="txtproject_number_ft" runat="server" />
  <asp:TextBox ID="txtproject_name_ft" runat="server" />
  <asp:TextBox ID="txtclc_note_type" runat="server" />
  <asp:Label ID="lblContact" runat="server" />
  <asp:TextBox ID="txtcontact_id_ft" runat="server" />
  <asp:Label ID="lblDesc" runat="server" />
  <asp:TextBox ID="txtnote_comment" runat="server" />
  <asp:Label ID="lblCreatedDate" runat="server" />
  <uc:DateTimeRangeSelector ID="drscreate_date" runat="server" />
  <asp:Label ID="lblModifdate" runat="server" />
  <uc:DateTimeRangeSelector ID="drsmodify_date" runat="server" />
  <asp:Label ID="lblCreatedBy" runat="server" />
  <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
  <asp:CheckBox ID="chkbx_ActiveOnly" runat="server" />
  <asp:Label ID="lblModifBy" runat="server" />
  <asp:TextBox ID="txtmodified_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_ModifiedBy_ActiveOnly" runat="server" />
  <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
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
