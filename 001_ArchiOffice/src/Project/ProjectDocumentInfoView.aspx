<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectDocumentInfoView" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form runat="server">
  <asp:ScriptManager runat="server" /><%-- without one, Mono drops what ScriptManager.RegisterStartupScript registers --%>
  <div id="Links" runat="server"></div>
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txttype" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="lblDocumentPath" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Button ID="btnRotateLeft" runat="server" Text="btnRotateLeft" />
  <asp:Button ID="btnRotateHorizontal" runat="server" Text="btnRotateHorizontal" />
  <asp:Button ID="loadThumbnailBtn" runat="server" Text="loadThumbnailBtn" />
  <asp:Button ID="btnRotateVertical" runat="server" Text="btnRotateVertical" />
  <asp:Button ID="btnRotateRight" runat="server" Text="btnRotateRight" />
  <div id="imageDiv" runat="server"></div>
  <asp:Image ID="imgLoadDoc" runat="server" />
  <asp:Button ID="btnLaunch" runat="server" Text="btnLaunch" />
  <asp:Button ID="donBtn4" runat="server" Text="donBtn4" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" />
  <asp:TextBox ID="txtdate" runat="server" />
  <asp:Label ID="Label22" runat="server" />
  <asp:TextBox ID="txtprojNumber" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:TextBox ID="txtprojName" runat="server" />
  <asp:TextBox ID="txtdocPath" runat="server" />
  <asp:Label ID="Label24" runat="server" />
  <asp:TextBox ID="txtDocName" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:DataGrid ID="grd_Contacts" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_contact_id" />
      <asp:BoundColumn DataField="contact_name" />
      <asp:BoundColumn DataField="company_name" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="Label26" runat="server" />
  <asp:TextBox ID="txtViewBy" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:TextBox ID="txtViewOn" runat="server" />
  <asp:ImageButton ID="ImgType" runat="server" AlternateText="ImgType" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="btnLinkDoc" />
  <asp:Button ID="btnBothDoc" runat="server" Text="btnBothDoc" />
  <asp:HiddenField ID="Hidden_Project_Name" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnCallFrom" runat="server" />
  <asp:HiddenField ID="hdnDocDel" runat="server" />
  <asp:HiddenField ID="hdnopner" runat="server" />
  <asp:HiddenField ID="hdnProject_id" runat="server" />
  <asp:HiddenField ID="hdnIsDocExists" runat="server" />
  <asp:HiddenField ID="hdnDocPath" runat="server" />
</form>
</body>
</html>
