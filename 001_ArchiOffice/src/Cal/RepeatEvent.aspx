<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.RepeatEvent" %>
<html>
<head><title>Repeat event</title></head>
<body>
<form id="form1" runat="server">
Every <asp:TextBox ID="txtFrequency" runat="server" /> day(s),
<asp:TextBox ID="txtOccurrences" runat="server" /> occurrences
<asp:Button ID="cmdSave" runat="server" Text="Save" />
<asp:Label ID="lblMessage" runat="server" />
</form>
</body>
</html>
