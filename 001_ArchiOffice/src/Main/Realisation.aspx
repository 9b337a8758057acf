<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Realisation" %>
<html>
<head><title>Realisation</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="Realization_Chart" runat="server" Width="400" Height="300">
    <ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas>
  </asp:Chart>
</form>
</body>
</html>
