<%@ Page AutoEventWireup="false" Inherits="GalnoRix.Reports" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<html>
<head><title>Report Center</title><script type="text/javascript" src="../Scripts/ReportCenter.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlMain" runat="server">
  <asp:Label ID="Label1" runat="server" Text="Standard Reports" />
  <asp:TreeView ID="tvStandardReports" runat="server" />
  <asp:Label ID="Label2" runat="server" Text="Custom Reports" />
  <asp:DropDownList ID="ddCustomReports" runat="server" AutoPostBack="true">
    <asp:ListItem Value="private">My Reports</asp:ListItem>
    <asp:ListItem Value="public">Public Reports</asp:ListItem>
    <asp:ListItem Value="all">All Reports</asp:ListItem>
  </asp:DropDownList>
  <asp:DataGrid ID="gridCustomReports" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="report_id" Visible="false" />
      <asp:BoundColumn DataField="output_format" Visible="false" />
      <asp:ButtonColumn CommandName="Select" DataTextField="name" />
      <asp:BoundColumn DataField="name" Visible="false" />
      <asp:TemplateColumn />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:BoundColumn DataField="parent_id" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblReportName" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" />
  <asp:Image ID="imgPreview" runat="server" />
  <div id="divDisplayDetails" runat="server"><asp:Label ID="lblDisplayDetails" runat="server" /></div>
  <div id="divSortControls" runat="server">
    <asp:Label ID="lblSortBy" runat="server" />
    <asp:CheckBox ID="chkEmployee" runat="server" /><asp:Label ID="lblEmployee" runat="server" />
    <asp:DropDownList ID="ddEmpRole" runat="server" />
    <asp:CheckBox ID="chkPageBreak" runat="server" />
    <asp:CheckBox ID="chkServiceType" runat="server" /><asp:Label ID="lblServiceType" runat="server" />
    <asp:CheckBox ID="chkProject" runat="server" /><asp:Label ID="lblProject" runat="server" />
    <asp:DropDownList ID="ddProject" runat="server" />
    <asp:CheckBox ID="chkPhase" runat="server" /><asp:Label ID="lblPhase" runat="server" />
    <asp:CheckBox ID="chkJobCode" runat="server" /><asp:Label ID="lblJobCode" runat="server" />
    <asp:CheckBox ID="chkExpenseType" runat="server" /><asp:Label ID="lblExpenseType" runat="server" />
    <asp:Label ID="lblSortddOne" runat="server" />
    <asp:DropDownList ID="firstSortDD" runat="server" />
    <asp:CheckBox ID="chkAddressToUse" runat="server" /><asp:Label ID="lblAddressToUse" runat="server" />
    <asp:GridView ID="gridAddressToUse" runat="server" AutoGenerateColumns="false">
      <Columns>
        <asp:TemplateField>
          <ItemTemplate>
            <asp:CheckBox ID="chked" runat="server" Checked='<%# Eval("SortCheck") %>' />
            <asp:Label ID="lblAddressToUse" runat="server" Text='<%# Eval("SortDesc") %>' />
          </ItemTemplate>
        </asp:TemplateField>
      </Columns>
    </asp:GridView>
    <asp:Label ID="lblDropDownOne" runat="server" />
    <asp:DropDownList ID="ddOne" runat="server" />
    <asp:Label ID="lblDropDownTwo" runat="server" />
    <asp:DropDownList ID="ddTwo" runat="server" />
  </div>
  <div id="divBottom" runat="server">
    <div id="div1" runat="server">
      <asp:Label ID="lblRecordsInclude" runat="server" />
      <asp:Label ID="lblAsOf" runat="server" /><asp:TextBox ID="txtASOFDate" runat="server" />
      <asp:CheckBox ID="chkShowHide" runat="server" /><asp:Label ID="lblShowHide" runat="server" />
      <asp:Label ID="lblProjectStatus" runat="server" /><asp:DropDownList ID="ddProjectStatus" runat="server" />
      <asp:Label ID="lblDateRange" runat="server" />
      <uc:DateTimeRangeSelector ID="drsstart_date_ft" runat="server" />
      <asp:CheckBox ID="chkUseCurrentFoundSet" runat="server" />
      <asp:Button ID="btnSearch" runat="server" Text="Search" />
      <asp:Label ID="lblRecordCount" runat="server" />
    </div>
    <div id="div2" runat="server">
      <asp:Label ID="lblOutputFormat" runat="server" />
      <asp:RadioButton ID="rdbPDF" runat="server" GroupName="OutputFormat" Text="PDF" Checked="true" />
      <asp:RadioButton ID="rdbRTF" runat="server" GroupName="OutputFormat" Text="RTF" />
      <asp:RadioButton ID="rdbExport" runat="server" GroupName="OutputFormat" Text="Export" />
      <asp:RadioButton ID="rdbViewer" runat="server" GroupName="OutputFormat" Text="Viewer" />
      <asp:Button ID="btnSaveReport" runat="server" Text="Save Report" />
      <asp:Button ID="btnRunReport" runat="server" Text="Run Report" />
    </div>
  </div>
  <asp:HiddenField ID="hiddenDescriptionOldValue" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlSaveCustomReport" runat="server">
  <asp:Label ID="lblCustomName" runat="server" />
  <asp:TextBox ID="txtCustomName" runat="server" />
  <asp:CheckBox ID="chkSharedReport" runat="server" />
  <asp:Button ID="btnSaveCustomReport" runat="server" Text="Save" UseSubmitBehavior="false" OnClientClick="SaveCustomReport();" />
  <asp:Button ID="btnCancelCustomReport" runat="server" Text="Cancel" />
</asp:Panel>
<asp:HiddenField ID="hdnCustomReportName" runat="server" />
<asp:HiddenField ID="hdnFlagPublic" runat="server" />
<asp:HiddenField ID="VScrollPos" runat="server" />
<asp:HiddenField ID="hdnRunReport" runat="server" />
<asp:HiddenField ID="hdnSaveModify" runat="server" />
<asp:HiddenField ID="hdnShowChkShared" runat="server" />
<asp:Panel ID="crInfocontainer" runat="server" />
<asp:HiddenField ID="AODateFormat" runat="server" />
</form>
</body>
</html>
