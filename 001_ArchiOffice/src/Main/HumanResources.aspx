<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.HumanResources" %>
<html>
<head><title>Hours</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="chart_Hrs" runat="server" Width="400" Height="300">
    <ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas>
  </asp:Chart>
</form>
</body>
</html>
