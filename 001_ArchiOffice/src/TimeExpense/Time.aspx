<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Time1" %>
<html>
<head><title>Time card</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="TimeCard" runat="server">
  <a href="#" onclick="return displayReport();">Print</a><%-- the time card's print: the page's code runs RUNREPORT posted by displayReport --%>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Label ID="Lbl_Emp" runat="server" />
  <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  <asp:Button ID="cmdMe" runat="server" Text="Me" />
  <asp:Label ID="Label17" runat="server" />
  <asp:TextBox ID="txtTEWeek" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdPreviousWeek" runat="server" AlternateText="Previous week" />
  <asp:ImageButton ID="cmdThisWeek" runat="server" AlternateText="This week" />
  <asp:ImageButton ID="cmdNextWeek" runat="server" AlternateText="Next week" />
  <asp:Panel ID="pnlContainer" runat="server"></asp:Panel>
  <div id="Total_Div1" runat="server"></div>
  <asp:Label ID="Label15" runat="server" />
  <div id="Sun_Div1" runat="server"></div>
  <asp:Label ID="lblSunday" runat="server" />
  <asp:Label ID="Sun_Date" runat="server" />
  <div id="Mon_Div1" runat="server"></div>
  <asp:Label ID="lblMonday" runat="server" />
  <asp:Label ID="Mon_Date" runat="server" />
  <div id="Tue_Div1" runat="server"></div>
  <asp:Label ID="lblTuesday" runat="server" />
  <asp:Label ID="Tue_Date" runat="server" />
  <div id="Wed_Div1" runat="server"></div>
  <asp:Label ID="lblWednesday" runat="server" />
  <asp:Label ID="Wed_Date" runat="server" />
  <div id="Thu_Div1" runat="server"></div>
  <asp:Label ID="lblThursday" runat="server" />
  <asp:Label ID="Thu_Date" runat="server" />
  <div id="Fri_Div1" runat="server"></div>
  <asp:Label ID="lblFriday" runat="server" />
  <asp:Label ID="Fri_Date" runat="server" />
  <div id="Sat_Div1" runat="server"></div>
  <asp:Label ID="lblSaturday" runat="server" />
  <asp:Label ID="Sat_Date" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <div id="Total_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal" runat="server" />
  <asp:Label ID="lbl_NonChgTotal" runat="server" />
  <asp:Label ID="lbl_IntTotal" runat="server" />
  <div id="Sun_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_SUN" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_SUN" runat="server" />
  <asp:Label ID="lbl_IntTotal_SUN" runat="server" />
  <div id="Mon_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_MON" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_MON" runat="server" />
  <asp:Label ID="lbl_IntTotal_MON" runat="server" />
  <div id="Tue_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_TUE" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_TUE" runat="server" />
  <asp:Label ID="lbl_IntTotal_TUE" runat="server" />
  <div id="Wed_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_WED" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_WED" runat="server" />
  <asp:Label ID="lbl_IntTotal_WED" runat="server" />
  <div id="Thu_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_THU" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_THU" runat="server" />
  <asp:Label ID="lbl_IntTotal_THU" runat="server" />
  <div id="Fri_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_FRI" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_FRI" runat="server" />
  <asp:Label ID="lbl_IntTotal_FRI" runat="server" />
  <div id="Sat_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_SAT" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_SAT" runat="server" />
  <asp:Label ID="lbl_IntTotal_SAT" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <div id="Total_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_Total" runat="server" />
  <asp:Label ID="Hrs_Req_Total" runat="server" />
  <asp:Label ID="Hrs_Rem_Total" runat="server" />
  <div id="Sun_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_SUN" runat="server" />
  <asp:Label ID="Hrs_Req_SUN" runat="server" />
  <asp:Label ID="Hrs_Rem_SUN" runat="server" />
  <div id="Mon_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_MON" runat="server" />
  <asp:Label ID="Hrs_Req_MON" runat="server" />
  <asp:Label ID="Hrs_Rem_MON" runat="server" />
  <div id="Tue_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_TUE" runat="server" />
  <asp:Label ID="Hrs_Req_TUE" runat="server" />
  <asp:Label ID="Hrs_Rem_TUE" runat="server" />
  <div id="Wed_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_WED" runat="server" />
  <asp:Label ID="Hrs_Req_WED" runat="server" />
  <asp:Label ID="Hrs_Rem_WED" runat="server" />
  <div id="Thu_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_THU" runat="server" />
  <asp:Label ID="Hrs_Req_THU" runat="server" />
  <asp:Label ID="Hrs_Rem_THU" runat="server" />
  <div id="Fri_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_FRI" runat="server" />
  <asp:Label ID="Hrs_Req_FRI" runat="server" />
  <asp:Label ID="Hrs_Rem_FRI" runat="server" />
  <div id="Sat_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_SAT" runat="server" />
  <asp:Label ID="Hrs_Req_SAT" runat="server" />
  <asp:Label ID="Hrs_Rem_SAT" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <div id="Total_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_Total" runat="server" />
  <div id="Sun_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_SUN" runat="server" />
  <div id="Mon_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_MON" runat="server" />
  <div id="Tue_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_TUE" runat="server" />
  <div id="Wed_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_Wed" runat="server" />
  <div id="Thu_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_THU" runat="server" />
  <div id="Fri_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_FRI" runat="server" />
  <div id="Sat_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_SAT" runat="server" />
  <asp:Label ID="lbl_EmpNameAndWeekDay" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Label ID="lblpercentComplete" runat="server" />
  <asp:Label ID="Label23" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:Label ID="Label29" runat="server" />
  <asp:TextBox ID="txtSlipDateheader" runat="server" />
  <asp:TextBox ID="txtProjectHeader" runat="server" onkeyup="fp_SlipLookup(this,event,'project','gridTE_HiddenProjectHeader')" onfocus="fp_SlipLookup(this,event,'project','gridTE_HiddenProjectHeader')" onchange="fp_SlipProjectChanged(['txtPhaseHeader','gridTE_HiddenPhaseHeader','txtJobCodeHeader','gridTE_HiddenJobCodeHeader'])" />
  <asp:TextBox ID="txtPhaseHeader" runat="server" onkeyup="fp_SlipLookup(this,event,'phase','gridTE_HiddenPhaseHeader','gridTE_HiddenProjectHeader')" onfocus="fp_SlipLookup(this,event,'phase','gridTE_HiddenPhaseHeader','gridTE_HiddenProjectHeader')" />
  <asp:TextBox ID="txtJobCodeHeader" runat="server" onkeyup="fp_SlipLookup(this,event,'code','gridTE_HiddenJobCodeHeader','gridTE_HiddenProjectHeader')" onfocus="fp_SlipLookup(this,event,'code','gridTE_HiddenJobCodeHeader','gridTE_HiddenProjectHeader')" />
  <asp:TextBox ID="txtDescriptionHeader" runat="server" />
  <asp:TextBox ID="txttask" runat="server" />
  <asp:CheckBox ID="chkChargeHeader" runat="server" />
  <asp:TextBox ID="txtHoursHeader" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="New" />
  <asp:GridView ID="gridTE" runat="server" AllowPaging="true">
    <Columns>
      <asp:TemplateField><ItemTemplate>
        <asp:HiddenField ID="SlipID" runat="server" />
        <asp:LinkButton ID="lnkDeleteTE" runat="server" Text="Delete" CommandName="fp_DeleteTE" CommandArgument='<%# Eval("time_expense_id") %>' />
      </ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lbltotaltxt" runat="server" />
  <asp:TextBox ID="txttotaltime" runat="server" />
  <asp:HiddenField ID="HiddenContextDayDate" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenProjectHeader" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenPhaseHeader" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenJobCodeHeader" runat="server" />
  <asp:HiddenField ID="Hidden_TEID" runat="server" />
  <asp:HiddenField ID="Hidden_modified_by_id" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenuserID" runat="server" />
  <asp:HiddenField ID="HiddenTE_UpdateType" runat="server" />
  <asp:HiddenField ID="Hidden_Tax1" runat="server" />
  <asp:HiddenField ID="Hidden_Tax2" runat="server" />
  <asp:HiddenField ID="Hiddenusertaskfortask" runat="server" />
  <asp:HiddenField ID="Hiddentask" runat="server" />
  <asp:HiddenField ID="pnumber" runat="server" />
  <asp:HiddenField ID="pname" runat="server" />
  <asp:HiddenField ID="txtTEWeek_HdenValue" runat="server" />
  <asp:HiddenField ID="hdnOldPhaseID" runat="server" />
  <asp:Button ID="cmdOneDay" runat="server" Text="One day" />
  <asp:Panel ID="crInfocontainer" runat="server"></asp:Panel>
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
</form>
</body>
</html>
