<%@ Control AutoEventWireup="false" Inherits="ArchiOffice.DateTimeRangeSelector" %>
  <asp:DropDownList ID="ddlrange" runat="server">
    <asp:ListItem>-None-</asp:ListItem><asp:ListItem>Custom</asp:ListItem><asp:ListItem>This Week to Date</asp:ListItem><asp:ListItem>This Month to Date</asp:ListItem><asp:ListItem>This Quarter to Date</asp:ListItem><asp:ListItem>This Year to Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem>
  </asp:DropDownList>
  <asp:TextBox ID="txtfromdate" runat="server" />
  <asp:TextBox ID="txttodate" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:TextBox ID="txtPostback" runat="server" />
