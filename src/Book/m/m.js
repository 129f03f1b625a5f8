// Shared by AddBook.aspx and EditBook.aspx: a synchronous GET, and the attendee picker, which
// keeps the login names in hf_attend ("a;b;") and the display names in hf_attend_text.
function get(url) {
    var x = new XMLHttpRequest();
    x.open('GET', url, false);
    x.send();
    return x.responseText;
}
function val(id) {
    return document.getElementById(id).value;
}
function addAttend(u, d) {
    var a = document.getElementById('hf_attend'), t = document.getElementById('hf_attend_text');
    if ((';' + a.value).indexOf(';' + u + ';') < 0) {
        a.value += u + ';';
        t.value += d + ';';
    }
    document.getElementById('attend').innerHTML = t.value;
}
function clearAttend() {
    document.getElementById('hf_attend').value = document.getElementById('hf_attend_text').value = '';
    document.getElementById('attend').innerHTML = '';
}
// fills the users list from json_users.ashx
function loadUsers() {
    var s = document.getElementById('users');
    JSON.parse(get('json_users.ashx')).data.forEach(function (u) {
        var o = new Option(u[1] + ' (' + u[2] + ')', u[0]);
        o.setAttribute('data-d', u[1]);
        s.options.add(o);
    });
    s.onchange = function () {
        if (s.value) addAttend(s.value, s.options[s.selectedIndex].getAttribute('data-d'));
        s.selectedIndex = 0;
    };
}
