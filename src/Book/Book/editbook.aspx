<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="editbook.aspx.cs" Inherits="Book.Book.Editbook" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <script src="pickers.js"></script>
    <script>
        function slot() {
            return 'dt=' + $f('<%= txt_startdate.ClientID %>').value + '&starttime=' + $f('<%= ddl_starttime.ClientID %>').value + '&endtime=' + $f('<%= ddl_endtime.ClientID %>').value;
        }
    </script>
    <asp:HiddenField ID="hf_myemail" runat="server" />
    <input type="hidden" id="hf_roomid" name="hf_roomid" value="<%: IsPostBack ? Request["hf_roomid"] : _hf_roomid %>" />
    <input type="hidden" id="hf_roomname" name="hf_roomname" value="<%: IsPostBack ? Request["hf_roomname"] : _hf_roomname %>" />
    <input type="hidden" id="hf_aid" name="hf_aid" value="<%: IsPostBack ? Request["hf_aid"] : _hf_aid %>" />
    <input type="hidden" id="hf_pcid" name="hf_pcid" value="<%: IsPostBack ? Request["hf_pcid"] : _hf_pcid %>" />
    <input type="hidden" id="hf_projectorid" name="hf_projectorid" value="<%: IsPostBack ? Request["hf_projectorid"] : _hf_projectorid %>" />
    <input type="hidden" id="hf_attend" name="hf_attend" value="<%: IsPostBack ? Request["hf_attend"] : _hf_attend %>" />
    <input type="hidden" id="hf_attend_text" name="hf_attend_text" value="<%: IsPostBack ? Request["hf_attend_text"] : _hf_attend_text %>" />
    <input type="hidden" id="hf_numbers" name="hf_numbers" value="<%: IsPostBack ? Request["hf_numbers"] : _hf_numbers %>" />
    <asp:HiddenField ID="hf_guid" runat="server" />
    <h3>修改预定</h3>
    <% if (!IsPostBack) { txt_room.Text = _hf_roomname; txt_pc.Text = _hf_pcname; txt_projector.Text = _hf_projectorname; } %>
    <table>
        <tr><td>会议主题</td><td><asp:TextBox ID="txt_intro" runat="server" Width="400"></asp:TextBox></td></tr>
        <tr><td>日期</td><td><asp:TextBox ID="txt_startdate" runat="server"></asp:TextBox> (yyyy-MM-dd)</td></tr>
        <tr><td>时间</td><td><asp:DropDownList ID="ddl_starttime" runat="server"></asp:DropDownList> - <asp:DropDownList ID="ddl_endtime" runat="server"></asp:DropDownList></td></tr>
        <tr><td>会议类型</td><td><asp:CheckBoxList ID="cb_other2" runat="server" RepeatDirection="Horizontal"></asp:CheckBoxList></td></tr>
        <tr><td>会议室</td><td><asp:TextBox ID="txt_room" runat="server"></asp:TextBox> <a href="javascript:void(0)" onclick="openPicker('Pop_Room.aspx?' + slot() + ($f('hf_roomid').value ? '&roomid=' + $f('hf_roomid').value : ''))">选择</a></td></tr>
        <tr style="<%= pc_count == "0" && !IsPostBack ? "display:none" : "" %>"><td>笔记本</td><td><asp:TextBox ID="txt_pc" runat="server"></asp:TextBox> <a href="javascript:void(0)" onclick="openPicker('Pop_Pc.aspx?' + slot())">选择</a></td></tr>
        <tr style="<%= projector_count == "0" && !IsPostBack ? "display:none" : "" %>"><td>投影仪</td><td><asp:TextBox ID="txt_projector" runat="server"></asp:TextBox> <a href="javascript:void(0)" onclick="openPicker('Pop_Projector.aspx?' + slot())">选择</a></td></tr>
        <tr><td>参会人员</td><td><span id="attend_text"><%: IsPostBack ? Request["hf_attend_text"] : _hf_attend_text %></span> <a href="javascript:void(0)" onclick="openPicker('Popup2.aspx?t=open')">添加</a> <a href="javascript:void(0)" onclick="clearAttend()">清空</a></td></tr>
        <tr><td>服务</td><td><asp:CheckBoxList ID="cb_other1" runat="server" RepeatDirection="Horizontal"></asp:CheckBoxList></td></tr>
        <tr><td>特殊要求</td><td><asp:TextBox ID="txt_specialrequire" runat="server" TextMode="MultiLine" Width="400"></asp:TextBox></td></tr>
        <tr><td>通知邮件</td><td><asp:TextBox ID="txt_notice" runat="server" Width="400"></asp:TextBox> <a href="javascript:void(0)" onclick="openPicker('Searchusers.aspx')">选择</a></td></tr>
        <tr><td>联系人</td><td><asp:TextBox ID="txt_contactname" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txt_contactname" ErrorMessage="*"></asp:RequiredFieldValidator></td></tr>
        <tr><td>部门</td><td><asp:TextBox ID="txt_contactdept" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txt_contactdept" ErrorMessage="*"></asp:RequiredFieldValidator></td></tr>
        <tr><td>电话</td><td><asp:TextBox ID="txt_contacttel" runat="server"></asp:TextBox>
            <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="txt_contacttel" ErrorMessage="*"></asp:RequiredFieldValidator></td></tr>
        <tr><td>邮件</td><td><asp:TextBox ID="txt_contactemail" runat="server"></asp:TextBox></td></tr>
        <tr><td></td><td><asp:Button ID="btn_add" runat="server" Text="确认修改" OnClick="btn_add_Click" /></td></tr>
    </table>
</asp:Content>
