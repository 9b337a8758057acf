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
