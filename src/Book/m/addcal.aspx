<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="addcal.aspx.cs" Inherits="Book.m.addcal" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <title>会议室日程</title>
    <link rel="stylesheet" href="m.css" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lbl_table" runat="server"></asp:Label>
        <p><a id="book" href="new.aspx">预定会议室</a> <a href="cal_month.aspx">返回月历</a></p>
    </form>
    <script>
        // marks the hours (8:00 to 20:00) of the day that the room's meetings from data2.ashx take
        var q = new URLSearchParams(location.search), date = q.get('date'), room = q.get('roomid');
        if (room) {
            document.getElementById('book').href = 'new.aspx?roomid=' + room;
            var x = new XMLHttpRequest();
            x.open('GET', '../data2.ashx?roomid=' + room + '&dt=' + date + '&dayspan=2');
            x.onload = function () {
                var rows = document.getElementById('tbl').rows;
                JSON.parse(x.responseText).forEach(function (r) {
                    if (r.day1 != date) return;
                    for (var h = 8; h <= 20; h++) {
                        var cell = rows[h - 7].cells[1];
                        if (r.starttime.substr(0, 5) < ('0' + (h + 1)).slice(-2) + ':00' && r.endtime.substr(0, 5) > ('0' + h).slice(-2) + ':00') {
                            cell.className = 'busy';
                            cell.innerHTML += r.starttime.substr(0, 5) + '~' + r.endtime.substr(0, 5) + ' ' + r.title + ' ';
                        }
                    }
                });
            };
            x.send();
        }
    </script>
</body>
</html>
