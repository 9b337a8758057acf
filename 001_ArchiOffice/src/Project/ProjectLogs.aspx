<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ProjectLogs" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
  <div id="lblcurrentform" runat="server"></div>
  <asp:Panel ID="pnlNotes" runat="server"></asp:Panel>
  <a href="javascript:window.open('ProjectNotesDetailview.aspx?Page=Project&amp;LogPage=Project&amp;cancel=logsTab^^Notes','newwin')">New note</a>
  <div id="Div_Notes_filter" runat="server"></div>
  <asp:Label ID="lblFrom" runat="server" />
  <asp:TextBox ID="txtLogFrom" runat="server" />
  <asp:Label ID="lblTo" runat="server" />
  <asp:TextBox ID="txtLogTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdCleardates" runat="server" AlternateText="cmdCleardates" />
  <asp:DropDownList ID="ddlCreatedBy" runat="server" />
  <asp:DropDownList ID="ddlLogType" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txt_date_Entry" runat="server" />
  <asp:TextBox ID="txt_Start" runat="server" />
  <asp:TextBox ID="txtType" runat="server" />
  <asp:TextBox ID="txt_Contact_Name" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Button ID="bt_add" runat="server" Text="bt_add" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:DataGrid ID="grid" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
  <Columns>
  <asp:BoundColumn DataField="note_id" HeaderText="Note" />
  <asp:BoundColumn DataField="create_date" HeaderText="Date" SortExpression="create_date" />
  <asp:BoundColumn DataField="create_Time" HeaderText="Time" />
  <asp:BoundColumn DataField="clc_note_type" HeaderText="Type" SortExpression="clc_note_type" />
  <asp:BoundColumn DataField="clc_contact_name" HeaderText="Contact" SortExpression="clc_contact_name" />
  <asp:BoundColumn DataField="note_comment" HeaderText="Description" />
  <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
  <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:Image ID="btnEditNote" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlSubmitals" runat="server"></asp:Panel>
  <a href="javascript:window.open('ProjectSubmittalDetailview.aspx?Page=Project&amp;LogPage=Project&amp;cancel=logsTab^^Submitals&amp;Project_ID=' + document.getElementById('hdnProjectIDForSBMTL').value,'newwin')">New submittal</a>
  <div id="Div_Submittal_filter" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtFilterSubmittalFrom" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtFilterSubmittalTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="imgFilterSubmittalDate" runat="server" AlternateText="imgFilterSubmittalDate" />
  <asp:DropDownList ID="ddlFilterSubmittalType" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlFilterSubmittalStatus" runat="server" AutoPostBack="true" />
  <asp:DataGrid ID="gridsubmitals" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
  <Columns>
  <asp:BoundColumn DataField="submittal_id" HeaderText="Submittal" />
  <asp:BoundColumn DataField="submittal_nr" HeaderText="No." SortExpression="submittal_nr" />
  <asp:BoundColumn DataField="Type" HeaderText="Type" SortExpression="Type" />
  <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
  <asp:BoundColumn DataField="csi_nr" HeaderText="CSI" SortExpression="csi_nr" />
  <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="description" />
  <asp:BoundColumn DataField="status_date" HeaderText="Status date" SortExpression="status_date" />
  <asp:BoundColumn DataField="received_date" HeaderText="Received" SortExpression="received_date" />
  <asp:BoundColumn DataField="date_returned" HeaderText="Returned" SortExpression="date_returned" />
  <asp:BoundColumn DataField="event_date" HeaderText="Due" SortExpression="event_date" />
  <asp:BoundColumn DataField="clc_eventstatus" HeaderText="To-do" />
  <asp:BoundColumn DataField="created_by_id" HeaderText="Created by" />
  <asp:TemplateColumn><ItemTemplate><asp:Image ID="cmd_EditSubmittal" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlDrawing" runat="server"></asp:Panel>
  <a href="javascript:window.open('ProjectDrawingDetailView.aspx?Page=Project&amp;LogPage=Project&amp;cancel=logsTab^^Drawing','newwin')">New drawing</a>
  <div id="Div_Drawing_filter" runat="server"></div>
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtFilterDrawingFrom" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtFilterDrawingTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="imgFilterDrawingDates" runat="server" AlternateText="imgFilterDrawingDates" />
  <asp:DropDownList ID="ddlDrawingStatus" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlDrwingBy" runat="server" AutoPostBack="true" />
  <asp:Label ID="lbldrawingno" runat="server" />
  <asp:Label ID="lbltitle" runat="server" />
  <asp:Label ID="lbllatestrev" runat="server" />
  <asp:Label ID="lblstatus" runat="server" />
  <asp:Label ID="lbldate_issued" runat="server" />
  <asp:TextBox ID="txtdrawing_no" runat="server" />
  <asp:TextBox ID="txttitle" runat="server" />
  <asp:TextBox ID="txtlatestrev" runat="server" />
  <asp:TextBox ID="txtstatus" runat="server" />
  <asp:TextBox ID="txtdate_issued" runat="server" />
  <asp:Button ID="btnAddDrawing" runat="server" Text="btnAddDrawing" />
  <asp:DataGrid ID="gridDrawing" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
  <Columns>
  <asp:BoundColumn DataField="drawing_id" HeaderText="Drawing" />
  <asp:BoundColumn DataField="drawing_nr" HeaderText="No." SortExpression="drawing_nr" />
  <asp:BoundColumn DataField="title" HeaderText="Title" SortExpression="title" />
  <asp:BoundColumn DataField="latest_revision" HeaderText="Latest revision" SortExpression="latest_revision" />
  <asp:BoundColumn DataField="description" HeaderText="Status" SortExpression="description" />
  <asp:BoundColumn DataField="date_issued" HeaderText="Issued" SortExpression="date_issued" />
  <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
  <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdndrawinguserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:Image ID="cmd_EditDrawing" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlRFI" runat="server"></asp:Panel>
  <a href="javascript:window.open('ProjectRFIDetailView.aspx?Page=Project&amp;LogPage=Project&amp;cancel=logsTab^^RFI','newwin')">New RFI</a>
  <div id="Div_RFI_filter" runat="server"></div>
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtFilterRFIFrom" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtFilterRFITo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="imgFilterRfiDate" runat="server" AlternateText="imgFilterRfiDate" />
  <asp:DropDownList ID="ddlRfiStatus" runat="server" AutoPostBack="true" />
  <asp:DataGrid ID="gridRFI" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
  <Columns>
  <asp:BoundColumn DataField="rfi_id" HeaderText="RFI" />
  <asp:BoundColumn DataField="rfi_number" HeaderText="No." SortExpression="rfi_number" />
  <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="description" />
  <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
  <asp:BoundColumn DataField="date_received" HeaderText="Received" SortExpression="date_received" />
  <asp:BoundColumn DataField="clc_due_date" HeaderText="Due" SortExpression="clc_due_date" />
  <asp:BoundColumn DataField="date_returned" HeaderText="Returned" SortExpression="date_returned" />
  <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
  <asp:TemplateColumn HeaderText="Days overdue"><ItemTemplate><asp:Label ID="lblOverdue" runat="server" Text='<%# Eval("Days_Overdue") %>' /></ItemTemplate></asp:TemplateColumn>
  <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdnRFIuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:Image ID="cmd_EditRfi" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
  </Columns>
  </asp:DataGrid>
  <asp:HiddenField ID="hdnPanelToShow" runat="server" />
  <asp:HiddenField ID="HiddenType" runat="server" />
  <asp:HiddenField ID="Hidden_Contact_Name" runat="server" />
  <asp:HiddenField ID="HiddenNoteID" runat="server" />
  <asp:HiddenField ID="HiddenSubmittalID" runat="server" />
  <asp:HiddenField ID="HiddenDrawingID" runat="server" />
  <asp:HiddenField ID="HiddenRFIID" runat="server" />
  <asp:HiddenField ID="Hiddenstatus" runat="server" />
  <asp:HiddenField ID="hdn_Retain_ButtonFont" runat="server" />
  <asp:HiddenField ID="hd1" runat="server" />
  <asp:Button ID="btndopostback" runat="server" Text="btndopostback" />
  <asp:HiddenField ID="hdnNew" runat="server" />
  <asp:HiddenField ID="hdnProjectIDForSBMTL" runat="server" />
</form>
</body>
</html>
