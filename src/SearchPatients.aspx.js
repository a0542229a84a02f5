// Keypress filters of the search fields: each returns false for a character that its field does
// not take, so the keypress is dropped.
function numPlusOnly(e) {
    return /[0-9+]/.test(String.fromCharCode(e.which || e.keyCode));
}

function ValidAlphabet(e) {
    return /[A-Za-z0-9 ]/.test(String.fromCharCode(e.which || e.keyCode));
}

function alphabetOnly(e) {
    return /[A-Za-z ]/.test(String.fromCharCode(e.which || e.keyCode));
}
