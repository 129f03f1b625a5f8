<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="BookList.ascx.cs" Inherits="Book.UserControls.BookList" %>
<p><asp:CheckBox ID="cb_autohide" runat="server" Text="隐藏已结束的预定" AutoPostBack="true" OnCheckedChanged="cb_autohide_CheckedChanged" /></p>
<asp:ListView ID="lv_lists" runat="server" OnItemDataBound="lv_lists_ItemDataBound">
    <LayoutTemplate>
        <table border="1" cellspacing="0" cellpadding="4">
            <tr><th>ID</th><th>会议室</th><th>状态</th><th>预定人</th><th>预定时间</th><th>开始</th><th>结束</th><th>主题</th><th></th></tr>
            <tr id="itemPlaceholder" runat="server"></tr>
        </table>
    </LayoutTemplate>
    <ItemTemplate>
        <tr>
            <td><%# Eval("id") %></td>
            <td><%# HttpUtility.HtmlEncode(Eval("roomname")) %></td>
            <td><asp:Label ID="lbl_process" runat="server"></asp:Label></td>
            <td><%# HttpUtility.HtmlEncode(Eval("username")) %></td>
            <td><%# Eval("createdate", "{0:yyyy-MM-dd HH:mm}") %></td>
            <td><%# Eval("begintime", "{0:yyyy-MM-dd HH:mm}") %></td>
            <td><%# Eval("endtime", "{0:yyyy-MM-dd HH:mm}") %></td>
            <td><%# HttpUtility.HtmlEncode(Eval("intro")) %></td>
            <td><a href="Details.aspx?id=<%# Eval("id") %>">详细</a>
                <asp:PlaceHolder ID="ph_yanchang" runat="server"><a href="editbook.aspx?id=<%# Eval("id") %>">延长</a></asp:PlaceHolder>
                <asp:PlaceHolder ID="ph_end" runat="server"><a href="editbook.aspx?id=<%# Eval("id") %>">修改</a> <a href="deletebook.aspx?id=<%# Eval("id") %>">取消</a></asp:PlaceHolder></td>
        </tr>
    </ItemTemplate>
    <EmptyDataTemplate><p>没有预定</p></EmptyDataTemplate>
</asp:ListView>
<asp:DataPager ID="DataPager1" runat="server" PagedControlID="lv_lists" PageSize="20">
    <Fields><asp:NumericPagerField /></Fields>
</asp:DataPager>
