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
