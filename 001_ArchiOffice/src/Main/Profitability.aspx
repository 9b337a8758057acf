<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Profitability" %>
<html>
<head><title>Profitability</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="Profitability_Chart" runat="server" Width="400" Height="300">
    <ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas>
  </asp:Chart>
</form>
</body>
</html>
