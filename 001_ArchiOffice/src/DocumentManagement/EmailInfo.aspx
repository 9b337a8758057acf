<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.EmailInfo" %>
<html>
<head runat="server"><title>Email</title></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lbltitle" runat="server" />
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:Label ID="lblsent" runat="server" />
  <asp:TextBox ID="txtDate" runat="server" />
  <asp:TextBox ID="txtTime" runat="server" />
  <asp:Label ID="lblType" runat="server" />
  <asp:TextBox ID="txtType" runat="server" />
  <asp:LinkButton ID="lnkProject" runat="server" Text="lnkProject" />
  <asp:TextBox ID="txtprojectnumber" runat="server" />
  <asp:TextBox ID="txtprojectName" runat="server" />
  <asp:Label ID="lblattachments" runat="server" />
  <asp:LinkButton ID="lnkAssignContact" runat="server" Text="lnkAssignContact" />
  <asp:GridView ID="grd_Contacts" runat="server" AutoGenerateColumns="false" DataKeyNames="contact_id">
    <Columns><asp:BoundField DataField="contact_name" /><asp:BoundField DataField="company_name" /><asp:CommandField ShowSelectButton="true" SelectText="Remove" /></Columns>
  </asp:GridView>
  <asp:GridView ID="grid_attachment" runat="server" AutoGenerateColumns="false" DataKeyNames="email_attachment_id">
    <Columns><asp:BoundField DataField="filename_original" /><asp:CommandField ShowSelectButton="true" SelectText="Download" /></Columns>
  </asp:GridView>
  <asp:TextBox ID="txtTo" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtCCC" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtBCC" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtFrom" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtsubject" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtBody" runat="server" TextMode="MultiLine" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="btnLinkDoc" />
  <asp:Button ID="btnBothDoc" runat="server" Text="btnBothDoc" />
  <asp:HiddenField ID="hdnProject_id" runat="server" />
  <asp:HiddenField ID="hdnContact_id" runat="server" />
  <asp:HiddenField ID="hdnEmail_id" runat="server" />
  <asp:HiddenField ID="hdndocpath" runat="server" />
  <asp:HiddenField ID="hdnopner" runat="server" />
</form>
</body>
</html>
