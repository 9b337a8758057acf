// Client functions of the main web application's pages.

// jQuery, jQuery UI and its stylesheet (copied beside this file by run/build.sh) for the dialogs
// the pages' code opens; written here so they load before the page's own scripts run.
(function () {
    var dir = document.currentScript.src.replace(/[^\/]*$/, '');
    document.write('<link rel="stylesheet" href="' + dir + 'jquery-ui.css"><script src="' + dir + 'jquery.js"></script><script src="' + dir + 'jquery-ui.js"></script>');
})();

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
// (hdnNameFormat); ContactAjax answers the name saved as first|middle|last. Each postback of the
// page (its form's submit) passes onlyChanged: a name as it was is not written again.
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
        var hidden = document.getElementById(box.getAttribute('data-hidden') || box.id.replace(/txt(?!.*txt)/, 'Hidden'));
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
    xhr.open('GET', gs_AppRoot + 'Ajax/AOAjax.ashx?' + (box.getAttribute('data-lookup') || 'action=LOOKUP&sn=' + encodeURIComponent(key)) + '&q=' + encodeURIComponent(box.value));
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

// Billing and payments

// The invoice dialog's Continue (the project's billing tabs): the dates and the invoice number
// typed go into the hidden fields the code reads.
function fp_ContinueInvoice() {
    [['invoicedateTxt', 'hdninvoicedate'], ['cutofstartdateTxt', 'hdncutofstartdate'], ['cutofenddateTxt', 'hdncutofenddate'], ['txtInvNum', 'hdnCustInvNo']].forEach(function (pair) {
        var box = document.getElementById(pair[0]), hidden = document.getElementById(pair[1]);
        if (box && hidden) hidden.value = box.value;
    });
}

// The question a Continue leaves (sDialog, the code's return of the invoice check): slips that
// are incomplete (4), unapproved (5) or on hold (6) are left off the invoice when the user agrees
// (hdnPermitted), and Continue runs again; no invoice template (7) is only told.
window.addEventListener('load', function () {
    if (typeof sDialog === 'undefined' || !document.getElementById('btnContinue')) return;
    if (sDialog === 7) { alert('No invoice template is chosen for this project: choose its invoice format on the Options tab first.'); return; }
    var slips = { 4: 'incomplete', 5: 'not approved', 6: 'on hold' }[sDialog];
    if (slips && confirm('Some time/expense slips of this period are ' + slips + '. Create the invoice without them?')) {
        document.getElementById('hdnPermitted').value = 'True';
        document.getElementById('btnContinue').click();
    }
});

// The code's message (Alert.Show defines its own where it is called).
function ShowMessage(message) {
    gf_DisplayUpdateAddMessage(message);
}

// The billing Projects list's Generate: each row's hdnSltd tells whether its box is ticked.
function fp_SetSelectedRows() {
    document.querySelectorAll('input[name$="$hdnSltd"]').forEach(function (hidden) {
        var box = hidden.closest('tr').querySelector('input[name$="$chkSelect"]');
        hidden.value = box && box.checked ? 'true' : 'false';
    });
}

// The project's Invoices tab's preview: the invoice number of the row ticked (hdnSelInvId).
function fp_SetSelectedInvoice() {
    var box = document.querySelector('#projectinvoicesGrd input[type=checkbox]:checked');
    document.getElementById('hdnSelInvId').value = box ? box.closest('tr').cells[2].textContent.trim() : '';
}

// The invoice list's select image: its row is shown as the one chosen.
function SelectRow() {
    var row = window.event.target.closest('tr');
    row.closest('table').querySelectorAll('tr').forEach(function (other) { other.style.fontWeight = other === row ? 'bold' : ''; });
}

// The transaction window's frames (invoices, projects): before a frame posts its Select, it takes
// the window's amount (less what is applied already), type, date, notes and credit account; a
// retainer received goes to the retainer unless the window says otherwise.
function fp_TakeTransaction() {
    var main = window.parent.document, field = function (id) { return main.getElementById(id); };
    if (!field('amountTxt')) return;
    var set = function (id, value) { document.getElementById(id).value = value; };
    var type = main.querySelector('input[name="transType"]:checked'), amount = fp_Amount(field('amountTxt').value);
    set('_transAmount', amount);
    set('_transAmountApply', amount - fp_Amount(fp_Value('_transAppliedAmount')));
    set('_transType', type ? type.value : '');
    set('_transDate', field('transDate').value);
    set('_transNotes', field('notesTxt').value);
    if (type && type.value === 'retainerRdo') set('_paymentToRetainer', field('_paymentToRetainer').value || '1');
    var account = main.querySelector('input[name="creditaccountlst"]:checked');
    if (account) { set('_transCreditCode', account.value); set('_transCreditName', main.querySelector('label[for="' + account.id + '"]').textContent); }
}

// A frame shown: the window's amount remaining (hiddenamountremain, which Done saves) is the amount
// not applied yet.
function fp_ShowTransactionBalance() {
    var main = window.parent.document;
    if (!main.getElementById('amountTxt')) return;
    var left = fp_Amount(main.getElementById('amountTxt').value) - fp_Amount(fp_Value('_transAppliedAmount'));
    ['amountremaingTxt', 'amounttoapplyTxt', 'hiddenamountremain'].forEach(function (id) { main.getElementById(id).value = left; });
}

function fp_Amount(text) {
    return parseFloat(String(text).replace(/[^0-9.\-]/g, '')) || 0;
}

// The transaction saved (or deleted): its window closes and the page that opened it shows anew.
function closeMe() {
    if (window.opener && !window.opener.closed) window.opener.location.replace(window.opener.location.href);
    window.close();
}

// The project's billing tabs (Invoices, Summary, Budgets, Transactions): the project's draft invoice
// is finalized, or deleted when the user agrees.
function fp_FinalizeDraft() {
    return fp_PostBack('fp_FinalizeDraft');
}
function fp_deleteDraft() {
    if (confirm('Are you sure you want to delete the draft invoice?')) fp_PostBack('fp_deleteDraft');
    return false;
}

// The transaction window's Delete: asked first; a user without the right (hdnDelTran 0) is told so.
function fp_DeleteTransaction() {
    if (fp_Value('hdnDelTran') === '0') return ShowSecurityMessage('Delete Transaction');
    if (confirm('Are you sure you want to delete this transaction?')) fp_PostBack('Delete');
    return false;
}

// A dialog the code opens: its message by the field given, or the page's element of that id.
function lf_showDialog(target, message) {
    if (message) return gf_DisplayUpdateAddMessage(message);
    $('#' + target).dialog({ modal: true });
}

// The Transactions tab's refund: the amount typed in txtRefundApply (the whole credit at first) is
// refunded to the client (hdnAmountToApply).
function fp_refund() {
    document.getElementById('hdnAmountToApply').value = fp_Value('txtRefundApply');
    return fp_PostBack('fp_refund');
}

// The Invoices tab's E-mail: the invoices ticked are sent to their clients' billing e-mail.
function sendEmails() {
    return fp_PostBack('sendEmails');
}

// Contacts, users, workgroups, lists

// The Users pages' add-user dialog: its Done posts name^initials^login^password (hdnUserDetails).
function fp_SetUserDetails() {
    document.getElementById('hdnUserDetails').value = ['txtUserName', 'txtInital', 'txtLoginName', 'txtPassword'].map(fp_Value).join('^');
    return true;
}

// The online-user dialog's Save: the code reads e-mail^first name^last name^user type (hdnUserDetailsOnline).
function fp_MakeOnlineUser() {
    document.getElementById('hdnUserDetailsOnline').value = ['txtEmail', 'txtFirstName', 'txtLastName', 'ddUserType'].map(fp_Value).join('^');
    return fp_PostBack('MakeOnlineUser');
}

// A phone number typed in a communication box takes the firm's format (phone_format, one # a
// digit) unless the firm uses none (phone_format_flag 1); other text stays as typed.
function showformat(box, isFooter) {
    var format = fp_Value('phone_format'), digits = box.value.replace(/\D/g, ''), i = 0;
    if (fp_Value('phone_format_flag') === '1' || !format || /[^\d\s().+\-]/.test(box.value)
        || digits.length !== (format.match(/#/g) || []).length) return;
    box.value = format.replace(/#/g, function () { return digits.charAt(i++); });
}

// The event (Contact/Contact_Event.aspx) needs its date, start, hours and type: the empty boxes
// are marked until clicked (changeColor) and named in the message, once the page is there.
function validation() {
    if (document.readyState === 'loading') return document.addEventListener('DOMContentLoaded', validation);
    var names = { date_Entry: 'Date', txt_Start: 'Start', txt_hrs: 'Hours', txt_Type: 'Type' }, empty = [];
    for (var id in names) {
        var box = document.getElementById(id);
        if (box.value.trim() === '') { box.style.backgroundColor = '#ffcccc'; empty.push(names[id]); }
    }
    if (empty.length) alert('Please enter: ' + empty.join(', ') + '.');
}
function changeColor(box) {
    box.style.backgroundColor = '';
}

// The contact's pictures (Contact/Contact_Miscellaneous.aspx): a row's picture is changed to the
// file chosen (the chooser opens when none is), or deleted.
function ChangePhoto(row) {
    var file = document.getElementById('fileUploaddocument');
    if (file.value) return fp_PostBack('ChangePic', String(row));
    file.onchange = function () { fp_PostBack('ChangePic', String(row)); };
    file.click();
}
function DeletePhoto(row) {
    if (confirm('Are you sure you want to delete this picture?')) fp_PostBack('DeletePic', String(row));
}

// The contact list assigned its contact to a log or e-mail: that record opens again with it.
function _openAssignedWindows(url, width, height) {
    var win = window.open(url.trim(), '_blank', 'width=' + width + ',height=' + height + ',scrollbars=1,resizable=1');
    if (win) win.focus(); else location.href = url.trim();
}

// A list's count under its grid (an empty grid shows none: at the form's end): the total the code gives, or, given 0, the count or query that
// the page left in hdnShowTotalRecordsSQL (a query is counted by ContactAjax's SHOWTOTALRECORDS, from the copy the page kept in the session).
function gf_SetGridTotalRecords(gridId, total, pageSize) {
    var grid = document.getElementById(gridId), sql = document.getElementById('hdnShowTotalRecordsSQL');
    if (!total && sql && sql.value) {
        total = decodeURIComponent(sql.value.replace(/\+/g, ' '));
        if (isNaN(total)) {
            var xhr = new XMLHttpRequest();
            xhr.open('GET', gs_AppRoot + 'Contact/ContactAjax.ashx?operation=SHOWTOTALRECORDS', false);
            xhr.send();
            total = xhr.responseText;
        }
    }
    var label = document.getElementById(gridId + '_total') || document.createElement('div');
    label.id = gridId + '_total';
    if (grid) grid.parentNode.insertBefore(label, grid.nextSibling); else document.forms[0].appendChild(label);
    label.textContent = 'Total records: ' + (Number(total) || 0);
}

// A document to be made from a template the code could not find: on disk, or in the database.
function fp_showAlertIfNodocExists(kind) {
    alert(kind === 'NotPhysical' ? 'The template file does not exist on disk.' : 'The template is not in the database.');
}

// The new document's folder is chosen again in the project's structure (the root takes none).
function reOpenDocStructureDialog() {
    document.getElementById('tvProjectStructure').scrollIntoView();
}

// The templates page (Preference/DocumentsTemplate.aspx): the new folder's name (hdnNewFolder),
// the node clicked (hdnSelnode), marked again after a save (ApplyCssSelectNode).
function fp_NewTemplateFolder() {
    var name = prompt('Name of the new folder', '');
    if (!name) return false;
    document.getElementById('hdnNewFolder').value = name;
    return true;
}
function fp_SelTemplateNode(evt) {
    var link = evt.target.closest('a[id]');
    if (link) document.getElementById('hdnSelnode').value = link.id;
}
function ApplyCssSelectNode(id) {
    var node = id && document.getElementById(id);
    if (node) node.style.fontWeight = 'bold';
}

// The dashboard's chart heading clicked: its filters are the ones Save Filters stores (hdn_charId)
// and the chart they are saved for (hdnFilters_<chart> True).
function fp_ChartFilters(chartId, chart) {
    document.getElementById('hdn_charId').value = chartId;
    document.querySelectorAll('input[id^="hdnFilters_"]').forEach(function (field) {
        field.value = field.id === 'hdnFilters_' + chart ? 'True' : '';
    });
    document.getElementById('crInfocontainer').scrollIntoView();
}

// Time and expense, calendar, project tabs

// A box of the slip pages looks up, through GetItems, the employees, projects, or one project's
// phases or codes (the project whose id the field projectId holds) whose name begins with the
// text typed (AOAjax TABLELOOKUP); the one chosen puts its id in the field hiddenId the save reads.
var gs_SlipLookups = { employee: ['user_table', 'clc_user_name', 'user_id'], project: ['project', 'project_name', 'project_id'],
    phase: ['project_phase', 'phase_name', 'project_phase_id'], code: ['project_job_code', 'job_code_name', 'project_job_code_id'] };
function fp_SlipLookup(box, evt, kind, hiddenId, projectId) {
    var t = gs_SlipLookups[kind], project = projectId ? '&projectId=' + encodeURIComponent(fp_Value(projectId)) : '';
    box.setAttribute('data-hidden', hiddenId);
    box.setAttribute('data-lookup', 'action=TABLELOOKUP&tableName=' + t[0] + '&textFld=' + t[1] + '&valueFld=' + t[2] + project);
    GetItems(box, evt, '', false);
}

// Another project chosen: its phase and code boxes (and their ids) are cleared.
function fp_SlipProjectChanged(ids) {
    ids.forEach(function (id) { document.getElementById(id).value = ''; });
}

// The slip's tax (TEDetail): the project's tax method and rates for the code chosen (AOAjax
// RATETAX SlipTaxDetail) go to the tax boxes shown and the hidden fields the save reads.
function fp_SlipTax() {
    var code = fp_Value('HiddenJobCodeName'), xhr = new XMLHttpRequest();
    xhr.open('GET', gs_AppRoot + 'Ajax/AOAjax.ashx?action=RATETAX&RateType=SlipTaxDetail&userID=' + (fp_Value('HiddenEmpName') || '00000000-0000-0000-0000-000000000000')
        + '&isTime=' + document.getElementById('optTime').checked + (code ? '&job_code_id=' + code : '&ProjetID=' + fp_Value('HiddenProjectName')), false);
    xhr.send();
    var te = JSON.parse(xhr.responseText || '{}');
    document.getElementById('hdntax_method').value = te.tax_method || '';
    [['hdntax_rate1', 'txtapplyPST', 'chkapplyPST', 'hdnchkPST', te.tax1, te.flag_tax1], ['hdntax_rate2', 'txtapplyGST', 'chkapplyGST', 'hdnchkGST', te.tax2, te.flag_tax2]].forEach(function (f) {
        document.getElementById(f[0]).value = document.getElementById(f[1]).value = Math.round((f[4] || 0) * 10000) / 100;
        document.getElementById(f[2]).checked = f[5] === 1;
        fp_SlipTaxFlag(f[2], f[3]);
    });
}

// A tax box ticked or cleared: its hidden field tells the save whether the tax applies.
function fp_SlipTaxFlag(boxId, hiddenId) {
    document.getElementById(hiddenId).value = document.getElementById(boxId).checked ? 'CHECKED' : '';
}

// The T&E list: the slips ticked (their ids, comma separated) for Delete, Duplicate and the updates.
function fp_SelectSlips() {
    var ids = [];
    document.querySelectorAll('#gridTE input[id*="chkSelect"]').forEach(function (box) {
        if (box.checked) ids.push(box.closest('tr').querySelector('input[id*="hiddenTEid"]').value);
    });
    document.getElementById('teselectedid').value = ids.join(',');
}

// The event window shows an event as saved: nothing on it is changed yet (hdnBufferState 0).
function Save() {
    document.getElementById('hdnBufferState').value = '0';
}

// The General tab's contacts: Move swaps two contacts' places. The first Move marks its row
// (hdnContactSortOrderFirst: sort order^id) and posts nothing; the second posts the swap.
function fp_MoveContact(link) {
    var first = document.getElementById('hdnContactSortOrderFirst'), row = link.closest('tr');
    if (first.value !== '') return true;
    first.value = row.cells[2].textContent.trim() + '^' + row.cells[0].textContent.trim();
    row.style.fontWeight = 'bold';
    return false;
}

// The General tab's milestone Add: the milestone chosen in the list, or the name typed instead.
function fp_AddMilestone() {
    var list = document.getElementById('ddlMilestones'), chosen = list.options[list.selectedIndex];
    document.getElementById('hdntxtMilestoneName').value = fp_Value('txtMilestones').trim();
    document.getElementById('hdnddlMilestoneName').value = chosen ? chosen.text : '';
    document.getElementById('hdnMilestoneId').value = chosen ? chosen.value : '';
    return true;
}

// A milestone's status box: a click turns Pending into Achieved and back; the row's Update saves it.
function Eventstatus(id) {
    var box = document.getElementById(id);
    box.value = box.value === 'Achieved' ? 'Pending' : 'Achieved';
    return false;
}

// A record's window (an award, a publication) of the size given; no id opens a new one.
function _Open_Popup_Window(url, id, width, height) {
    OpenCustomizedPage(url + (id ? '?id=' + encodeURIComponent(id) : ''), '_blank', 'width=' + width + ',height=' + height + ',scrollbars=1,resizable=1');
    return false;
}

// A window saved or deleted its record: the page that opened it (or holds its frame) posts back
// as source, which shows its records anew (or, no source given, opens again), and the window closes.
function _RefreshParent(source) {
    var opener = window.opener && !window.opener.closed ? window.opener : window.parent;
    if (source) opener.__doPostBack(source, ''); else opener.location.href = opener.location.href;
    if (window.opener) window.close();
}

// The Documents tab's new folder (cmdAddRoot, cmdAddChild): its name, asked here, in hdnNewFolder.
function fp_NewFolder() {
    var name = prompt('Name of the new folder', '');
    if (!name || !name.trim()) return false;
    document.getElementById('hdnNewFolder').value = name.trim();
    return true;
}

// The Documents tab's upload window: NewContactDocument for the project's documents folder and its
// templates folder (hdnDocPath, "folder^templates"); when it closes the tab shows its documents anew.
function fp_UploadDocument() {
    OpenCustomizedPage(gs_AppRoot + 'DocumentManagement/NewContactDocument.aspx?Page=Project&pass_id=' + encodeURIComponent(fp_Value('hdnDocPath')), 'NewDocument', 'width=920,height=640,scrollbars=1,resizable=1');
    return false;
}
function refreshWindowFromChild() {
    fp_PostBack('tvDocuments_SelectedNodeChanged');
}

// The budgets' phase grid: a budget typed in a phase's box goes to the row's hidden field the save reads.
function fp_SetBudget(box, name) {
    box.parentNode.querySelector(':scope > input[name$="$' + name + '"]').value = box.value;
}

// A time box (the Logs tab's start time): empty or a time of day such as 9:30 AM or 14:05 may be
// saved; another text is refused with a message.
function IsValidTime(id) {
    var value = fp_Value(id).trim();
    if (value === '' || /^([01]?\d|2[0-3]):[0-5]\d(:[0-5]\d)?( ?[AaPp][Mm])?$/.test(value)) return true;
    alert('Please enter a valid time, e.g. 09:30 AM.');
    return false;
}

// The Phases tab's sub-phase: a phase with slips (or tasks and budget) asks first; yes adds the
// sub-phase (cmdAddChild, which moves them to it). An invoiced phase only tells why it cannot.
function checkAddSub(message) {
    if (confirm(message)) document.getElementById('cmdAddChild').click();
}
function checkIfNodehasInvoice(message) {
    gf_DisplayUpdateAddMessage(message);
}

// The General tab's photo: one of that name was there already, so it was saved under another name.
function PhotoExists(message) {
    gf_DisplayUpdateAddMessage(message);
}

// The Tasks tab's new task (0) or sub-task (1): tasks go only on a phase without sub-phases, of a
// type chosen; a sub-task under the task selected.
function fp_ValidateNewTask(sub) {
    var msg = fp_Value('hdnPhaseHasChild') === 'True' ? 'Tasks can be added only to a phase without sub-phases.'
        : fp_Value('cmbType') === '' ? 'Please select a task type.'
        : sub === '1' && fp_Value('hdnSelectedTaskId') === '' ? 'Please select the task to add a sub-task to.' : '';
    if (msg) gf_DisplayUpdateAddMessage(msg);
    return msg === '';
}

// A submittal's status changed by a user without the right: the change is refused.
function SecurityStatus() {
    return ShowSecurityMessage('Change Submittal Status');
}

// The Documents tab: a document's title opens (downloads) its file, the path in hdnStoreDocPath.
function fp_OpenDocument(title) {
    document.getElementById('hdnStoreDocPath').value = title.closest('tr').cells[1].textContent.trim();
    fp_PostBack('OpenDoc');
}

// A dialog's OK: what is chosen or typed in it goes to the hidden field the code reads (the employee
// or team the Details tab adds, the project folder the Documents tab sets).
function fp_CopyChoice(fromId, toId) {
    document.getElementById(toId).value = fp_Value(fromId);
    return true;
}

// Assigning contacts from a log
// A log window's btnContactSearch saves the log (fp_AssignContacts() posted), whose page then calls
// fp_AssignContacts(): the contact list opens in assign mode for the note, submittal, drawing or RFI
// of the address, or the one whose id the page passes (a new one's, which the address lacks); the
// contact assigned there opens it again (_openAssignedWindows).
function fp_AssignContacts(id) {
    var right = document.querySelector('input[id^="hdnAssign"][id$="Contact"]');
    if (right && right.value === 'false') return ShowSecurityMessage('Assign Contacts');
    var pages = { noteid: 'ProjectNotesDetailView.aspx', submittalid: 'ProjectSubmittalDetailView.aspx', drawingid: 'ProjectDrawingDetailView.aspx', rfi_id: 'ProjectRFIDetailView.aspx' };
    var pairs = location.search.slice(1).split('&'), here = location.pathname.split('/').pop().toLowerCase();
    for (var key in pages) if (id && pages[key].toLowerCase() === here) pairs = [key + '=' + id];
    pairs.forEach(function (pair) {
        var kv = pair.split('='), page = pages[kv[0].toLowerCase()];
        if (page && kv[1]) top.location.href = '../Contact/ContactList.aspx?AssignContact=y&LogID=' + kv[1] + '&PName=' + page;
    });
}

// Document upload

// The new-document window (DocumentManagement/NewContactDocument.aspx): the part the user works
// in (hdnDocType: a quick document, one of all documents, or an attachment, AttachTab).
function fp_SetDocType(kind) {
    document.getElementById('hdnDocType').value = kind;
}
// A file chosen goes to the project's (or contact's) _Temp folder as the attach type ticked
// (the post Attach_Document), which then shows its name and title.
function fp_AttachDocument() {
    fp_SetDocType('AttachTab');
    fp_PostBack('Attach_Document');
}
// A radio list's choice goes to the hidden field the code reads (Today 0 or the file's date 1: hdnDateoption).
function fp_RadioChoice(evt, hiddenId) {
    if (evt.target.type === 'radio') document.getElementById(hiddenId).value = evt.target.value;
}
// A folder clicked in the project's structure: its path (the project's documents folder, hdnDocPath,
// and the folders' names below it), each "\" written "*|*" and the rest URL-encoded, in hdnNodePath.
function fp_DocNodePath(evt) {
    var tree = evt.currentTarget, link = evt.target.closest('a[id$="_txt"]'), names = [];
    if (!link) return;
    var path = link.id.slice(tree.id.length + 1, -4).split('_');
    for (var i = 2; i <= path.length; i++) names.push(document.getElementById(tree.id + '_' + path.slice(0, i).join('_') + '_txt').textContent);
    var folder = names.length ? fp_Value('hdnDocPath').replace(/[\\\/]+$/, '') + '\\' + names.join('\\') : '';
    document.getElementById('hdnNodePath').value = folder ? folder.split('\\').map(encodeURIComponent).join('*|*') : '';
}
// Save: the path typed in the path box is the file or folder a link or a folder attach type takes
// (hdnAttachmentDocPath). A project's document goes to the folder chosen in its structure (btn_create);
// without a project, to the contact's folder (Save_Attach_Document, or CreateContactDoc for a template).
function fp_SaveDocument() {
    document.getElementById('hdnAttachmentDocPath').value = fp_Value('txt_pathdesc');
    if (fp_Value('Hidden_Project_Name').replace('|.', '') === '') {
        document.getElementById('hdnCallFrom').value = 'Contact Document';
        return fp_PostBack(fp_Value('hdnDocType') === 'AttachTab' ? 'Save_Attach_Document' : 'CreateContactDoc');
    }
    if (fp_Value('hdnNodePath') === '') {
        reOpenDocStructureDialog();
        return false;
    }
    return true;
}
// The document saved (none: no path): as the code ends a contact's new document, the window closes
// and the page that opened it shows its documents anew, where the saved one's title opens it.
function gf_LaunchDoc(path) {
    if (!path) return;
    window.close();
    try { window.opener.refreshWindowFromChild(); } catch (e) { }
}

// Time and expense slip rates
// The time slip's rates (TEDetail), from AOAjax RATETAX, when its employee, project or code is
// chosen: the rate is the code's bill rate (JobCode; none: 0 or -1), else the employee's member rate
// on the project (Project, with his role), else, once a code is chosen, his cost rate (UserCost), as
// the time card rates a slip; a new employee (employeeChanged) also brings his cost rate. An expense
// slip keeps its rates.
function fp_SlipRate(employeeChanged) {
    var user = fp_Value('HiddenEmpName'), project = fp_Value('HiddenProjectName'), code = fp_Value('HiddenJobCodeName');
    if (!user || !document.getElementById('optTime').checked) return;
    var ask = fp_SlipRateTax;
    var cost = Number(ask('UserCost').costrate) || 0, member = project ? ask('Project&ProjetID=' + project) : {};
    var rate = code ? Number(ask('JobCode&job_code_id=' + code).billRate) : 0;
    if (member.ratetype) {
        var role = Array.prototype.filter.call(document.getElementById('ddRole').options, function (o) { return member.role ? o.text === member.role : o.value === member.roleid; })[0];
        if (role) role.selected = true;
        document.getElementById('hdnempRate').value = member.billRate;
    }
    rate = rate > 0 ? rate : Number(member.billRate) || (code ? cost : 0);
    if (rate) document.getElementById('txtRate').value = rate.toFixed(3);
    if (employeeChanged) {
        document.getElementById('hiddeniscostrate').value = cost;
        document.getElementById('txtusercostrate').value = cost.toFixed(3);
    }
}

// Project tasks
// The task window (Project/ProjectCheckListTaskview.aspx): a click on the status moves it on to the
// next one; Done stores it (hdnStatus, hdnlabelChgd telling that it changed).
function fp_ChangeTaskStatus(label) {
    var statuses = ['Pending', 'Completed', 'Not Applicable'];
    label.textContent = statuses[(statuses.indexOf(label.textContent) + 1) % statuses.length];
    document.getElementById('hdnStatus').value = label.textContent;
    document.getElementById('hdnlabelChgd').value = 'true';
}
// The Tasks tab's list (Project/ProjectCheckListsFilters.aspx): a click on a task's row selects it for
// a new sub-task and Move up / down: hdnSelectedTaskId, hdnParentId (the task it stands under) and
// hdnSortOrder (its place, which its start box carries).
function fp_SelectTask(evt) {
    var row = evt.target.closest('tr'), id = row && row.querySelector('input[id*="hdntaskid"]');
    if (!id) return;
    var parent = row.parentNode.closest('tr');
    document.getElementById('hdnSelectedTaskId').value = id.value;
    document.getElementById('hdnParentId').value = parent ? parent.querySelector('input[id*="hdntaskid"]').value : '';
    document.getElementById('hdnSortOrder').value = row.querySelector('input[data-sort]').getAttribute('data-sort');
}

// Event hours
// The event window (Cal/EventDetails.aspx): a start or end time changed gives txtHrs the hours
// between them (an end before the start falls on the next day, as the save stores it); All day
// gives 12:00 AM to 12:00 AM, 24 hours, with the times read-only, as the page shows such an event.
function fp_EventHours() {
    var start = document.getElementById('txtStartTime'), end = document.getElementById('txtEndTime');
    var allDay = document.getElementById('ChkAllDay').checked;
    var minutes = function (text) {
        var m = /^(\d{1,2}):([0-5]\d)(:[0-5]\d)? ?([AaPp])?[Mm]?$/.exec(text.trim());
        return m ? (m[4] ? m[1] % 12 + (/p/i.test(m[4]) ? 12 : 0) : +m[1]) * 60 + +m[2] : NaN;
    };
    if (allDay) start.value = end.value = '12:00 AM';
    start.readOnly = end.readOnly = allDay;
    var diff = allDay ? 1440 : (minutes(end.value) - minutes(start.value) + 1440) % 1440;
    if (!isNaN(diff)) document.getElementById('txtHrs').value = Math.round(diff / 0.6) / 100;
}

// Time and expense slip: the expense code's defaults and the phase's hours
// AOAjax RATETAX's answer of the rate type given (with its query) for the slip's employee.
function fp_SlipRateTax(rateType) {
    var xhr = new XMLHttpRequest();
    xhr.open('GET', gs_AppRoot + 'Ajax/AOAjax.ashx?action=RATETAX&userID=' + (fp_Value('HiddenEmpName') || '00000000-0000-0000-0000-000000000000') + '&RateType=' + rateType, false);
    xhr.send();
    return xhr.status === 200 && xhr.responseText ? JSON.parse(xhr.responseText) : {};
}
// The expense code chosen (ddExpenseType): its default amount, quantity and cost rate go to the
// rate, units and cost rate boxes, its Employee reimbursable and Apply markup to the slip's boxes.
function fp_SlipExpenseCode() {
    var code = fp_Value('ddExpenseType') ? fp_SlipRateTax('Accountcode&account_id=' + fp_Value('ddExpenseType')) : {};
    if (!code.ratetype) return;
    document.getElementById('txtRate').value = Number(code.billRate).toFixed(3);
    document.getElementById('txtHours').value = Number(code.quantity).toFixed(2);
    document.getElementById('hiddeniscostrate').value = code.costrate;
    document.getElementById('txtusercostrate').value = Number(code.costrate).toFixed(3);
    document.getElementById('chkER').checked = code.emp_reinb;
    document.getElementById('chkApplymarkup').checked = code.mark_up;
}
// The phase chosen: its hours used and remaining (its budget hours less those used), as the slip
// shows them for a saved slip (ProjectPhase); a phase without them shows 0.
function fp_SlipPhaseHours() {
    var phase = fp_Value('HiddenPhaseName'), hours = phase ? fp_SlipRateTax('ProjectPhase&phaseid=' + phase + '&sliptypeid=' + (document.getElementById('optTime').checked ? 1 : 2)).Value : 0;
    var row = Array.isArray(hours) && hours[0] ? hours[0] : { tHours: 0, budget_hours: 0 };
    document.getElementById('lblHrsUsed').textContent = Number(row.tHours);
    document.getElementById('lblHrsRemaining').textContent = Math.round((row.budget_hours - row.tHours) * 100) / 100;
}
