<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="SearchStatus.aspx.cs" Inherits="Book.m.SearchStatus" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="2" />
    <p class="row"><label>类型</label><select id="types"><option value="room">会议室</option><option value="projector">投影仪</option></select></p>
    <p class="row"><label>开始</label><input id="dt1" value="<%= initdt1 %>" /></p>
    <p class="row"><label>结束</label><input id="dt2" value="<%= initdt2 %>" /></p>
    <p><button type="button" onclick="status()">查询</button></p>
    <ul class="list" id="status"></ul>
    <script>
        function status() {
            var q = 'types=' + document.getElementById('types').value + '&dt1=' + encodeURIComponent(document.getElementById('dt1').value)
                + '&dt2=' + encodeURIComponent(document.getElementById('dt2').value);
            var x = new XMLHttpRequest();
            x.open('GET', 'ajax/CHK_STATUS.aspx?' + q);
            x.onload = function () {
                var html = '';
                (x.responseText ? JSON.parse(x.responseText) : []).forEach(function (r) {
                    html += '<li' + (r.status == '空闲' ? '' : ' class="busy"') + '>' + r.name + '<span class="ui-li-aside">' + r.status + '</span></li>';
                });
                document.getElementById('status').innerHTML = html;
            };
            x.send();
        }
        status();
    </script>
</asp:Content>
