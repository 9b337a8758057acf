<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.TimeAndExpense" %>
<html>
<head id="Head1" runat="server"><title>Time and Expense</title></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlMain" runat="server">
    <asp:Panel ID="pnlTabBox" runat="server">
      <asp:Panel ID="Time" runat="server"><a href="Time.aspx" target="iframeTE">Time</a></asp:Panel>
      <asp:Panel ID="Expense" runat="server"><a href="TEDetail.aspx" target="iframeTE">Expense</a></asp:Panel>
      <asp:Panel ID="TEDetail" runat="server"><a href="TEDetail.aspx" target="iframeTE">Detail</a></asp:Panel>
      <asp:Panel ID="TEFilter" runat="server"><a href="TEFilter.aspx" target="iframeTE">Filter</a></asp:Panel>
    </asp:Panel>
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="My list" OnClientClick="location='TEList.aspx?Page=Time';return false;" />
    <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="location='TimeSearch.aspx?Page=Time';return false;" />
    <asp:LinkButton ID="lnkrefind" runat="server" Text="Refind" OnClientClick="location='TimeSearch.aspx?Page=Time';return false;" />
    <asp:Panel ID="divUpdateGroup" runat="server">
      <asp:LinkButton ID="Linkduplicate" runat="server" Text="Duplicate" />
      <asp:LinkButton ID="lnkdelete" runat="server" Text="Delete" />
    </asp:Panel>
    <asp:Panel ID="panel_details" runat="server">
      <iframe id="iframeTE" name="iframeTE" runat="server" width="100%" height="600"></iframe>
    </asp:Panel>
  </asp:Panel>
  <asp:HiddenField ID="TEID" runat="server" />
  <asp:HiddenField ID="hdnsec" runat="server" />
  <asp:HiddenField ID="pagename" runat="server" />
  <asp:HiddenField ID="hdnloginusrid" runat="server" />
  <asp:HiddenField ID="hdnsource" runat="server" />
  <asp:HiddenField ID="projctnamedisplayFormat" runat="server" />
  <asp:HiddenField ID="hdnFlavour" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
<script type="text/javascript">
  // loads the slip of TEID, else the page named by pagename (TEDetail, Time, TEList, TEFilter), into the frame
  var p = document.getElementById('pagename').value, id = document.getElementById('TEID').value;
  var pages = { Time: 'Time.aspx', TEList: 'TEList.aspx', TEFilter: 'TEFilter.aspx' };
  document.getElementById('iframeTE').src = (!id && pages[p]) || ('TEDetail.aspx' + (id ? '?SlipID=' + id : ''));
</script>
</body>
</html>
