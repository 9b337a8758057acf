<%@ Page AutoEventWireup="false" Inherits="GalnoRix.frmEmail" %>
<html>
<head id="Head1" runat="server"><title>Email</title><script type="text/javascript" src="../Scripts/ReportCenter.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
  <asp:LinkButton ID="lnkAttach" runat="server" Text="Attach" />
  <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:LinkButton ID="lnkbtnHelp" runat="server" />
  <asp:Panel ID="Panel1" runat="server">
    <asp:Label ID="lblTo" runat="server" Text="To" /> <asp:TextBox ID="txtTo" runat="server" />
    <asp:Label ID="lblCC" runat="server" Text="CC" /> <asp:TextBox ID="txtCC" runat="server" />
    <asp:Label ID="lblBCC" runat="server" Text="BCC" /> <asp:TextBox ID="txtBCC" runat="server" />
    <asp:Label ID="lblSubject" runat="server" Text="Subject" /> <asp:TextBox ID="txtSubject" runat="server" />
    <asp:Label ID="lblAttachment" runat="server" Text="Attachment" /> <asp:TextBox ID="txtAttachment" runat="server" />
    <asp:Panel ID="pnlUserAttachments" runat="server" Height="20px" />
    <asp:HiddenField ID="AttachmentTempName" runat="server" />
    <asp:HiddenField ID="DynamicCheckBoxState" runat="server" />
    <asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" style="top:0px;height:200px" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" />
    <asp:Button ID="btnSend" runat="server" Text="Send" />
    <asp:HiddenField ID="hdnChangeInMailMsg" runat="server" Value="false" />
    <asp:FileUpload ID="fuFile" runat="server" />
    <asp:Button ID="cmdAddFile" runat="server" Text="Add" />
    <asp:Button ID="cmdCancelFile" runat="server" Text="Cancel" />
    <div id="divProgress" runat="server"></div>
  </asp:Panel>
</form>
</body>
</html>
