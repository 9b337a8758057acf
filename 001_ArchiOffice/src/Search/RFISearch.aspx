<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.RFISearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head runat="server"><title>RFI search</title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlmain" runat="server">
<asp:Panel ID="panelRFISearch" runat="server">
  Project number <asp:TextBox ID="txtproject_number_ft" runat="server" />
  Project name <asp:TextBox ID="txtproject_name_ft" runat="server" />
  Contact <asp:TextBox ID="txtcontact_id_ft" runat="server" />
  <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
  RFI number <asp:TextBox ID="txtrfi_number" runat="server" />
  Description <asp:TextBox ID="txtdescription" runat="server" />
  Received <uc:DateTimeRangeSelector ID="drsdate_received" runat="server" />
  Due <uc:DateTimeRangeSelector ID="drsclc_due_date" runat="server" />
  Returned <uc:DateTimeRangeSelector ID="drsdate_returned" runat="server" />
  Created by <asp:TextBox ID="txtcreated_by_id" runat="server" />
  Modified by <asp:TextBox ID="txtmodified_by_id" runat="server" />
  <asp:Button ID="btnsearch" runat="server" Text="Search" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
