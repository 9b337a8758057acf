// Client functions of the main web application's pages.

// --- Projects ---------------------------------------------------------------------------------

// Asks Project/ProjectAjax.ashx (CheckProjectDuplicate) whether a project number and name may be
// used; undefined leaves one out. Returns the handler's message, "" when both may be used. An
// empty number is refused here: the handler takes an empty number as one it was not asked about.
function CheckProjectDuplicate(pnum, pname) {
    if (pnum !== undefined && pnum.trim() === '') return 'Please enter a Project Number.';
    var xhr = new XMLHttpRequest();
    xhr.open('POST', 'ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate', false);
    xhr.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    xhr.send('pnum=' + encodeURIComponent(pnum) + '&pname=' + encodeURIComponent(pname));
    return xhr.responseText.replace(/\\n/g, '\n');
}

// The Details tab's save (Project/ProjectDetails.aspx): the number and name, where changed, go
// through CheckProjectDuplicate. A changed number asks whether the project's documents folder is
// renamed with it (btnYes) or keeps its name (btnNo); a project's first number names its folder
// without asking. Those buttons pass askFolder false.
function fp_SaveProjectDetails(askFolder) {
    var no = document.getElementById('txtPrjNo'), name = document.getElementById('txtPrjName');
    var msg = CheckProjectDuplicate(no.value !== no.defaultValue || no.value.trim() === '' ? no.value : undefined,
                                    name.value !== name.defaultValue ? name.value : undefined);
    if (msg) { alert(msg); return false; }
    if (askFolder && no.value !== no.defaultValue) {
        var rename = no.defaultValue === '' || confirm('The project number has changed. Rename the project\'s documents folder to the new number too?');
        document.getElementById(rename ? 'btnYes' : 'btnNo').click();
        return false;
    }
    return true;
}

// The duplicate-project button (Project/ProjectDetailView.aspx): the new project's number goes
// through CheckProjectDuplicate, then the code gets it as the postback's argument.
function fp_DuplicateProject() {
    var no = document.getElementById('txtNewProjectNumber').value;
    var msg = CheckProjectDuplicate(no, undefined);
    if (msg) { alert(msg); return false; }
    __doPostBack('lnkCreateDuplicateProject', no);
    return false;
}

