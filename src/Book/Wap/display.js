// Door displays: fills the room name and the meeting tables of the page from the site's JSON,
// and again every minute. urls: name (room name), now (meeting in progress), next and list
// (meetings to come); each is called with ?roomid= of the page.
function display(urls, roomid) {
    if (roomid === undefined) {
        roomid = (/[?&]roomid=([^&]*)/.exec(location.search) || [0, ""])[1];
    }
    function get(url, done) {
        var x = new XMLHttpRequest();
        x.onload = function () {
            try {
                done(x.responseText ? JSON.parse(x.responseText) : []);
            } catch (e) {
            }
        };
        x.open("GET", url + "?roomid=" + roomid + "&_=" + new Date().getTime());
        x.send();
    }
    function fill(id, rows) {
        // the meeting in progress of Wap/GetAjaxCurrentBook.aspx is one object, bookid "0" when none
        if (!(rows instanceof Array)) {
            rows = rows.bookid == "0" ? [] : [rows];
        }
        var t = document.getElementById(id);
        t.innerHTML = "";
        for (var i = 0; i < rows.length; i++) {
            var r = rows[i];
            var cells = [(r.begintime1 || r.begintime) + "-" + (r.endtime1 || r.endtime), r.roomname, r.intro, r.contactname, r.contactdept, r.prop];
            var tr = t.insertRow(-1);
            for (var j = 0; j < cells.length; j++) {
                if (cells[j] !== undefined) {
                    tr.insertCell(-1).textContent = cells[j];
                }
            }
        }
        if (rows.length == 0) {
            t.insertRow(-1).insertCell(-1).textContent = "无";
        }
    }
    function refresh() {
        if (urls.name) {
            get(urls.name, function (d) { document.getElementById("roomname").textContent = d.roomname; });
        }
        for (var id in urls) {
            if (id != "name") {
                (function (id) { get(urls[id], function (d) { fill(id, d); }); })(id);
            }
        }
    }
    refresh();
    setInterval(refresh, 60000);
}
