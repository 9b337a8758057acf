<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.SubmittalsList" %>
<html>
<head runat="server"><title>Submittals</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="submittalsListFindLink" runat="server" href="../Search/SubmittalsSearch.aspx">Find</a>
  <a id="submittalsListReFindLink" runat="server" href="../Search/SubmittalsSearch.aspx?Refined=true">Refind</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintSubmittallist" runat="server" Text="lnkPrintSubmittallist" />
  <asp:GridView ID="GridSubmittalsList" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:Image ID="selectedsubmittal" runat="server" AlternateText="Open" /><asp:HiddenField ID="hdnsubmittalid" runat="server" Value='<%# Eval("submittal_id") %>' /><asp:HiddenField ID="hdnSubmuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="submittal_nr" HeaderText="Submittal" SortExpression="submittal_nr" />
      <asp:BoundField DataField="submittal_type" HeaderText="Type" SortExpression="submittal_type" />
      <asp:BoundField DataField="project_number" HeaderText="Project" SortExpression="project_number" />
      <asp:BoundField DataField="clc_event_description" HeaderText="Description" />
      <asp:BoundField DataField="SubStatus" HeaderText="Status" SortExpression="SubStatus" />
      <asp:BoundField DataField="received_date" HeaderText="Received" SortExpression="received_date" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
