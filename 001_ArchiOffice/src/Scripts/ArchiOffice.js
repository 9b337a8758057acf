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

// --- Contacts ---------------------------------------------------------------------------------

// Posts the fields to Contact/ContactAjax.ashx?operation=<operation> and returns its answer.
function fp_ContactAjax(operation, fields) {
    var body = [];
    for (var name in fields) body.push(name + '=' + encodeURIComponent(fields[name]));
    var xhr = new XMLHttpRequest();
    xhr.open('POST', 'ContactAjax.ashx?operation=' + operation, false);
    xhr.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    xhr.send(body.join('&'));
    return xhr.responseText;
}

function fp_Value(id) { return document.getElementById(id).value; }

// The contact's name (Contact/ContactEdit.aspx), with its display form made by the firm's format
// (hdnNameFormat); ContactAjax answers the name saved as first|middle|last. The page's save passes
// onlyChanged: a name as it was is not written again.
function fp_SaveContactName(onlyChanged) {
    if (onlyChanged && ['txtFirstName', 'txtMiddleInitial', 'txtLastName'].every(function (id) {
        var box = document.getElementById(id); return box.value === box.defaultValue; })) return;
    var first = fp_Value('txtFirstName'), middle = fp_Value('txtMiddleInitial'), last = fp_Value('txtLastName');
    var display = (fp_Value('hdnNameFormat') || '{firstname} {lastname}').replace('{firstname}', first).replace('{lastname}', last)
        .replace('{first-initial}', first.charAt(0)).replace('{last-initial}', last.charAt(0)).replace('{middle-initial}', middle).trim();
    var saved = fp_ContactAjax('SAVENEWCONTACTNAME', { hiddenContactId: fp_Value('hiddenContactId'), CFN: first, CMI: middle, CLN: last, IsSave: 'true', Clc_Name: display.replace(/^,|,$/, '') });
    if (saved) document.getElementById('lblContactName').textContent = saved.split('|').join(' ');
}

// The Active box: the contact joins or leaves the user's own list.
function fp_SaveContactActive(box) {
    fp_ContactAjax('SAVECONTACTACTIVEINACTIVE', { hiddenContactId: fp_Value('hiddenContactId'), clc_flag_active: box.checked, selectedtab: '' });
}

// The billing, directory, mailing and sync boxes of the address tab shown (hdnTabNumber).
function fp_SaveContactFlag(box) {
    fp_ContactAjax('SAVECONTACTBILLINGCHECKBOX', { hiddenContactId: fp_Value('hiddenContactId'), ObjId: box.id, objFlag: box.checked, selectedtab: 'tb' + fp_Value('hdnTabNumber') });
}

// The address tab shown gets the name typed in txtTabName; the page then shows the tabs anew.
function fp_RenameAddressTab() {
    return fp_ContactAjax('RENAMEADDRESSTAB', { ContactId: fp_Value('hiddenContactId'), adressid: fp_Value('ddTab'), tab_name: fp_Value('txtTabName') }) !== '';
}

// The address tab shown moves one place up.
function fp_MoveAddressTab() {
    var list = document.getElementById('ddTab'), i = list.selectedIndex, tabs = [];
    if (i < 1) return false;
    for (var j = 0; j < list.options.length; j++) {
        var k = j === i - 1 ? i : j === i ? i - 1 : j;
        tabs.push(list.options[k].text, list.options[k].value);
    }
    fp_ContactAjax('SWAPADDRESSTABS', { ContactId: fp_Value('hiddenContactId'), Tabs: tabs.join('#') });
    return true;
}

// A new address tab: ContactAjax offers the address tab names the contact does not use yet.
function fp_AddAddressTab() {
    var left = JSON.parse(fp_ContactAjax('CHECKFORDEFAULTTABNAMES', { ContactId: fp_Value('hiddenContactId') }) || '{}'), names = [];
    for (var i = 0; left[i] !== undefined; i++) names.push(left[i]);
    var name = prompt('Name of the new address tab' + (names.length ? ' (' + names.join(', ') + ')' : ''), names.length ? names[0] : '');
    if (!name) return false;
    document.getElementById('hdnNewTabName').value = name;
    return true;
}

// The address tab shown is deleted unless ContactAjax refuses: the billing address of a contact
// with invoices or payments stays.
function fp_DeleteAddressTab() {
    var answer = JSON.parse(fp_ContactAjax('CANDELETETAB', { ContactId: fp_Value('hiddenContactId'), AddressId: fp_Value('ddTab') }) || '{}');
    if (answer.canDelete !== 'yes') { alert('This address tab is the billing address of a contact with invoices or payments and cannot be deleted.'); return false; }
    return confirm('Delete this address tab and its communications?');
}
