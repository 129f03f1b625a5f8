<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="AddBook.aspx.cs" Inherits="Book.m.AddBook" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="3" />
    <script src="m.js"></script>
    <p class="row"><label>主题</label><asp:TextBox ID="txt_title" runat="server"></asp:TextBox></p>
    <p class="row"><label>区域</label><asp:DropDownList ID="ddl_area" runat="server" onchange="load()"></asp:DropDownList></p>
    <p class="row"><label>日期</label><asp:TextBox ID="txt_start" runat="server" onchange="load()"></asp:TextBox></p>
    <p class="row"><label>时间</label><asp:DropDownList ID="ddl_start" runat="server" onchange="load()"></asp:DropDownList>~<asp:DropDownList ID="ddl_end" runat="server" onchange="load()"></asp:DropDownList></p>
    <p class="row"><label>会议室</label><select name="ddl_room" id="ddl_room"></select></p>
    <p class="row" style="<%= pc_count == "0" ? "display:none" : "" %>"><label>笔记本</label><select name="ddl_pc"><option value="0">==无需笔记本==</option></select></p>
    <p class="row" style="<%= projector_count == "0" ? "display:none" : "" %>"><label>投影仪</label><select name="ddl_projector"><option value="0">==无需投影仪==</option></select></p>
    <p class="row"><label>人数</label><input name="total" type="number" /></p>
    <p class="row"><label>会议类型</label><asp:RadioButtonList ID="rbl_types" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"></asp:RadioButtonList>
        <input type="hidden" name="meetingtype" id="meetingtype" /></p>
    <p class="row"><label>参会人员</label><span id="attend"></span> <a href="#" onclick="clearAttend();return false">清除</a><br />
        <select id="users"><option value="">选择参会人员</option></select> <a href="#" onclick="window.open('pop_users.aspx');return false">按部门选择</a>
        <input type="hidden" name="hf_attend" id="hf_attend" /><input type="hidden" name="hf_attend_text" id="hf_attend_text" /></p>
    <p class="row"><label>服务</label><asp:CheckBoxList ID="cb_other1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"></asp:CheckBoxList></p>
    <p class="row"><label>通知邮件</label><asp:TextBox ID="txt_notice" runat="server"></asp:TextBox></p>
    <p class="row"><label>特殊要求</label><asp:TextBox ID="txt_specialrequire" runat="server" TextMode="MultiLine"></asp:TextBox></p>
    <asp:Panel ID="pn_hide" runat="server" Visible="false">
        <asp:TextBox ID="txt_contactname" runat="server"></asp:TextBox><asp:TextBox ID="txt_contactdept" runat="server"></asp:TextBox>
        <asp:TextBox ID="txt_contacttel" runat="server"></asp:TextBox><asp:TextBox ID="txt_contactemail" runat="server"></asp:TextBox>
    </asp:Panel>
    <asp:HiddenField ID="hf_myemail" runat="server" />
    <p><asp:Button ID="btnsubmit" runat="server" Text="预定" OnClick="btnsubmit_Click" OnClientClick="return check()" /></p>
    <script>
        function span() {
            var d = val('<%= txt_start.ClientID %>');
            return [d + ' ' + val('<%= ddl_start.ClientID %>'), d + ' ' + val('<%= ddl_end.ClientID %>')].map(encodeURIComponent);
        }
        // offers the area's rooms, PCs and projectors that are free at that time (ajax_get_available_room.ashx), keeping the choice
        function load() {
            var s = span();
            ['room', 'pc', 'projector'].forEach(function (t) {
                var l = document.getElementsByName('ddl_' + t)[0], old = l.value;
                l.length = t == 'room' ? 0 : 1;
                JSON.parse(get('ajax_get_available_room.ashx?t=' + t + '&aid=' + val('<%= ddl_area.ClientID %>') + '&start=' + s[0] + '&end=' + s[1])).forEach(function (r) {
                    l.options.add(new Option(r.roomname, r.roomid, false, r.roomid == old));
                });
            });
        }
        // before sending: the room is still free (ajax_get_available_room2.aspx), and the meeting type goes along
        function check() {
            var s = span(), room = val('ddl_room');
            var err = !room ? '请选择会议室' : get('ajax_get_available_room2.aspx?oRoomid=0&Roomid=' + room + '&oStart=' + s[0] + '&oEnd=' + s[1] + '&Start=' + s[0] + '&End=' + s[1]) != '1' ? '会议室冲突' : '';
            if (err) {
                alert(err);
                return false;
            }
            var type = document.querySelector('#<%= rbl_types.ClientID %> input:checked');
            document.getElementById('meetingtype').value = type ? type.value : '';
            return true;
        }
        load();
        loadUsers();
    </script>
</asp:Content>
