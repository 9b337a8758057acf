<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.BillingSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head><title>BillingSearch</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:Panel ID="PanelTop" runat="server"></asp:Panel>
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="Button2" runat="server" Text="Button2" />
  <asp:Panel ID="pnlmain" runat="server">
  <asp:Panel ID="panelBillingSearch" runat="server">
  <asp:Label ID="Label10" runat="server" />
  <uc:DateTimeRangeSelector ID="drsinvoice_date" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtinvoice_number" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtinvoice_method" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtclc_days_past_due" runat="server" />
  <asp:CheckBox ID="chkclc_outstanding" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkflag_accounting_export" runat="server" />
  <asp:Label ID="Label24" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtproject_number_ft" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtproject_name_ft" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtproject_leader_id_fm" runat="server" />
  <asp:CheckBox ID="chkbx_Leader_ActiveOnly" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtprinciple_id_fm" runat="server" />
  <asp:CheckBox ID="chkbx_Principal_ActiveOnly" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtoriginator_id_fm" runat="server" />
  <asp:CheckBox ID="chkbx_Originator_ActiveOnly" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtcontact_id_fm" runat="server" />
  <asp:CheckBox ID="chkbx_Contact_ActiveOnly" runat="server" />
  <asp:HiddenField ID="hdnproject_leader_id_fm" runat="server" />
  <asp:HiddenField ID="hdnoriginator_id_fm" runat="server" />
  <asp:HiddenField ID="hdnprinciple_id_fm" runat="server" />
  <asp:HiddenField ID="hdncontact_id_fm" runat="server" />
  </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server"></asp:Panel>
  <asp:Button ID="btnextend" runat="server" Text="btnextend" />
  <asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
  <asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
</form>
</body>
</html>
