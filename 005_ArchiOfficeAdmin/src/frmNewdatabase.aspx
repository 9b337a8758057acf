<%@ Page AutoEventWireup="false" Inherits="ArchiOfficeAdmin.frmNewdatabase" %>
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
            <asp:Label ID="lblCaption" runat="server" />
            <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        </asp:Panel>
        <asp:Panel ID="pnlLogin" runat="server">
            <asp:Panel ID="pnlDatabaseName" runat="server">
                <asp:Label ID="lblDBName" runat="server" Text="Database Name:" />
                <asp:TextBox ID="txtDatabaseName" runat="server" /><br />
                <asp:Label ID="lblCompanyName" runat="server" Text="Company Name:" />
                <asp:TextBox ID="txtCompanyName" runat="server" />
            </asp:Panel>
            <asp:Panel ID="pnlSQLServer" runat="server">
                <asp:Label ID="lblServerName" runat="server" Text="SQL Server Name:" />
                <asp:TextBox ID="txtSQLServerName" runat="server" /><br />
                <asp:Label ID="lblSQLUserID" runat="server" Text="User ID:" />
                <asp:TextBox ID="txtSQLUserID" runat="server" /><br />
                <asp:Label ID="lblSQLPassword" runat="server" Text="Password:" />
                <asp:TextBox ID="txtSQLPassword" runat="server" TextMode="Password" /><br />
                <asp:Label ID="lblChooseAuthMethod" runat="server" Text="Authentication:" />
                <asp:RadioButtonList ID="chkAuthenticationMode" runat="server" AutoPostBack="true">
                    <asp:ListItem Value="0" Text="SQL Server Authentication" Selected="True" />
                    <asp:ListItem Value="1" Text="Windows Authentication" />
                </asp:RadioButtonList>
            </asp:Panel>
            <asp:Label ID="lblTips" runat="server" /><br />
            <asp:Label ID="txtMessage" runat="server" />
            <asp:Panel ID="pnlLogFile" runat="server">
                <asp:CheckBox ID="chkLogPath" runat="server" />
                <asp:Label ID="lblLogPath" runat="server" Text="Log file folder:" />
                <asp:TextBox ID="txtLogPath" runat="server" />
                <asp:Image ID="cmdBrowseLogPath" runat="server" AlternateText="Browse" />
                <asp:CheckBox ID="chkMigratePreviousFilterSettings" runat="server" Text="Migrate previous filter settings" />
            </asp:Panel>
            <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
            <asp:Button ID="cmdOK" runat="server" Text="OK" />
        </asp:Panel>
        <asp:Panel ID="pnlReportsLocation" runat="server">
            <asp:Label ID="lblReportsLocation" runat="server" Text="Reports folder:" />
            <asp:TextBox ID="txtReportsLocation" runat="server" />
            <asp:Image ID="cmdBrowseReports" runat="server" AlternateText="Browse" /><br />
            <asp:Label ID="lblInvoicesLocation" runat="server" Text="Invoices folder:" />
            <asp:TextBox ID="txtInvoicesLocation" runat="server" />
            <asp:Image ID="cmdBrowseInvoices" runat="server" AlternateText="Browse" />
        </asp:Panel>
        <asp:Image ID="ImageProgressBars" runat="server" AlternateText="Please wait" Style="display:none" />
    </form>
</body>
</html>
