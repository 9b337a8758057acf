<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Contact_Transaction" %>
<html>
<head><title>Contact_Transaction</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
<div id="Div_Notes_filter" runat="server"></div>
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="TransFilter_FromDate" runat="server" AutoPostBack="true" />
<asp:Label ID="Label2" runat="server" />
<asp:TextBox ID="TransFilter_ToDate" runat="server" AutoPostBack="true" />
<asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
<asp:Label ID="Label3" runat="server" />
<asp:DropDownList ID="dd_Transaction_projectfilter" runat="server" AutoPostBack="true" />
<asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
<asp:DataGrid ID="grid_Transaction" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="trans_no" />
<asp:BoundColumn DataField="transaction_date" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="project_name" />
<asp:BoundColumn DataField="notes" />
<asp:BoundColumn DataField="PAYMENT" />
<asp:BoundColumn DataField="CREDIT" />
<asp:BoundColumn DataField="Retainer" />
<asp:BoundColumn DataField="REFUND" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmdEdit" runat="server" AlternateText="Edit" /><asp:HiddenField ID="hdntransid" runat="server" Value='<%# Eval("Transaction_id") %>' /><asp:HiddenField ID="hndprojectid" runat="server" Value='<%# Eval("project_id") %>' /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblAcctBalance" runat="server" />
<asp:Label ID="lnkrefundAmount" runat="server" />
<asp:LinkButton ID="lnkrefund" runat="server" Text="lnkrefund" />
<asp:TextBox ID="txtPayment" runat="server" />
<asp:TextBox ID="txtCredit" runat="server" />
<asp:TextBox ID="txtRetainer" runat="server" />
<asp:TextBox ID="txtRefund" runat="server" />
<asp:DropDownList ID="ddlAssignProject" runat="server" />
<asp:Button ID="btnProjectOk" runat="server" Text="btnProjectOk" />
<asp:Button ID="btnProjectCancel" runat="server" Text="btnProjectCancel" />
<asp:HiddenField ID="hdn_project_Id" runat="server" />
<asp:HiddenField ID="hdnCanCreateTran" runat="server" />
<asp:HiddenField ID="hdnrefunmsg" runat="server" />
<asp:HiddenField ID="hdnrefundamount" runat="server" />
<asp:HiddenField ID="hdncontactid" runat="server" />
</form>
</body>
</html>
