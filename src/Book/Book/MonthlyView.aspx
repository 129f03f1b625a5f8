<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="MonthlyView.aspx.cs" Inherits="Book.Book.MonthView" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <p>
        <asp:Button ID="btn_prev" runat="server" Text="上个月" OnClick="btn_prev_Click" />
        <b><%= year %>年<%= month %>月</b>
        <asp:Button ID="btn_next" runat="server" Text="下个月" OnClick="btn_next_Click" />
        会议室：<asp:DropDownList ID="ddl_room" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_room_SelectedIndexChanged"></asp:DropDownList>
    </p>
    <table id="month" border="1" cellpadding="3" style="width:100%;border-collapse:collapse;table-layout:fixed">
        <tr><th>一</th><th>二</th><th>三</th><th>四</th><th>五</th><th>六</th><th>日</th></tr>
    </table>
    <script>
        (function () {
            var year = <%= year %>, month = <%= month %>, first = new Date(year, month - 1, <%= day %>);
            var table = document.getElementById('month'), row = table.insertRow(-1);
            for (var i = 0; i < (first.getDay() + 6) % 7; i++) { row.insertCell(-1); }
            for (var d = new Date(first); d.getMonth() == month - 1; d.setDate(d.getDate() + 1)) {
                if (row.cells.length == 7) { row = table.insertRow(-1); }
                var key = d.getFullYear() + '-' + ('0' + (d.getMonth() + 1)).slice(-2) + '-' + ('0' + d.getDate()).slice(-2);
                var cell = row.insertCell(-1), html = '<b>' + d.getDate() + '</b>';
                cell.style.verticalAlign = 'top';
                for (var j = 0; j < records.length; j++) {
                    var r = records[j];
                    if (r.begintime.substring(0, 10) == key) {
                        var a = document.createElement('a');
                        a.href = 'Details.aspx?id=' + r.id;
                        a.appendChild(document.createTextNode(r.begintime.substring(11, 16) + '-' + r.endtime.substring(11, 16) + ' ' + r.title + ' ' + (r.contactname || '')));
                        html += '<div>' + a.outerHTML + '</div>';
                    }
                }
                cell.innerHTML = html;
            }
        })();
    </script>
</asp:Content>
