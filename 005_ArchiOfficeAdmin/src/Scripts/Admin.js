// The admin pages' client functions (005), referenced by the pages that call them.

// A data file opened or made, or the folders set, in the window that the login page's start-up
// options opened: the code's message (the folders it could not reach), then the login page loads
// anew on the new settings and this window closes.
function fp_Redirect(isNew, message) {
    if (message) alert(message);
    if (window.opener) {
        window.opener.location.reload();
        window.close();
    }
}

// The data file page's OK: while the database is opened or made, the wait image and the code's
// message (HTML) show; the post goes on.
function ShowLoadingImage(message) {
    var img = document.getElementById('ImageProgressBars'), note = document.createElement('div');
    note.innerHTML = message;
    img.style.display = '';
    img.parentNode.insertBefore(note, img);
}
