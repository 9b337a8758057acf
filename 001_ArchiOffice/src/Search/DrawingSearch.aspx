<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.DrawingSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head runat="server"><title>Drawing search</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="Button2" runat="server" Text="Button2" />
<asp:Panel ID="pnlmain" runat="server">
<asp:Panel ID="panelDrawingSearch" runat="server">
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:Label ID="lblProjNm" runat="server" />
  <asp:TextBox ID="txtproject_number_fm" runat="server" />
  <asp:TextBox ID="txtproject_name_fm" runat="server" />
  <asp:Label ID="lblContact" runat="server" />
  <asp:TextBox ID="txtcontact_id_ft" runat="server" />
  <asp:Label ID="lblDateIssued" runat="server" />
  <asp:TextBox ID="txtdate_issued" runat="server" />
  <asp:Label ID="lblStatus" runat="server" />
  <asp:TextBox ID="txtdescription_fm" runat="server" />
  <asp:Label ID="lblDrawNo" runat="server" />
  <asp:TextBox ID="txtdrawing_nr" runat="server" />
  <asp:Label ID="lblLatestRev" runat="server" />
  <asp:TextBox ID="txtlatest_revision" runat="server" />
  <asp:Label ID="lblDrawTitle" runat="server" />
  <asp:TextBox ID="txttitle" runat="server" />
  <asp:Label ID="lblComments" runat="server" />
  <asp:TextBox ID="txtcomments" runat="server" />
  <asp:Label ID="lblCreateDate" runat="server" />
  <asp:Label ID="lblBy" runat="server" />
  <asp:TextBox ID="txtcreate_date" runat="server" />
  <asp:TextBox ID="txtcreated_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_ActiveOnly" runat="server" />
  <asp:Label ID="lblModifDate" runat="server" />
  <asp:Label ID="lblModifBy" runat="server" />
  <asp:TextBox ID="txtmodify_date" runat="server" />
  <asp:TextBox ID="txtmodified_by_id" runat="server" />
  <asp:CheckBox ID="chkbx_ModifiedBy_ActiveOnly" runat="server" />
  <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
  <asp:HiddenField ID="hdncreated_by_id" runat="server" />
  <asp:HiddenField ID="hdntmodified_by_id" runat="server" />
</asp:Panel>
<asp:Panel ID="panel1" runat="server">
  <asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
  <asp:Button ID="btnextend" runat="server" Text="btnextend" />
  <asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
