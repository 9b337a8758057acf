<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TimeExpense" %>
<html>
<head><title>Time and Expense</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="chart_time_expense" runat="server" Width="400" Height="300">
    <ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas>
  </asp:Chart>
</form>
</body>
</html>
