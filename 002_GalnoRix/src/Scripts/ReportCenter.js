// The report centre's client functions (002), referenced by the pages that call them.

// Reports.aspx, Save of the custom report: the name typed and the shared choice go into the hidden
// fields the page reads when it saves (hdnCustomReportName, hdnFlagPublic), then the button posts back.
function SaveCustomReport() {
    document.getElementById('hdnCustomReportName').value = document.getElementById('txtCustomName').value;
    document.getElementById('hdnFlagPublic').value = document.getElementById('chkSharedReport').checked ? '1' : '0';
}

// The message the page registers when the custom report is saved.
function gf_DisplayUpdateAddMessage(message) {
    alert(message);
}

// ReportView.aspx, E-mail: the mail form for the report the window shows, by the session key
// frmEmail.aspx reads as ReportDoc (the window's SessionName, else currentReport, where an invoice
// view keeps its invoice), the report attached as PDF (EmailType 0).
function EmailReport() {
    var name = /[?&]SessionName=([^&]+)/.exec(location.search);
    window.open('frmEmail.aspx?ReportDoc=' + (name ? name[1] : 'currentReport') + '&EmailType=0', 'Email', 'status=0,top=20,left=70,toolbar=0,height=700,scrollbars=1,resizable=1, width=800');
}

// frmEmail.aspx, Send: a mail needs an address in To or CC (the link's own check then stops the post).
function CheckBeforeSend() {
    if (document.getElementById('txtTo').value == '' && document.getElementById('txtCC').value == '') alert('Please enter an email address in To or CC.');
}

// frmEmail.aspx, after the mail went: its window closes.
function CheckAfterSend(win) {
    win.close();
}

// frmEmail.aspx, a ticked or unticked added file: DynamicCheckBoxState lists the unticked ones
// (ids joined by *), which the send leaves out.
function StoreState(id) {
    var state = document.getElementById('DynamicCheckBoxState');
    var ids = state.value ? state.value.split('*').filter(function (x) { return x != id; }) : [];
    if (!document.getElementById(id).checked) ids.push(id);
    state.value = ids.join('*');
}
