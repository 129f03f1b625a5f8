<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="RoomLayer.aspx.cs" Inherits="Book.Book.RoomLayer" %>
<%@ Register Src="~/UserControls/area.ascx" TagPrefix="uc" TagName="area" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <style>
        #plan { position: relative; width: 900px; height: 500px; border: 1px solid #999; background: #fafafa; }
        #plan .room { position: absolute; width: 120px; padding: 8px 4px; border: 1px solid #3399CC; background: #e8f4fa; text-align: center; }
    </style>
    <p><uc:area ID="area1" runat="server" OnAreaChanged="area1_changed" /></p>
    <div id="plan">
        <asp:Repeater ID="roomlist" runat="server">
            <ItemTemplate><div class="room" data-id="<%# Eval("id") %>"><%# HttpUtility.HtmlEncode(Eval("catname")) %><br />(<%# Eval("num") %>人)</div></ItemTemplate>
        </asp:Repeater>
    </div>
    <script>
        // initdata: [{"id":roomid,"left":x,"top":y},...]; rooms without a place are lined up at the top.
        var layout = <%= initdata %>;
        var rooms = document.querySelectorAll('#plan .room');
        for (var i = 0; i < rooms.length; i++) {
            var place = null;
            for (var j = 0; j < layout.length; j++) { if (layout[j].id == rooms[i].getAttribute('data-id')) { place = layout[j]; } }
            rooms[i].style.left = (place ? place.left : 10 + 140 * (i % 6)) + 'px';
            rooms[i].style.top = (place ? place.top : 10 + 60 * Math.floor(i / 6)) + 'px';
        }
    </script>
    <asp:PlaceHolder ID="pnl_hd" runat="server">
        <p>拖动会议室调整位置，然后 <input type="button" value="保存布局" onclick="saveLayout();" /> <span id="saved"></span></p>
        <script>
            var dragged = null, dx = 0, dy = 0;
            for (var k = 0; k < rooms.length; k++) {
                rooms[k].style.cursor = 'move';
                rooms[k].onmousedown = function (e) { dragged = this; dx = e.clientX - this.offsetLeft; dy = e.clientY - this.offsetTop; return false; };
            }
            document.onmousemove = function (e) { if (dragged) { dragged.style.left = (e.clientX - dx) + 'px'; dragged.style.top = (e.clientY - dy) + 'px'; } };
            document.onmouseup = function () { dragged = null; };
            function saveLayout() {
                var data = [];
                for (var i = 0; i < rooms.length; i++) {
                    data.push({ id: parseInt(rooms[i].getAttribute('data-id'), 10), left: rooms[i].offsetLeft, top: rooms[i].offsetTop });
                }
                var x = new XMLHttpRequest();
                x.open('POST', 'SaveRoomLayer.aspx');
                x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
                x.onload = function () { document.getElementById('saved').innerHTML = '已保存'; };
                x.send('aid=' + document.querySelector('[name$="ddl_area"]').value + '&json=' + encodeURIComponent(JSON.stringify(data)));
            }
        </script>
    </asp:PlaceHolder>
</asp:Content>
