<%@ Page AutoEventWireup="false" Inherits="ArchiOfficeAdmin.frmOtherSettings" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title></title>
    <script type="text/javascript" src="Scripts/Admin.js"></script>
</head>
<body>
    <asp:HyperLink ID="Hyperlink1" runat="server" />
    <asp:Label ID="lblVersion" runat="server" />
    <asp:Label ID="lblCompany" runat="server" />
    <form id="Form1" runat="server">
        <asp:Panel ID="Panel1" runat="server">
            <asp:Label ID="lblCaption" runat="server" Text="Folder Settings" />
            <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        </asp:Panel>
        <asp:Panel ID="pnlOtherSettings" runat="server">
            <asp:Label ID="txtMessage" runat="server" />
            <asp:Panel ID="pnlPrefDocPaths" runat="server">
                <asp:Label ID="lblDocTemplates" runat="server" Text="Document templates folder:" />
                <asp:TextBox ID="txtTemplateLocation" runat="server" />
                <asp:Image ID="cmdBrowseTemplateLocation" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblProjContactDocLoc" runat="server" Text="Project and contact documents folder:" />
                <asp:TextBox ID="txtProjContactLocation" runat="server" />
                <asp:Image ID="cmdBrowseDocLocationPath" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblLegacyInvoicesLoc" runat="server" Text="Legacy invoices folder:" />
                <asp:TextBox ID="txtLegacyInvoicesLoc" runat="server" />
                <asp:Image ID="cmdBrowseLegacyInvoicesLocPath" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblPathTip" runat="server" Text="Enter folders that every ArchiOffice user can reach." /><br />
                <asp:CheckBox ID="chkUpdateProjDocPath" runat="server" Text="Update the paths of existing documents" />
            </asp:Panel>
            <asp:Panel ID="pnlPrefInvPath" runat="server">
                <asp:Label ID="lblInvoicePath" runat="server" Text="Invoices folder:" />
                <asp:TextBox ID="txtPrefInvPath" runat="server" />
                <asp:Image ID="cmdBrowsePrefInvPath" runat="server" AlternateText="Browse" />
            </asp:Panel>
            <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
            <asp:Button ID="cmdSave" runat="server" Text="Save" />
        </asp:Panel>
    </form>
</body>
</html>
