<%@ Page Language="C#" MasterPageFile="~/m/m.master" AutoEventWireup="true" CodeBehind="EditBook.aspx.cs" Inherits="Book.m.EditBook" %>
<%@ Register Src="menu/_menu.ascx" TagName="menu" TagPrefix="uc1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <uc1:menu ID="_menuascx1" runat="server" CurrentIndex="1" />
    <script src="m.js"></script>
    <p class="row"><label>主题</label><asp:TextBox ID="txt_title" runat="server"></asp:TextBox></p>
    <p class="row"><label>区域</label><asp:DropDownList ID="ddl_area" runat="server" Enabled="false"></asp:DropDownList></p>
    <p class="row"><label>日期</label><asp:TextBox ID="txt_start" runat="server"></asp:TextBox></p>
    <p class="row"><label>时间</label><asp:DropDownList ID="ddl_start" runat="server"></asp:DropDownList>~<asp:DropDownList ID="ddl_end" runat="server"></asp:DropDownList></p>
    <p class="row"><label>会议室</label><asp:DropDownList ID="ddl_room" runat="server"></asp:DropDownList></p>
    <p class="row" style="<%= pc_count == "0" ? "display:none" : "" %>"><label>笔记本</label><asp:DropDownList ID="ddl_pc" runat="server"></asp:DropDownList></p>
    <p class="row" style="<%= projector_count == "0" ? "display:none" : "" %>"><label>投影仪</label><asp:DropDownList ID="ddl_projector" runat="server"></asp:DropDownList></p>
    <p class="row"><label>人数</label><input name="total" type="number" value="<%: num %>" /></p>
    <p class="row"><label>会议类型</label><asp:RadioButtonList ID="rbl_types" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"></asp:RadioButtonList>
        <input type="hidden" name="meetingtype" id="meetingtype" value="<%: _meetingtype %>" /></p>
    <p class="row"><label>参会人员</label><span id="attend"><%: _hf_attend_text %></span> <a href="#" onclick="clearAttend();return false">清除</a><br />
        <select id="users"><option value="">选择参会人员</option></select> <a href="#" onclick="window.open('pop_users.aspx');return false">按部门选择</a>
        <input type="hidden" name="hf_attend" id="hf_attend" value="<%: _hf_attend %>" /><input type="hidden" name="hf_attend_text" id="hf_attend_text" value="<%: _hf_attend_text %>" /></p>
    <p class="row"><label>服务</label><asp:CheckBoxList ID="cb_other1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"></asp:CheckBoxList></p>
    <p class="row"><label>通知邮件</label><asp:TextBox ID="txt_notice" runat="server"></asp:TextBox></p>
    <p class="row"><label>特殊要求</label><asp:TextBox ID="txt_specialrequire" runat="server" TextMode="MultiLine"></asp:TextBox></p>
    <asp:Panel ID="pn_hide" runat="server" Visible="false">
        <asp:TextBox ID="txt_contactname" runat="server"></asp:TextBox><asp:TextBox ID="txt_contactdept" runat="server"></asp:TextBox>
        <asp:TextBox ID="txt_contacttel" runat="server"></asp:TextBox><asp:TextBox ID="txt_contactemail" runat="server"></asp:TextBox>
    </asp:Panel>
    <asp:HiddenField ID="hf_myemail" runat="server" /><asp:HiddenField ID="hf_guid" runat="server" />
    <p><asp:Button ID="btnsubmit" runat="server" Text="保存" OnClick="btnsubmit_Click" OnClientClick="return check()" />
        <a href="book/del.aspx?id=<%= id %>" onclick="return confirm('取消这个预定？')">取消预定</a></p>
    <script>
        // before sending: the room, PC and projector are free at the new time, this booking aside (ajax_get_available_room_edit.aspx)
        function check() {
            var d = val('<%= txt_start.ClientID %>'), q = '&bookid=<%= id %>&start=' + encodeURIComponent(d + ' ' + val('<%= ddl_start.ClientID %>'))
                + '&end=' + encodeURIComponent(d + ' ' + val('<%= ddl_end.ClientID %>'));
            var ids = { room: '<%= ddl_room.ClientID %>', pc: '<%= ddl_pc.ClientID %>', projector: '<%= ddl_projector.ClientID %>' };
            var msg = { room: '会议室冲突', pc: '笔记本冲突', projector: '投影仪冲突' };
            for (var t in ids) {
                if (get('ajax_get_available_room_edit.aspx?t=' + t + '&catid=' + (val(ids[t]) || '0') + q) != '1') {
                    alert(msg[t]);
                    return false;
                }
            }
            var type = document.querySelector('#<%= rbl_types.ClientID %> input:checked');
            document.getElementById('meetingtype').value = type ? type.value : '';
            return true;
        }
        loadUsers();
    </script>
</asp:Content>
