// The booking forms (addbook.aspx, editbook.aspx) and their pickers (Pop_Room, Pop_Pc, Pop_Projector, Popup2).

// In a picker: hands the chosen item back to the booking form that opened it (a window or a frame);
// its fields are found by name, also inside a master page ("…$name").
function pick(values) {
    var o = window.opener || window.parent, d = o.document;
    for (var n in values) {
        var e = d.querySelector('[name="' + n + '"],[name$="$' + n + '"]');
        if (e) { e.value = values[n]; }
    }
    if (window.opener) { window.close(); }
    return false;
}

// In a booking form: the pickers open in their own window and fill the form.
function $f(id) { return document.getElementById(id); }
function openPicker(url) { window.open(url, 'picker', 'width=760,height=460,scrollbars=yes'); }
// The users chosen in Popup2, each uid$username$displayname$dept$tel$email$staffcode followed by ';'
function SetOpValue(v) {
    v.split(';').forEach(function (one) {
        var u = one.split('$');
        if (u.length > 1 && (';' + $f('hf_attend').value).indexOf(';' + u[1] + ';') < 0) {
            $f('hf_attend').value += u[1] + ';';
            $f('hf_attend_text').value += u[2] + ';';
            $f('hf_numbers').value = $f('hf_attend').value.split(';').length - 1;
        }
    });
    $f('attend_text').textContent = $f('hf_attend_text').value;
}
function clearAttend() { $f('hf_attend').value = ''; $f('hf_attend_text').value = ''; $f('hf_numbers').value = '1'; $f('attend_text').innerHTML = ''; }
