<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="cal_month.aspx.cs" Inherits="Book.m.cal_month" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="2" />
    <p>会议室 <asp:DropDownList ID="ddl_room" runat="server" onchange="location.href='cal_month.aspx?roomid='+this.value"></asp:DropDownList>
        <asp:Label ID="lbl_name" runat="server"></asp:Label> <a href="#" onclick="location.href='new.aspx?roomid='+room;return false">预定</a></p>
    <p><button type="button" onclick="show(-1)">上月</button> <b id="month"></b> <button type="button" onclick="show(1)">下月</button></p>
    <table id="tbl"></table>
    <script>
        var room = document.getElementById('<%= ddl_room.ClientID %>').value, first = new Date();
        first.setDate(1);
        function ymd(d) { return d.getFullYear() + '-' + ('0' + (d.getMonth() + 1)).slice(-2) + '-' + ('0' + d.getDate()).slice(-2); }
        // draws the month of first, then fills in the room's meetings from data2.ashx
        function show(step) {
            first.setMonth(first.getMonth() + step);
            var m = first.getMonth(), d = new Date(first), html = '<tr><th>日</th><th>一</th><th>二</th><th>三</th><th>四</th><th>五</th><th>六</th></tr><tr>';
            document.getElementById('month').innerHTML = first.getFullYear() + '年' + (m + 1) + '月';
            for (var i = 0; i < first.getDay(); i++) html += '<td></td>';
            for (; d.getMonth() == m; d.setDate(d.getDate() + 1)) {
                if (d.getDay() == 0 && d.getDate() > 1) html += '</tr><tr>';
                html += '<td><a href="addcal.aspx?date=' + ymd(d) + '&roomid=' + room + '">' + d.getDate() + '</a><div id="d' + ymd(d) + '"></div></td>';
            }
            document.getElementById('tbl').innerHTML = html + '</tr>';
            var x = new XMLHttpRequest();
            x.open('GET', '../data2.ashx?roomid=' + room + '&dt=' + ymd(first) + '&dayspan=32');
            x.onload = function () {
                JSON.parse(x.responseText).forEach(function (r) {
                    var cell = document.getElementById('d' + r.day1);
                    if (cell) cell.innerHTML += '<small>' + r.starttime.substr(0, 5) + ' ' + r.title + '</small><br>';
                });
            };
            x.send();
        }
        if (room) show(0);
    </script>
</asp:Content>
