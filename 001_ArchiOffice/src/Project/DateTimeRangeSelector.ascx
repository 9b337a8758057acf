<%@ Control AutoEventWireup="false" Inherits="ArchiOffice.DateTimeRangeSelector" %>
  <asp:DropDownList ID="ddlrange" runat="server" />
  <asp:TextBox ID="txtfromdate" runat="server" />
  <asp:TextBox ID="txttodate" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:TextBox ID="txtPostback" runat="server" />
