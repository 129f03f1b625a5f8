<%@ Page Language="C#" MasterPageFile="~/Book/Book.master" AutoEventWireup="true" CodeBehind="Details.aspx.cs" Inherits="Book.Book.Details" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cont_form" runat="server">
    <h3>预定详细信息</h3>
    <asp:FormView ID="FormView1" runat="server">
        <ItemTemplate>
            <table>
                <tr><td>ID</td><td><%# Eval("id") %> <%# StatusHelper.GetStatus(Eval("process").ToString()) %></td></tr>
                <tr><td>会议主题</td><td><%# HttpUtility.HtmlEncode(Eval("intro")) %></td></tr>
                <tr><td>会议室</td><td><%# HttpUtility.HtmlEncode(Eval("roomname")) %></td></tr>
                <tr><td>时间</td><td><%# Eval("begintime", "{0:yyyy-MM-dd HH:mm}") %> - <%# Eval("endtime", "{0:HH:mm}") %></td></tr>
                <tr><td>笔记本</td><td><%# HttpUtility.HtmlEncode(Eval("pcname")) %></td></tr>
                <tr><td>投影仪</td><td><%# HttpUtility.HtmlEncode(Eval("projectorname")) %></td></tr>
                <tr><td>会议类型</td><td><%# HttpUtility.HtmlEncode(Eval("others2")) %></td></tr>
                <tr><td>服务</td><td><%# HttpUtility.HtmlEncode(Eval("others1")) %></td></tr>
                <tr><td>参会人员</td><td><%# HttpUtility.HtmlEncode(Eval("attendtext")) %> (<%# HttpUtility.HtmlEncode(Eval("numbers")) %>)</td></tr>
                <tr><td>特殊要求</td><td><%# HttpUtility.HtmlEncode(Eval("specialrequire")) %></td></tr>
                <tr><td>通知邮件</td><td><%# HttpUtility.HtmlEncode(Eval("notice")) %></td></tr>
                <tr><td>联系人</td><td><%# HttpUtility.HtmlEncode(Eval("contactname")) %> <%# HttpUtility.HtmlEncode(Eval("contactdept")) %> <%# HttpUtility.HtmlEncode(Eval("contacttel")) %> <%# HttpUtility.HtmlEncode(Eval("contactemail")) %></td></tr>
                <tr><td>预定人</td><td><%# HttpUtility.HtmlEncode(Eval("username")) %> <%# Eval("createdate", "{0:yyyy-MM-dd HH:mm}") %></td></tr>
                <tr><td>更新</td><td><%# HttpUtility.HtmlEncode(Eval("updateuser")) %> <%# Eval("lastupdate", "{0:yyyy-MM-dd HH:mm}") %></td></tr>
            </table>
        </ItemTemplate>
    </asp:FormView>
    <asp:PlaceHolder ID="pl_cancel" runat="server">
        <p><a href="editbook.aspx?id=<%: Request.QueryString["id"] %>">修改预定</a> <a href="deletebook.aspx?id=<%: Request.QueryString["id"] %>">取消预定</a></p>
    </asp:PlaceHolder>
</asp:Content>
