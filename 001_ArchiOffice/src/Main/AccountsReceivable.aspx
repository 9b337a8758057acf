<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.AccountsReceivable" %>
<html>
<head><title>Accounts Receivable</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="AR_Chart" runat="server" Width="400" Height="300">
    <ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas>
  </asp:Chart>
</form>
</body>
</html>
