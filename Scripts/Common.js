// Messages the server registers after a save, and the keypress filter of the number fields.
function ShowError(title, message) {
    alert(title + ': ' + message);
}

function ShowSuccess() {
    alert('Settings saved.');
}

// Lets digits and control keys through, nothing else.
function numOnly(e) {
    var key = e.which || e.keyCode;
    return key < 32 || (key >= 48 && key <= 57);
}
