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

// --- Shared by the pages ----------------------------------------------------------------------

// The application's root, from this file's own address (pages stand at the root and one folder down).
var gs_AppRoot = document.currentScript ? document.currentScript.src.replace(/Scripts\/ArchiOffice\.js.*$/i, '') : '/';

// The code's message of a saved record or a refusal, as the code words it.
function gf_DisplayUpdateAddMessage(message) {
    alert(message);
}
var AlertProjectNotDelete = function () { gf_DisplayUpdateAddMessage('This project has time/expense slips, payments or invoices and cannot be deleted.'); };
var AlertProjectTeamMemberDelete = function () { gf_DisplayUpdateAddMessage('This team member has time/expense slips on this project and cannot be removed from its team.'); };

// What a user without the right sees in place of the action (the wording of EventDetails' own message).
function ShowSecurityMessage(permission) {
    gf_DisplayUpdateAddMessage("You do not have following security permission '" + permission.trim() + "'. Please contact your System Administrator");
    return false;
}

// Invoice detail: a missing right ('TESec' and the right's name), no transactions or no slips.
function fp_IntializePrompt(kind, permission) {
    if (kind === 'TESec') return ShowSecurityMessage(permission);
    gf_DisplayUpdateAddMessage(kind === 'notransaction' ? 'There are no transactions for this invoice.' : 'There are no time/expense slips for this invoice.');
    return false;
}

// A grid row the user changed: the save writes only rows whose hdnRowChanged holds "RowChanged"
// (the Users pages write their gridUser only when hdngridUserUpdated holds "True" too).
function fpSetRowChangedState(control) {
    var flag = control.closest('tr').querySelector('input[id*="hdnRowChanged"]');
    var updated = document.getElementById('hdn' + control.closest('table[id]').id + 'Updated');
    if (flag) flag.value = 'RowChanged';
    if (updated) updated.value = 'True';
}

// One box of this name ticked in the grid (the default group, contact or team): the others are cleared.
function SelectOnlyOneCheckboxInGrid(id) {
    var box = document.getElementById(id), name = function (id) { return id.replace(/ctl\d+/, '').replace(/_\d+$/, ''); };
    box.closest('table').querySelectorAll('input[type=checkbox]').forEach(function (other) {
        if (other !== box && name(other.id) === name(id)) other.checked = false;
    });
    return true;
}
var fnCheckUnCheck = SelectOnlyOneCheckboxInGrid;

// Posts the page back with the event's source and argument that the code reads (postEventSourceID).
function fp_PostBack(source, argument) {
    __doPostBack(source, argument || '');
    return false;
}

// The Users grids: a click on a user's name or status selects the row (its Select command).
function fp_SelRow(index) {
    var row = document.getElementById('gridUser').rows[index + 1];
    var select = Array.prototype.filter.call(row.querySelectorAll('a'), function (a) { return a.textContent === 'Select'; })[0];
    if (select) select.click();
    return false;
}

// The page the code names, in a window of the code's size and name.
function OpenCustomizedPage(url, name, features) {
    var win = window.open(url, name, features);
    if (win) win.focus();
}

// The page of the frame's link opens in the page that holds the frame.
function fpRedirect(url) {
    window.parent.location.href = url;
}

// A search opened from the report centre: the report's found set has n rows.
function fp_SetRecordCount(count) {
    var label = window.opener && window.opener.document.getElementById('lblRecordCount');
    if (label) label.textContent = count + ' Records found';
    window.close();
}

// A detail window saved or deleted its record: its log grid (Notes, RFI, Drawing, ...) is shown anew.
function refreshPage(log) {
    fp_PostBack(log || '');
}

// --- Lookups ----------------------------------------------------------------------------------

// A text box's lookup: the "text |. id" entries of the Session table the code names (key) that
// begin with the text typed, from Ajax/AOAjax.ashx. Choosing one puts its text in the box and the
// rest (the id) in the hidden field named as the box with "Hidden" for "txt", which the save reads;
// nextId is the box to go to after the choice.
function GetItems(box, evt, key, showAll, unused, nextId) {
    var list = document.getElementById(box.id + '_items');
    var pick = function (moveOn) {
        var chosen = Array.prototype.filter.call(list.options, function (o) { return o.value === box.value; })[0];
        var hidden = document.getElementById(box.id.replace(/txt(?!.*txt)/, 'Hidden'));
        if (hidden) hidden.value = chosen ? chosen.getAttribute('data-id') : '';
        if (chosen && moveOn && nextId && document.getElementById(nextId)) document.getElementById(nextId).focus();
    };
    if (!list) {
        list = document.createElement('datalist');
        list.id = box.id + '_items';
        box.parentNode.insertBefore(list, box.nextSibling);
        box.setAttribute('list', list.id);
        box.addEventListener('input', function () { pick(true); });
    }
    var xhr = new XMLHttpRequest();
    xhr.open('GET', gs_AppRoot + 'Ajax/AOAjax.ashx?action=LOOKUP&sn=' + encodeURIComponent(key) + '&q=' + encodeURIComponent(box.value));
    xhr.onload = function () {
        list.innerHTML = '';
        xhr.responseText.split('\n').forEach(function (entry) {
            if (entry === '') return;
            var at = entry.indexOf('|.'), option = document.createElement('option');
            option.value = (at < 0 ? entry : entry.substring(0, at)).trim();
            option.setAttribute('data-id', at < 0 ? '' : entry.substring(at + 2).trim());
            list.appendChild(option);
        });
        pick(false);
    };
    xhr.send();
}

// --- Deletes and confirmations ----------------------------------------------------------------

// A contact's project (Contact/contact_projects.aspx): the row's project leaves the contact.
function fp_Delete(button) {
    window.event.preventDefault();
    if (confirm('Are you sure you want to remove this project from the contact?'))
        fp_PostBack('delete', button.closest('tr').cells[0].textContent.trim());
}

// A document of the documents grids: its record only ("Link") or the file too ("Both"); the code
// reads the document as hdnDocumentId (id^path).
function BtnCallType(idAndPath) {
    if (!confirm('Are you sure you want to delete this document?')) return;
    document.getElementById('hdnDocumentId').value = idAndPath;
    fp_PostBack(confirm('Delete the file itself too? (Cancel deletes only its link)') ? 'Both' : 'Link');
}

// A document whose record is gone (red): its file is deleted.
function deleteReddocsAlert(path) {
    if (confirm('Are you sure you want to delete this file?')) fp_PostBack('fp_deleteRedDocs', path);
}

// The event's two dialogs: Delete of the calendar (the event, or the whole series of a repeating
// one), and Create slip with more than one team member attending (a slip for every attendee, or
// for one chosen in the slip window).
function ShowConfirmationDialog(createSlip) {
    var choice;
    if (createSlip) choice = confirm('Create a slip for every attendee? (Cancel: for one team member)') ? 'cmdAll' : 'cmdOne';
    else if (confirm('Are you sure you want to delete this event?'))
        choice = document.getElementById('hdnRepeating').value !== '' && confirm('Delete the whole series? (Cancel deletes only this event)') ? 'cmdPnlDeletewholeSeries' : 'cmdPnlDeleteCurrentEvent';
    if (choice) document.getElementById(choice).click();
}

// --- Page actions -----------------------------------------------------------------------------

// The dashboard's to-do "Done" box: the page method fp_CompleteTask marks the event done (its
// argument: event id, project number, name and id), and the row leaves the list.
function CompleteToDo(box, eventId, projectNumber, projectName, projectId) {
    var xhr = new XMLHttpRequest();
    xhr.open('POST', location.pathname + '/fp_CompleteTask', false);
    xhr.setRequestHeader('Content-Type', 'application/json; charset=utf-8');
    xhr.send(JSON.stringify({ args: [eventId, projectNumber, projectName, projectId].join(',') }));
    if (xhr.status !== 200) return false;
    box.closest('tr').remove();
    return true;
}

// A contact of the contact list joins (ticked) or leaves the user's own list.
function ContactActiveInactive(id, contactId) {
    fp_ContactAjax('SAVECONTACTACTIVEINACTIVE', { hiddenContactId: contactId, clc_flag_active: document.getElementById(id).checked, selectedtab: '' });
}

// The time card's print: the page posted back as RUNREPORT makes the week's card of the employee
// shown (Session "ReportDocument_Time Card"), which the report centre's window then shows, as the
// other pages' prints open it.
function displayReport() {
    var form = new FormData(theForm), xhr = new XMLHttpRequest();
    form.set('__EVENTTARGET', 'RUNREPORT');
    form.set('__EVENTARGUMENT', '');
    xhr.open('POST', theForm.action, false);
    xhr.send(new URLSearchParams(form));
    window.open(gs_AppRoot + 'Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=' + encodeURIComponent('ReportDocument_Time Card'), '_Blank', 'status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');
    return false;
}

// The event's project: the page takes the project chosen (DDProjectID's change).
function OnChangeProjectID() {
    fp_PostBack('DDProjectID');
}

// The job-code tree's check box: the code stores the code ticked or cleared (TreeNodeCheckChanged).
function _TreeCheckBoxPostBack() {
    if (window.event.target.type === 'checkbox') fp_PostBack('');
}

// Project team
// The Details tab's employee dialog: OK adds the employee chosen in ddlEmployees (the code reads hdn_EmpId).
function fp_TakeEmployee() {
    document.getElementById('hdn_EmpId').value = document.getElementById('ddlEmployees').value;
}
