// Client functions the pages register on their controls.
function ChangeStyleColor(id, color) {
    var e = document.getElementById(id);
    if (e) e.style.color = color;
}
// Enter in a login box presses the login button.
function IsEnterKey(e) {
    var key = e.keyCode || e.which;
    if (key == 13) {
        var b = document.getElementById('btnLogin');
        if (b) b.click();
        return false;
    }
    return true;
}
