<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Payments" %>
<html>
<head id="Head" runat="server"><title>Payments</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="payments_Chart" runat="server" Width="400" Height="300">
    <ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas>
  </asp:Chart>
</form>
</body>
</html>
